<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMDBUserManager
    Inherits System.Windows.Forms.Form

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
        Me.RibbonBar1 = New DevComponents.DotNetBar.RibbonBar()
        Me.xAddUser = New DevComponents.DotNetBar.ButtonItem()
        Me.xDele = New DevComponents.DotNetBar.ButtonItem()
        Me.xModifyPWD = New DevComponents.DotNetBar.ButtonItem()
        Me.xUser = New DevComponents.DotNetBar.ItemPanel()
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem()
        Me.SuspendLayout()
        '
        'RibbonBar1
        '
        Me.RibbonBar1.AutoOverflowEnabled = True
        '
        '
        '
        Me.RibbonBar1.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.RibbonBar1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonBar1.ContainerControlProcessDialogKey = True
        Me.RibbonBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.RibbonBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xAddUser, Me.xDele, Me.xModifyPWD})
        Me.RibbonBar1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonBar1.Name = "RibbonBar1"
        Me.RibbonBar1.Size = New System.Drawing.Size(608, 34)
        Me.RibbonBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.RibbonBar1.TabIndex = 0
        Me.RibbonBar1.Text = "RibbonBar1"
        '
        '
        '
        Me.RibbonBar1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.RibbonBar1.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonBar1.TitleVisible = False
        '
        'xAddUser
        '
        Me.xAddUser.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xAddUser.Name = "xAddUser"
        Me.xAddUser.SubItemsExpandWidth = 14
        Me.xAddUser.Symbol = ChrW(&HF055)
        Me.xAddUser.Text = "添加用户"
        '
        'xDele
        '
        Me.xDele.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xDele.Name = "xDele"
        Me.xDele.SubItemsExpandWidth = 14
        Me.xDele.Symbol = ChrW(&HF056)
        Me.xDele.Text = "删除用户"
        '
        'xModifyPWD
        '
        Me.xModifyPWD.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xModifyPWD.Name = "xModifyPWD"
        Me.xModifyPWD.SubItemsExpandWidth = 14
        Me.xModifyPWD.Symbol = ChrW(&HF084)
        Me.xModifyPWD.Text = "修改密码"
        '
        'xUser
        '
        '
        '
        '
        Me.xUser.BackgroundStyle.Class = "ItemPanel"
        Me.xUser.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xUser.ContainerControlProcessDialogKey = True
        Me.xUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xUser.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem1})
        Me.xUser.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.xUser.Location = New System.Drawing.Point(0, 34)
        Me.xUser.Name = "xUser"
        Me.xUser.Size = New System.Drawing.Size(608, 293)
        Me.xUser.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.xUser.TabIndex = 1
        Me.xUser.Text = "ItemPanel1"
        '
        'ButtonItem1
        '
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "ButtonItem1"
        '
        'FMDBUserManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 327)
        Me.Controls.Add(Me.xUser)
        Me.Controls.Add(Me.RibbonBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FMDBUserManager"
        Me.Text = "数据库用户管理"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RibbonBar1 As DevComponents.DotNetBar.RibbonBar
    Friend WithEvents xAddUser As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xDele As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xModifyPWD As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xUser As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents ButtonItem1 As DevComponents.DotNetBar.ButtonItem
End Class
