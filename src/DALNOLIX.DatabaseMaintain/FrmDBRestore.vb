' Restores a SQL Server database from a backup file that the user picks, from a form that can also
' be given a fixed target database. The restore button first reads the backup's file list, then
' chooses the database name and the data and log file paths, and then runs one parameterised
' RESTORE command over the same connection and command object. The target comes from mRestoreDB
' when it is set. Otherwise it comes from the backup itself, and the user is asked how to handle a
' name clash. All the work runs on the UI thread, with DoEvents calls keeping the progress bar
' painted.
Imports System.Data
Imports System.Data.SqlClient
Imports DevComponents.DotNetBar
Imports System.IO


Public Class FrmDBRestore
    ''' <summary>
    ''' Used to open the connection for both the file-list query and the restore.
    ''' </summary>
    Public mConnectionString As String
    ''' <summary>
    ''' When set, supplies the target name and data file path and skips the name-clash prompt; when
    ''' Nothing, both come from the backup.
    ''' </summary>
    Public mRestoreDB As DatabaseInfo

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim xDatabaseFile As String
        Dim xLogFile As String
        Dim xDatabaseName As String


        ' Both buttons stay disabled while DoEvents pumps messages, so a second click cannot start
        ' another restore; the Finally block re-enables them.
        btnRestore.Enabled = False
        btnCancel.Enabled = False
        progBack.Visible = True
        progBack.Value = progBack.Minimum
        ' The bar advances in seven steps of 10 before being set to Maximum once the restore
        ' succeeds.
        progBack.Increment(10)
        '判读备份文件是否存在
        If Not File.Exists(txtFile.Text) Then
            MsgBox("要还原的数据库文件已不存在，请重新选择要还原的文件", MsgBoxStyle.OkOnly)
            ' This early exit comes before the Try, so the controls are reset here by hand rather
            ' than by the Finally block.
            btnRestore.Enabled = True
            btnCancel.Enabled = True
            progBack.Visible = False
            Exit Sub
        End If
        '打开数据库连接
        Using xConn As New SqlConnection(Me.mConnectionString)
            Dim xCmd As New SqlCommand

            progBack.Increment(10)
            Application.DoEvents()
            Try
                progBack.Increment(10)
                Application.DoEvents()
                xConn.Open()
                xCmd.Connection = xConn
                progBack.Increment(10)
                Application.DoEvents()
                '得到归档集中的数据文件和日志文件的逻辑文件名
                progBack.Increment(10)
                Dim xDA As New SqlDataAdapter
                xDA.SelectCommand = xCmd
                xCmd.CommandText = "restore filelistonly from disk=@disk"
                ' The @disk parameter stays in the command's collection and is reused by the
                ' RESTORE statement below without being added again.
                xCmd.Parameters.AddWithValue("@disk", txtFile.Text)
                Dim xDT As New DataTable
                xDA.Fill(xDT)
                If xDT.Rows.Count <= 0 Then
                    MsgBox("无法获取要还原的数据库文件信息，请重新尝试或选择正确的备份文件")
                    ' Leaving here still runs the Finally block, so the buttons come back and the
                    ' bar is hidden.
                    Exit Sub
                End If
                Dim strMDFLogicName As String, strLDFLogicName As String
                ' The first file-list row is taken as the data file and the second as the log
                ' file; these logical names are what the MOVE clauses relocate.
                strMDFLogicName = xDT.Rows(0)("LogicalName")
                strLDFLogicName = xDT.Rows(1)("LogicalName")
                If Not mRestoreDB Is Nothing Then
                    xDatabaseFile = mRestoreDB.mDatabaseFileInfo.filename
                    ' The log path is derived by the same lowercase rewrite, so
                    ' "D:\Data\Sales.mdf" gives "d:\data\sales_log.ldf".
                    xLogFile = mRestoreDB.mDatabaseFileInfo.filename.ToLower.Replace(".mdf", "_log.ldf")
                    xDatabaseName = mRestoreDB.mName
                Else
                    Dim xFileInfo As FileInfo
                    xDatabaseFile = xDT.Rows(0)("PhysicalName")
                    xLogFile = xDT.Rows(1)("PhysicalName")
                    xDatabaseName = strMDFLogicName
                    ' The name is compared case-insensitively against the databases the main form
                    ' already lists.
                    If FMMain.mDatabaseList.Exists(Function(p As DatabaseInfo) As Boolean
                                                       Return String.Compare(p.mName, xDatabaseName, True) = 0
                                                   End Function) Then


                        ' Yes keeps the backup's name and paths and falls through to an
                        ' overwriting restore; No asks for a new data file; Cancel leaves the
                        ' method.
                        Dim xResult As MsgBoxResult = MsgBox("要还原的文件目标数据库已存在，是否覆盖？", MsgBoxStyle.YesNoCancel, My.Application.Info.Title)
                        If xResult = MsgBoxResult.Cancel Then
                            Exit Sub
                        Else
                            If xResult = MsgBoxResult.No Then
                                xSaveFileDialog.InitialDirectory = (New FileInfo(xDatabaseFile)).DirectoryName
                                xSaveFileDialog.FileName = xDatabaseName
                                ' The dialog repeats until the data file, the log file and the
                                ' derived name are all unused, and closing it without OK abandons
                                ' the restore.
                                While True
                                    If xSaveFileDialog.ShowDialog = DialogResult.OK Then
                                        xFileInfo = New FileInfo(xSaveFileDialog.FileName)
                                        xDatabaseFile = xSaveFileDialog.FileName
                                        xLogFile = xDatabaseFile.ToLower.Replace(".mdf", "_log.ldf")
                                        ' For example, "C:\db\Shop.MDF" gives the database name
                                        ' "Shop" and the log file "c:\db\shop_log.ldf".
                                        xDatabaseName = xFileInfo.Name.Replace(xFileInfo.Extension, "")
                                        If File.Exists(xDatabaseFile) Then
                                            MsgBox("您输入的数据库文件已存在!请重新输入", MsgBoxStyle.OkOnly, My.Application.Info.Title)
                                        ElseIf File.Exists(xLogFile) Then
                                            MsgBox("您输入的数据库日志文件已存在!请重新输入", MsgBoxStyle.OkOnly, My.Application.Info.Title)
                                        ElseIf FMMain.mDatabaseList.Exists(Function(p As DatabaseInfo) As Boolean
                                                                               Return String.Compare(p.mName, xDatabaseName, True) = 0
                                                                           End Function) Then
                                            MsgBox("您输入的数据库逻辑名称已存在!请重新输入", MsgBoxStyle.OkOnly, My.Application.Info.Title)
                                        Else
                                            Exit While
                                        End If
                                    Else
                                        Exit Sub
                                    End If
                                End While

                                ' The server's service account gets its access entry on the chosen
                                ' folder on every pass through this branch, whether or not the folder
                                ' is new.
                                RightManager.AddDirectorySecurity(xFileInfo.DirectoryName, "NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.AccessControlType.Allow)

                            End If
                        End If
                    Else
                        ' The database is not listed, so the backup's own physical paths are used.
                        ' Folders are created when missing, and only new folders get the service
                        ' account's access entry.
                        Dim xFInfo As New FileInfo(xDatabaseFile)
                        If My.Computer.FileSystem.DirectoryExists(xFInfo.DirectoryName) = False Then
                            My.Computer.FileSystem.CreateDirectory(xFInfo.DirectoryName)
                            RightManager.AddDirectorySecurity(xFInfo.DirectoryName, "NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.AccessControlType.Allow)
                        End If
                        xFInfo = New FileInfo(xLogFile)
                        If My.Computer.FileSystem.DirectoryExists(xFInfo.DirectoryName) = False Then
                            My.Computer.FileSystem.CreateDirectory(xFInfo.DirectoryName)
                            RightManager.AddDirectorySecurity(xFInfo.DirectoryName, "NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.AccessControlType.Allow)
                        End If
                    End If

                End If
                Application.DoEvents()
                progBack.Increment(10)
                Application.DoEvents()

                xCmd.CommandType = CommandType.Text

                ' MOVE puts each logical file at the chosen path, and REPLACE lets the restore
                ' overwrite an existing database with the same name.
                xCmd.CommandText = "RESTORE DATABASE @dbName" & vbCrLf
                xCmd.CommandText &= " FROM DISK= @disk" & vbCrLf
                xCmd.CommandText &= "WITH MOVE @mdfLogicName to @mdfFile" & vbCrLf
                xCmd.CommandText &= ",MOVE @ldfLogicName to @ldfFile," & vbCrLf
                xCmd.CommandText &= "REPLACE;" & vbCrLf
                xCmd.Parameters.AddWithValue("@dbName", xDatabaseName)
                xCmd.Parameters.AddWithValue("@mdfLogicName", strMDFLogicName)
                xCmd.Parameters.AddWithValue("@mdfFile", xDatabaseFile)
                xCmd.Parameters.AddWithValue("@ldfLogicName", strLDFLogicName)
                xCmd.Parameters.AddWithValue("@ldfFile", xLogFile)

                progBack.Increment(10)
                xCmd.ExecuteNonQuery()
                ' Reached only if ExecuteNonQuery does not throw, so a full bar means the restore
                ' completed.
                progBack.Value = progBack.Maximum
                Application.DoEvents()
            Catch ex As Exception
                ' The Exit Sub after the message keeps the success message below from showing
                ' after a failure.
                MsgBox("恢复数据库出现错误" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Exit Sub
            Finally
                ' Closing here as well as at the end of the Using block also covers the early
                ' exits inside the Try.
                If xConn.State = ConnectionState.Open Then xConn.Close()
                btnRestore.Enabled = True
                btnCancel.Enabled = True
                Application.DoEvents()
                progBack.Visible = False
            End Try

            ' Shown only when the Try finishes normally, since every failure or cancel path leaves
            ' the method earlier.
            MsgBox(String.Format("数据库还原成功,数据库逻辑名称{0},数据库文件路径为{1}", xDatabaseName, xDatabaseFile), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Using
    End Sub


    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' The chosen path is only stored here; whether the file still exists is checked again when
        ' Restore is clicked.
        If fileBack.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFile.Text = fileBack.FileName
        End If
    End Sub

 
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
