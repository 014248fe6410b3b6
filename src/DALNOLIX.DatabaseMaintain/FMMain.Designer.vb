<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMMain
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
        Me.xRibbonBar = New DevComponents.DotNetBar.RibbonBar()
        Me.xConnect = New DevComponents.DotNetBar.ButtonItem()
        Me.xProperty = New DevComponents.DotNetBar.ButtonItem()
        Me.xOnline = New DevComponents.DotNetBar.ButtonItem()
        Me.xOffline = New DevComponents.DotNetBar.ButtonItem()
        Me.xEmergency = New DevComponents.DotNetBar.ButtonItem()
        Me.xMultiUser = New DevComponents.DotNetBar.ButtonItem()
        Me.xSingleUser = New DevComponents.DotNetBar.ButtonItem()
        Me.xRestrictedUser = New DevComponents.DotNetBar.ButtonItem()
        Me.xBackup = New DevComponents.DotNetBar.ButtonItem()
        Me.xRestore = New DevComponents.DotNetBar.ButtonItem()
        Me.xRestoreNew = New DevComponents.DotNetBar.ButtonItem()
        Me.xAttach = New DevComponents.DotNetBar.ButtonItem()
        Me.xDetach = New DevComponents.DotNetBar.ButtonItem()
        Me.xDrop = New DevComponents.DotNetBar.ButtonItem()
        Me.xCheck = New DevComponents.DotNetBar.ButtonItem()
        Me.xShrink = New DevComponents.DotNetBar.ButtonItem()
        Me.xScript = New DevComponents.DotNetBar.ButtonItem()
        Me.xTable = New DevComponents.DotNetBar.ButtonItem()
        Me.xUser = New DevComponents.DotNetBar.ButtonItem()
        Me.xExit = New DevComponents.DotNetBar.ButtonItem()
        Me.xDatabaseView = New DevComponents.DotNetBar.Controls.DataGridViewX()
        CType(Me.xDatabaseView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'xRibbonBar
        '
        Me.xRibbonBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.xRibbonBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.xConnect, Me.xProperty, Me.xOnline, Me.xOffline, Me.xEmergency, Me.xMultiUser, Me.xSingleUser, Me.xRestrictedUser, Me.xBackup, Me.xRestore, Me.xRestoreNew, Me.xAttach, Me.xDetach, Me.xDrop, Me.xCheck, Me.xShrink, Me.xScript, Me.xTable, Me.xUser, Me.xExit})
        Me.xRibbonBar.Location = New System.Drawing.Point(0, 0)
        Me.xRibbonBar.Name = "xRibbonBar"
        Me.xRibbonBar.Size = New System.Drawing.Size(984, 100)
        Me.xRibbonBar.TabIndex = 0
        Me.xRibbonBar.TitleVisible = False
        '
        'xConnect
        '
        Me.xConnect.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rConnect_24
        Me.xConnect.Name = "xConnect"
        Me.xConnect.Text = "连接服务器"
        '
        'xProperty
        '
        Me.xProperty.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rDatabaseMaintain_32
        Me.xProperty.Name = "xProperty"
        Me.xProperty.Text = "属性"
        '
        'xOnline
        '
        Me.xOnline.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rRW_24
        Me.xOnline.Name = "xOnline"
        Me.xOnline.Text = "联机"
        '
        'xOffline
        '
        Me.xOffline.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rReadonly_24
        Me.xOffline.Name = "xOffline"
        Me.xOffline.Text = "脱机"
        '
        'xEmergency
        '
        Me.xEmergency.Name = "xEmergency"
        Me.xEmergency.Text = "紧急"
        '
        'xMultiUser
        '
        Me.xMultiUser.Name = "xMultiUser"
        Me.xMultiUser.Text = "多用户"
        '
        'xSingleUser
        '
        Me.xSingleUser.Name = "xSingleUser"
        Me.xSingleUser.Text = "单用户"
        '
        'xRestrictedUser
        '
        Me.xRestrictedUser.Name = "xRestrictedUser"
        Me.xRestrictedUser.Text = "限制用户"
        '
        'xBackup
        '
        Me.xBackup.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rBackup_24
        Me.xBackup.Name = "xBackup"
        Me.xBackup.Text = "备份"
        '
        'xRestore
        '
        Me.xRestore.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rRestoreDB_24
        Me.xRestore.Name = "xRestore"
        Me.xRestore.Text = "还原"
        '
        'xRestoreNew
        '
        Me.xRestoreNew.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rRestore_24
        Me.xRestoreNew.Name = "xRestoreNew"
        Me.xRestoreNew.Text = "还原为新数据库"
        '
        'xAttach
        '
        Me.xAttach.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rEmptyDatabase_24
        Me.xAttach.Name = "xAttach"
        Me.xAttach.Text = "附加"
        '
        'xDetach
        '
        Me.xDetach.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rDetach_24
        Me.xDetach.Name = "xDetach"
        Me.xDetach.Text = "分离"
        '
        'xDrop
        '
        Me.xDrop.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rDele_24
        Me.xDrop.Name = "xDrop"
        Me.xDrop.Text = "删除"
        '
        'xCheck
        '
        Me.xCheck.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rDatabaseMaintain_24
        Me.xCheck.Name = "xCheck"
        Me.xCheck.Text = "检查"
        '
        'xShrink
        '
        Me.xShrink.Name = "xShrink"
        Me.xShrink.Text = "收缩"
        '
        'xScript
        '
        Me.xScript.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rScript_24
        Me.xScript.Name = "xScript"
        Me.xScript.Text = "脚本"
        '
        'xTable
        '
        Me.xTable.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rTable
        Me.xTable.Name = "xTable"
        Me.xTable.Text = "表"
        '
        'xUser
        '
        Me.xUser.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rUser_24
        Me.xUser.Name = "xUser"
        Me.xUser.Text = "用户"
        '
        'xExit
        '
        Me.xExit.Image = Global.DALNOLIX.DatabaseMaintain.My.Resources.Resources.rExit
        Me.xExit.Name = "xExit"
        Me.xExit.Text = "退出"
        '
        'xDatabaseView
        '
        Me.xDatabaseView.AllowUserToAddRows = False
        Me.xDatabaseView.AllowUserToDeleteRows = False
        Me.xDatabaseView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xDatabaseView.Location = New System.Drawing.Point(0, 100)
        Me.xDatabaseView.MultiSelect = False
        Me.xDatabaseView.Name = "xDatabaseView"
        Me.xDatabaseView.ReadOnly = True
        Me.xDatabaseView.RowHeadersVisible = False
        Me.xDatabaseView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.xDatabaseView.Size = New System.Drawing.Size(984, 401)
        Me.xDatabaseView.TabIndex = 1
        '
        'FMMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 501)
        Me.Controls.Add(Me.xDatabaseView)
        Me.Controls.Add(Me.xRibbonBar)
        Me.Name = "FMMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "数据库维护"
        CType(Me.xDatabaseView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xRibbonBar As DevComponents.DotNetBar.RibbonBar
    Friend WithEvents xConnect As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xProperty As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xOnline As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xOffline As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xEmergency As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xMultiUser As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xSingleUser As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xRestrictedUser As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xBackup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xRestore As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xRestoreNew As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xAttach As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xDetach As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xDrop As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xCheck As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xShrink As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xScript As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xTable As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xUser As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xExit As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents xDatabaseView As DevComponents.DotNetBar.Controls.DataGridViewX
End Class
