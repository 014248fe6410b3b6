<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMAdmin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMAdmin))
        Me.ItemPanel1 = New DevComponents.DotNetBar.ItemPanel
        Me.LabelItem1 = New DevComponents.DotNetBar.LabelItem
        Me.ItemContainer1 = New DevComponents.DotNetBar.ItemContainer
        Me.LabelItem2 = New DevComponents.DotNetBar.LabelItem
        Me.TextBoxItem1 = New DevComponents.DotNetBar.TextBoxItem
        Me.ItemContainer2 = New DevComponents.DotNetBar.ItemContainer
        Me.LabelItem3 = New DevComponents.DotNetBar.LabelItem
        Me.TextBoxItem2 = New DevComponents.DotNetBar.TextBoxItem
        Me.ItemContainer3 = New DevComponents.DotNetBar.ItemContainer
        Me.xOK = New DevComponents.DotNetBar.ButtonItem
        Me.xCancel = New DevComponents.DotNetBar.ButtonItem
        Me.SuspendLayout()
        ' ItemPanel1
        Me.ItemPanel1.BackgroundStyle.BackColor = System.Drawing.Color.White
        Me.ItemPanel1.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ItemPanel1.BackgroundStyle.BorderBottomWidth = 1
        Me.ItemPanel1.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(157, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.ItemPanel1.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ItemPanel1.BackgroundStyle.BorderLeftWidth = 1
        Me.ItemPanel1.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ItemPanel1.BackgroundStyle.BorderRightWidth = 1
        Me.ItemPanel1.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ItemPanel1.BackgroundStyle.BorderTopWidth = 1
        Me.ItemPanel1.BackgroundStyle.PaddingBottom = 1
        Me.ItemPanel1.BackgroundStyle.PaddingLeft = 1
        Me.ItemPanel1.BackgroundStyle.PaddingRight = 1
        Me.ItemPanel1.BackgroundStyle.PaddingTop = 1
        Me.ItemPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemPanel1.Font = New System.Drawing.Font("宋体", 12.0!)
        Me.ItemPanel1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem1, Me.ItemContainer1, Me.ItemContainer2, Me.ItemContainer3})
        Me.ItemPanel1.ItemSpacing = 8
        Me.ItemPanel1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ItemPanel1.Name = "ItemPanel1"
        Me.ItemPanel1.Size = New System.Drawing.Size(405, 124)
        Me.ItemPanel1.TabIndex = 0
        Me.ItemPanel1.Text = "ItemPanel1"
        ' LabelItem1
        Me.LabelItem1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.LabelItem1.BorderType = DevComponents.DotNetBar.eBorderType.Sunken
        Me.LabelItem1.Font = New System.Drawing.Font("宋体", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelItem1.ForeColor = System.Drawing.Color.Red
        Me.LabelItem1.Name = "LabelItem1"
        Me.LabelItem1.Text = "您是第一次使用本软件,请设置管理员密码"
        ' ItemContainer1
        Me.ItemContainer1.Name = "ItemContainer1"
        Me.ItemContainer1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem2, Me.TextBoxItem1})
        ' LabelItem2
        Me.LabelItem2.Name = "LabelItem2"
        Me.LabelItem2.Text = "管理员密码:"
        ' TextBoxItem1
        Me.TextBoxItem1.Caption = "TextBoxItem1"
        Me.TextBoxItem1.Name = "TextBoxItem1"
        Me.TextBoxItem1.TextBoxWidth = 150
        Me.TextBoxItem1.WatermarkColor = System.Drawing.SystemColors.GrayText
        ' ItemContainer2
        Me.ItemContainer2.Name = "ItemContainer2"
        Me.ItemContainer2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem3, Me.TextBoxItem2})
        Me.ItemContainer2.Visible = False
        ' LabelItem3
        Me.LabelItem3.Name = "LabelItem3"
        Me.LabelItem3.Text = "重复密码: "
        ' TextBoxItem2
        Me.TextBoxItem2.Caption = "TextBoxItem2"
        Me.TextBoxItem2.Name = "TextBoxItem2"
        Me.TextBoxItem2.TextBoxWidth = 150
        Me.TextBoxItem2.WatermarkColor = System.Drawing.SystemColors.GrayText
        ' ItemContainer3
        Me.ItemContainer3.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.ItemContainer3.Name = "ItemContainer3"
        Me.ItemContainer3.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xOK, Me.xCancel})
        ' xOK
        Me.xOK.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xOK.Image = My.Resources.Resources.rOK_16
        Me.xOK.ImageListSizeSelection = CType((0 - 1), DevComponents.DotNetBar.eButtonImageListSelection)
        Me.xOK.ImagePaddingHorizontal = 8
        Me.xOK.Name = "xOK"
        Me.xOK.Text = "确定"
        ' xCancel
        Me.xCancel.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xCancel.Image = My.Resources.Resources.rCancel_16
        Me.xCancel.ImageListSizeSelection = CType((0 - 1), DevComponents.DotNetBar.eButtonImageListSelection)
        Me.xCancel.ImagePaddingHorizontal = 8
        Me.xCancel.Name = "xCancel"
        Me.xCancel.Text = "取消"
        ' FMAdmin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(405, 124)
        Me.Controls.Add(Me.ItemPanel1)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FMAdmin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管理员设置"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ItemPanel1 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents LabelItem1 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents ItemContainer1 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents LabelItem2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents TextBoxItem1 As DevComponents.DotNetBar.TextBoxItem
    Friend WithEvents ItemContainer2 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents LabelItem3 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents TextBoxItem2 As DevComponents.DotNetBar.TextBoxItem
    Friend WithEvents ItemContainer3 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents xOK As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xCancel As DevComponents.DotNetBar.ButtonItem
End Class
