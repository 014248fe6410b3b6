<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMConnectDatabase
    Inherits DevComponents.DotNetBar.Office2007Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMConnectDatabase))
        Me.xServerLab = New DevComponents.DotNetBar.LabelX()
        Me.xWindows = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.xSqlServer = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.xServer = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.xUserID = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.xUserIDLab = New DevComponents.DotNetBar.LabelX()
        Me.xUserPWD = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.xUserPWDLab = New DevComponents.DotNetBar.LabelX()
        Me.xOK = New DevComponents.DotNetBar.ButtonX()
        Me.xCancel = New DevComponents.DotNetBar.ButtonX()
        Me.xAuthLab = New DevComponents.DotNetBar.LabelX()
        Me.xProgressBar = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.xTimer = New System.Windows.Forms.Timer(Me.components)
        Me.xBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.xImport = New DevComponents.DotNetBar.ButtonX()
        Me.xOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'xServerLab
        '
        Me.xServerLab.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xServerLab.Location = New System.Drawing.Point(13, 103)
        Me.xServerLab.Name = "xServerLab"
        Me.xServerLab.Size = New System.Drawing.Size(123, 23)
        Me.xServerLab.TabIndex = 0
        Me.xServerLab.Text = "数据库服务器:"
        '
        'xWindows
        '
        Me.xWindows.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xWindows.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.xWindows.Checked = True
        Me.xWindows.CheckState = System.Windows.Forms.CheckState.Checked
        Me.xWindows.CheckValue = "Y"
        Me.xWindows.Location = New System.Drawing.Point(154, 143)
        Me.xWindows.Name = "xWindows"
        Me.xWindows.Size = New System.Drawing.Size(104, 23)
        Me.xWindows.TabIndex = 2
        Me.xWindows.Text = "Windows认证"
        '
        'xSqlServer
        '
        Me.xSqlServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xSqlServer.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.xSqlServer.Location = New System.Drawing.Point(272, 143)
        Me.xSqlServer.Name = "xSqlServer"
        Me.xSqlServer.Size = New System.Drawing.Size(137, 23)
        Me.xSqlServer.TabIndex = 3
        Me.xSqlServer.Text = "Sql Server认证"
        '
        'xServer
        '
        Me.xServer.Border.Class = "TextBoxBorder"
        Me.xServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xServer.Location = New System.Drawing.Point(154, 103)
        Me.xServer.Name = "xServer"
        Me.xServer.Size = New System.Drawing.Size(315, 21)
        Me.xServer.TabIndex = 1
        Me.xServer.Text = ".\SqlExpress"
        '
        'xUserID
        '
        Me.xUserID.Border.Class = "TextBoxBorder"
        Me.xUserID.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xUserID.Location = New System.Drawing.Point(154, 182)
        Me.xUserID.Name = "xUserID"
        Me.xUserID.Size = New System.Drawing.Size(184, 21)
        Me.xUserID.TabIndex = 5
        '
        'xUserIDLab
        '
        Me.xUserIDLab.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xUserIDLab.Location = New System.Drawing.Point(37, 182)
        Me.xUserIDLab.Name = "xUserIDLab"
        Me.xUserIDLab.Size = New System.Drawing.Size(94, 23)
        Me.xUserIDLab.TabIndex = 4
        Me.xUserIDLab.Text = "用户名:"
        '
        'xUserPWD
        '
        Me.xUserPWD.Border.Class = "TextBoxBorder"
        Me.xUserPWD.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xUserPWD.Location = New System.Drawing.Point(154, 221)
        Me.xUserPWD.Name = "xUserPWD"
        Me.xUserPWD.Size = New System.Drawing.Size(241, 21)
        Me.xUserPWD.TabIndex = 7
        '
        'xUserPWDLab
        '
        Me.xUserPWDLab.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xUserPWDLab.Location = New System.Drawing.Point(37, 221)
        Me.xUserPWDLab.Name = "xUserPWDLab"
        Me.xUserPWDLab.Size = New System.Drawing.Size(75, 23)
        Me.xUserPWDLab.TabIndex = 6
        Me.xUserPWDLab.Text = "密码:"
        '
        'xOK
        '
        Me.xOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.xOK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.xOK.Location = New System.Drawing.Point(313, 273)
        Me.xOK.Name = "xOK"
        Me.xOK.Size = New System.Drawing.Size(75, 23)
        Me.xOK.TabIndex = 9
        Me.xOK.Text = "确定"
        '
        'xCancel
        '
        Me.xCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.xCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.xCancel.Location = New System.Drawing.Point(402, 273)
        Me.xCancel.Name = "xCancel"
        Me.xCancel.Size = New System.Drawing.Size(75, 23)
        Me.xCancel.TabIndex = 10
        Me.xCancel.Text = "取消"
        '
        'xAuthLab
        '
        Me.xAuthLab.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xAuthLab.Location = New System.Drawing.Point(13, 143)
        Me.xAuthLab.Name = "xAuthLab"
        Me.xAuthLab.Size = New System.Drawing.Size(123, 23)
        Me.xAuthLab.TabIndex = 12
        Me.xAuthLab.Text = "认证类型:"
        '
        'xProgressBar
        '
        Me.xProgressBar.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xProgressBar.ChunkColor = System.Drawing.Color.White
        Me.xProgressBar.ChunkColor2 = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.xProgressBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.xProgressBar.Location = New System.Drawing.Point(0, 81)
        Me.xProgressBar.Name = "xProgressBar"
        Me.xProgressBar.ProgressType = DevComponents.DotNetBar.eProgressItemType.Marquee
        Me.xProgressBar.Size = New System.Drawing.Size(497, 8)
        Me.xProgressBar.TabIndex = 13
        Me.xProgressBar.Text = "ProgressBarX1"
        Me.xProgressBar.Value = 100
        Me.xProgressBar.Visible = False
        '
        'xBackgroundWorker
        '
        Me.xBackgroundWorker.WorkerSupportsCancellation = True
        '
        'xImport
        '
        Me.xImport.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.xImport.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.xImport.Location = New System.Drawing.Point(154, 273)
        Me.xImport.Name = "xImport"
        Me.xImport.Size = New System.Drawing.Size(145, 23)
        Me.xImport.TabIndex = 14
        Me.xImport.Text = "从EntisMAX(LNG)导入"
        '
        'xOpenFile
        '
        Me.xOpenFile.AddExtension = False
        Me.xOpenFile.DefaultExt = "exe"
        Me.xOpenFile.FileName = "ElbeniaPC.exe"
        Me.xOpenFile.Filter = "ElbeniaMax(PC)主程序文件|*.exe|所有文件|*.*"
        Me.xOpenFile.Title = "请选择主程序文件,文件名称一般为Entis PC或Entis MAX"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 252)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(497, 8)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rLogin
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(497, 81)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'FMConnectDatabase
        '
        Me.AcceptButton = Me.xOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 307)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.xImport)
        Me.Controls.Add(Me.xProgressBar)
        Me.Controls.Add(Me.xAuthLab)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.xCancel)
        Me.Controls.Add(Me.xOK)
        Me.Controls.Add(Me.xUserPWD)
        Me.Controls.Add(Me.xUserPWDLab)
        Me.Controls.Add(Me.xUserID)
        Me.Controls.Add(Me.xUserIDLab)
        Me.Controls.Add(Me.xSqlServer)
        Me.Controls.Add(Me.xWindows)
        Me.Controls.Add(Me.xServer)
        Me.Controls.Add(Me.xServerLab)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FMConnectDatabase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "连接到服务器--使用本软件时,请退出其他正在使用数据库的软件,如Entis MAX"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xServerLab As DevComponents.DotNetBar.LabelX
    Friend WithEvents xWindows As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents xSqlServer As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents xServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents xUserID As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents xUserIDLab As DevComponents.DotNetBar.LabelX
    Friend WithEvents xUserPWD As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents xUserPWDLab As DevComponents.DotNetBar.LabelX
    Friend WithEvents xOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents xCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents xAuthLab As DevComponents.DotNetBar.LabelX
    Friend WithEvents xProgressBar As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents xTimer As System.Windows.Forms.Timer
    Friend WithEvents xBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents xImport As DevComponents.DotNetBar.ButtonX
    Friend WithEvents xOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
