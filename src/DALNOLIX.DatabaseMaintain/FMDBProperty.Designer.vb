<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMDBProperty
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
        Me.xIsAutoShrink = New DevComponents.DotNetBar.CheckBoxItem()
        Me.ItemPanel1 = New DevComponents.DotNetBar.ItemPanel()
        Me.xRecoveryMode = New DevComponents.DotNetBar.ComboBoxItem()
        Me.xReadonly = New DevComponents.DotNetBar.CheckBoxItem()
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.xOK = New DevComponents.DotNetBar.ButtonX()
        Me.xCancel = New DevComponents.DotNetBar.ButtonX()
        Me.PanelEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'xIsAutoShrink
        '
        Me.xIsAutoShrink.Name = "xIsAutoShrink"
        Me.xIsAutoShrink.Text = "是否自动收缩"
        '
        'ItemPanel1
        '
        '
        '
        '
        Me.ItemPanel1.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanel1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemPanel1.ContainerControlProcessDialogKey = True
        Me.ItemPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemPanel1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xRecoveryMode, Me.xIsAutoShrink, Me.xReadonly})
        Me.ItemPanel1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ItemPanel1.Name = "ItemPanel1"
        Me.ItemPanel1.Size = New System.Drawing.Size(347, 254)
        Me.ItemPanel1.TabIndex = 0
        Me.ItemPanel1.Text = "ItemPanel1"
        '
        'xRecoveryMode
        '
        Me.xRecoveryMode.AlwaysShowCaption = True
        Me.xRecoveryMode.Caption = "数据库日志模式"
        Me.xRecoveryMode.DropDownHeight = 106
        Me.xRecoveryMode.ItemHeight = 16
        Me.xRecoveryMode.Name = "xRecoveryMode"
        '
        'xReadonly
        '
        Me.xReadonly.Checked = True
        Me.xReadonly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.xReadonly.Name = "xReadonly"
        Me.xReadonly.Text = "只读"
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanelEx1.Controls.Add(Me.xOK)
        Me.PanelEx1.Controls.Add(Me.xCancel)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelEx1.Location = New System.Drawing.Point(0, 208)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(347, 46)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 1
        '
        'xOK
        '
        Me.xOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.xOK.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.xOK.Location = New System.Drawing.Point(124, 9)
        Me.xOK.Name = "xOK"
        Me.xOK.Size = New System.Drawing.Size(97, 28)
        Me.xOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.xOK.TabIndex = 1
        Me.xOK.Text = "确定"
        '
        'xCancel
        '
        Me.xCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.xCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.xCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.xCancel.Location = New System.Drawing.Point(234, 9)
        Me.xCancel.Name = "xCancel"
        Me.xCancel.Size = New System.Drawing.Size(97, 28)
        Me.xCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.xCancel.TabIndex = 0
        Me.xCancel.Text = "取消"
        '
        'FMDBProperty
        '
        Me.AcceptButton = Me.xOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.xCancel
        Me.ClientSize = New System.Drawing.Size(347, 254)
        Me.Controls.Add(Me.PanelEx1)
        Me.Controls.Add(Me.ItemPanel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FMDBProperty"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "数据库属性设置"
        Me.PanelEx1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xIsAutoShrink As DevComponents.DotNetBar.CheckBoxItem
    Friend WithEvents ItemPanel1 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents xOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents xCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents xRecoveryMode As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents xReadonly As DevComponents.DotNetBar.CheckBoxItem
End Class
