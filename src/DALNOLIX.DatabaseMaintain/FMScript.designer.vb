<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMScript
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
    '您可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.xRibbonBar = New DevComponents.DotNetBar.RibbonBar()
        Me.xExecute = New DevComponents.DotNetBar.ButtonItem()
        Me.xParse = New DevComponents.DotNetBar.ButtonItem()
        Me.xClose = New DevComponents.DotNetBar.ButtonItem()
        Me.xEncrypt = New DevComponents.DotNetBar.ButtonItem()
        Me.xSliderTimeout = New DevComponents.DotNetBar.SliderItem()
        Me.xProgress = New DevComponents.DotNetBar.CircularProgressItem()
        Me.xScriptItems = New DevComponents.DotNetBar.ItemPanel()
        Me.xScriptText = New DevComponents.DotNetBar.Controls.RichTextBoxEx()
        Me.xOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.xBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'xRibbonBar
        '
        Me.xRibbonBar.AutoOverflowEnabled = True
        Me.xRibbonBar.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xRibbonBar.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xRibbonBar.ContainerControlProcessDialogKey = True
        Me.xRibbonBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.xRibbonBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xExecute, Me.xParse, Me.xClose, Me.xEncrypt, Me.xSliderTimeout, Me.xProgress})
        Me.xRibbonBar.Location = New System.Drawing.Point(0, 0)
        Me.xRibbonBar.Name = "xRibbonBar"
        Me.xRibbonBar.Size = New System.Drawing.Size(826, 25)
        Me.xRibbonBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        Me.xRibbonBar.TabIndex = 0
        Me.xRibbonBar.Text = "RibbonBar1"
        Me.xRibbonBar.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xRibbonBar.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xRibbonBar.TitleVisible = False
        '
        'xExecute
        '
        Me.xExecute.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xExecute.Image = My.Resources.Resources.rExecute_16
        Me.xExecute.Name = "xExecute"
        Me.xExecute.SubItemsExpandWidth = 14
        Me.xExecute.Text = "执行"
        '
        'xParse
        '
        Me.xParse.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xParse.Image = My.Resources.Resources.rParse_16
        Me.xParse.Name = "xParse"
        Me.xParse.SubItemsExpandWidth = 14
        Me.xParse.Text = "分析"
        '
        'xClose
        '
        Me.xClose.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xClose.Image = My.Resources.Resources.rClose_16
        Me.xClose.Name = "xClose"
        Me.xClose.SubItemsExpandWidth = 14
        Me.xClose.Text = "关闭"
        '
        'xEncrypt
        '
        Me.xEncrypt.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xEncrypt.Image = My.Resources.Resources.rEncrypt_16
        Me.xEncrypt.Name = "xEncrypt"
        Me.xEncrypt.SubItemsExpandWidth = 14
        Me.xEncrypt.Text = "加密脚本"
        '
        'xSliderTimeout
        '
        Me.xSliderTimeout.LabelWidth = 150
        Me.xSliderTimeout.Maximum = 3600
        Me.xSliderTimeout.Minimum = 30
        Me.xSliderTimeout.Name = "xSliderTimeout"
        Me.xSliderTimeout.Text = "执行超时时间（600秒）"
        Me.xSliderTimeout.Tooltip = "当历史数据较多，或执行的代码较多时，数据库需要较长的时间执行，此时请调大超时时间,以确保程序能正常执行完毕"
        Me.xSliderTimeout.Value = 600
        Me.xSliderTimeout.Width = 150
        '
        'xProgress
        '
        Me.xProgress.Name = "xProgress"
        Me.xProgress.Visible = False
        '
        'xScriptItems
        '
        '
        '
        '
        Me.xScriptItems.BackgroundStyle.Class = "ItemPanel"
        Me.xScriptItems.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xScriptItems.ContainerControlProcessDialogKey = True
        Me.xScriptItems.Dock = System.Windows.Forms.DockStyle.Left
        Me.xScriptItems.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.xScriptItems.Location = New System.Drawing.Point(0, 25)
        Me.xScriptItems.Name = "xScriptItems"
        Me.xScriptItems.Size = New System.Drawing.Size(216, 479)
        Me.xScriptItems.TabIndex = 1
        Me.xScriptItems.Text = "ItemPanel1"
        '
        'xScriptText
        '
        '
        '
        '
        Me.xScriptText.AutoWordSelection = True
        Me.xScriptText.BackgroundStyle.Class = "RichTextBoxBorder"
        Me.xScriptText.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.xScriptText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xScriptText.Location = New System.Drawing.Point(216, 25)
        Me.xScriptText.Name = "xScriptText"
        Me.xScriptText.ReadOnly = True
        Me.xScriptText.Size = New System.Drawing.Size(610, 479)
        Me.xScriptText.TabIndex = 2
        '
        'xOpenFileDialog
        '
        Me.xOpenFileDialog.DefaultExt = "eds"
        Me.xOpenFileDialog.FileName = "Script.eds"
        Me.xOpenFileDialog.Filter = """脚本文件|*.eds|所有文件|*.*"
        '
        'FMScript
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(826, 504)
        Me.Controls.Add(Me.xScriptText)
        Me.Controls.Add(Me.xScriptItems)
        Me.Controls.Add(Me.xRibbonBar)
        Me.DoubleBuffered = True
        Me.Name = "FMScript"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "执行脚本"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xRibbonBar As DevComponents.DotNetBar.RibbonBar
    Friend WithEvents xScriptItems As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents xExecute As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xParse As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xScriptText As DevComponents.DotNetBar.Controls.RichTextBoxEx
    Friend WithEvents xClose As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xEncrypt As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xOpenFileDialog As OpenFileDialog
    Friend WithEvents xSliderTimeout As DevComponents.DotNetBar.SliderItem
    Friend WithEvents xProgress As DevComponents.DotNetBar.CircularProgressItem
    Friend WithEvents xBackgroundWorker As System.ComponentModel.BackgroundWorker
End Class
