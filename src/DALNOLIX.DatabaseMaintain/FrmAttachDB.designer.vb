<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAttachDB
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
        Me.fileDB = New System.Windows.Forms.OpenFileDialog
        Me.fileLog = New System.Windows.Forms.OpenFileDialog
        Me.xItemPanel = New DevComponents.DotNetBar.ItemPanel
        Me.ItemContainer2 = New DevComponents.DotNetBar.ItemContainer
        Me.LabelItem5 = New DevComponents.DotNetBar.LabelItem
        Me.ItemContainer1 = New DevComponents.DotNetBar.ItemContainer
        Me.LabelItem1 = New DevComponents.DotNetBar.LabelItem
        Me.txtDBFile = New DevComponents.DotNetBar.TextBoxItem
        Me.xData = New DevComponents.DotNetBar.ButtonItem
        Me.ItemContainer3 = New DevComponents.DotNetBar.ItemContainer
        Me.xRebuildLog = New DevComponents.DotNetBar.CheckBoxItem
        Me.xLogPanel = New DevComponents.DotNetBar.ItemContainer
        Me.LabelItem2 = New DevComponents.DotNetBar.LabelItem
        Me.txtLogFile = New DevComponents.DotNetBar.TextBoxItem
        Me.xLog = New DevComponents.DotNetBar.ButtonItem
        Me.ItemContainer4 = New DevComponents.DotNetBar.ItemContainer
        Me.LabelItem3 = New DevComponents.DotNetBar.LabelItem
        Me.xDatabaseName = New DevComponents.DotNetBar.TextBoxItem
        Me.ItemContainer5 = New DevComponents.DotNetBar.ItemContainer
        Me.xAttach = New DevComponents.DotNetBar.ButtonItem
        Me.LabelItem4 = New DevComponents.DotNetBar.LabelItem
        Me.xCancel = New DevComponents.DotNetBar.ButtonItem
        Me.LabelItem6 = New DevComponents.DotNetBar.LabelItem
        Me.SuspendLayout()
        '
        'fileDB
        '
        Me.fileDB.DefaultExt = "mdf"
        Me.fileDB.FileName = "DalnoLix.Net.mdf"
        Me.fileDB.Filter = "数据文件|*.mdf|所有文件|*.*"
        '
        'fileLog
        '
        Me.fileLog.DefaultExt = "ldf"
        Me.fileLog.FileName = "DalnoLix.net_log.ldf"
        Me.fileLog.Filter = "日志文件|*.ldf|所有文件|*.*"
        '
        'xItemPanel
        '
        Me.xItemPanel.BackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.xItemPanel.BackgroundStyle.BackColorGradientAngle = 90
        Me.xItemPanel.BackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.xItemPanel.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.xItemPanel.BackgroundStyle.BorderBottomWidth = 1
        Me.xItemPanel.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.xItemPanel.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.xItemPanel.BackgroundStyle.BorderLeftWidth = 1
        Me.xItemPanel.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.xItemPanel.BackgroundStyle.BorderRightWidth = 1
        Me.xItemPanel.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.xItemPanel.BackgroundStyle.BorderTopWidth = 1
        Me.xItemPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xItemPanel.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer2, Me.ItemContainer1, Me.ItemContainer3, Me.xLogPanel, Me.ItemContainer4, Me.ItemContainer5})
        Me.xItemPanel.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.xItemPanel.Location = New System.Drawing.Point(0, 0)
        Me.xItemPanel.Name = "xItemPanel"
        Me.xItemPanel.Size = New System.Drawing.Size(675, 143)
        Me.xItemPanel.TabIndex = 12
        Me.xItemPanel.Text = "ItemPanel1"
        '
        'ItemContainer2
        '
        Me.ItemContainer2.Name = "ItemContainer2"
        Me.ItemContainer2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem5})
        '
        'LabelItem5
        '
        Me.LabelItem5.Height = 10
        Me.LabelItem5.Name = "LabelItem5"
        '
        'ItemContainer1
        '
        Me.ItemContainer1.Name = "ItemContainer1"
        Me.ItemContainer1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem1, Me.txtDBFile, Me.xData})
        '
        'LabelItem1
        '
        Me.LabelItem1.Name = "LabelItem1"
        Me.LabelItem1.Text = "数据库文件"
        Me.LabelItem1.Width = 100
        '
        'txtDBFile
        '
        Me.txtDBFile.Caption = "TextBoxItem1"
        Me.txtDBFile.Name = "txtDBFile"
        Me.txtDBFile.Stretch = True
        Me.txtDBFile.TextBoxWidth = 500
        Me.txtDBFile.WatermarkColor = System.Drawing.SystemColors.GrayText
        '
        'xData
        '
        Me.xData.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet
        Me.xData.ImagePaddingHorizontal = 8
        Me.xData.Name = "xData"
        Me.xData.Text = "浏览..."
        '
        'ItemContainer3
        '
        Me.ItemContainer3.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.ItemContainer3.Name = "ItemContainer3"
        Me.ItemContainer3.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xRebuildLog})
        '
        'xRebuildLog
        '
        Me.xRebuildLog.Name = "xRebuildLog"
        Me.xRebuildLog.Text = "日志文件已丢失,重新生成日志文件"
        '
        'xLogPanel
        '
        Me.xLogPanel.Name = "xLogPanel"
        Me.xLogPanel.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem2, Me.txtLogFile, Me.xLog})
        '
        'LabelItem2
        '
        Me.LabelItem2.Name = "LabelItem2"
        Me.LabelItem2.Text = "日志文件"
        Me.LabelItem2.Width = 100
        '
        'txtLogFile
        '
        Me.txtLogFile.Caption = "TextBoxItem2"
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.TextBoxWidth = 500
        Me.txtLogFile.WatermarkColor = System.Drawing.SystemColors.GrayText
        '
        'xLog
        '
        Me.xLog.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet
        Me.xLog.ImagePaddingHorizontal = 8
        Me.xLog.Name = "xLog"
        Me.xLog.Text = "浏览..."
        '
        'ItemContainer4
        '
        Me.ItemContainer4.Name = "ItemContainer4"
        Me.ItemContainer4.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem3, Me.xDatabaseName})
        '
        'LabelItem3
        '
        Me.LabelItem3.Name = "LabelItem3"
        Me.LabelItem3.Text = "附加的逻辑名称"
        Me.LabelItem3.Width = 100
        '
        'xDatabaseName
        '
        Me.xDatabaseName.Caption = "TextBoxItem3"
        Me.xDatabaseName.Name = "xDatabaseName"
        Me.xDatabaseName.TextBoxWidth = 200
        Me.xDatabaseName.WatermarkColor = System.Drawing.SystemColors.GrayText
        '
        'ItemContainer5
        '
        Me.ItemContainer5.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Right
        Me.ItemContainer5.Name = "ItemContainer5"
        Me.ItemContainer5.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xAttach, Me.LabelItem4, Me.xCancel, Me.LabelItem6})
        '
        'xAttach
        '
        Me.xAttach.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xAttach.Image = My.Resources.Resources.rAdd_24
        Me.xAttach.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet
        Me.xAttach.ImagePaddingHorizontal = 8
        Me.xAttach.Name = "xAttach"
        Me.xAttach.Text = "附加"
        '
        'LabelItem4
        '
        Me.LabelItem4.Name = "LabelItem4"
        Me.LabelItem4.Width = 20
        '
        'xCancel
        '
        Me.xCancel.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.xCancel.Image = My.Resources.Resources.rCancel_24
        Me.xCancel.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.NotSet
        Me.xCancel.ImagePaddingHorizontal = 8
        Me.xCancel.Name = "xCancel"
        Me.xCancel.Text = "取消"
        '
        'LabelItem6
        '
        Me.LabelItem6.Name = "LabelItem6"
        Me.LabelItem6.Width = 30
        '
        'FrmAttachDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(675, 143)
        Me.Controls.Add(Me.xItemPanel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAttachDB"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "附加数据库"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fileDB As System.Windows.Forms.OpenFileDialog
    Friend WithEvents fileLog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents xItemPanel As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents ItemContainer1 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents LabelItem1 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents txtDBFile As DevComponents.DotNetBar.TextBoxItem
    Friend WithEvents xData As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xLogPanel As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer3 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer4 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer5 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents xRebuildLog As DevComponents.DotNetBar.CheckBoxItem
    Friend WithEvents LabelItem2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents txtLogFile As DevComponents.DotNetBar.TextBoxItem
    Friend WithEvents xLog As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LabelItem3 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents xDatabaseName As DevComponents.DotNetBar.TextBoxItem
    Friend WithEvents xAttach As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LabelItem4 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents xCancel As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ItemContainer2 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents LabelItem5 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents LabelItem6 As DevComponents.DotNetBar.LabelItem
End Class
