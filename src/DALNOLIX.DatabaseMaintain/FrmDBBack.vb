' Backs up a SQL Server database to a timestamped .bak file in a folder the user picks, running
' the backup on a BackgroundWorker so the form stays responsive. The caller must set
' mConnectionString and mBackupDB before the backup button is pressed. btnBack_Click validates the
' inputs, then starts a looping progress bar and the worker. RunWorkerCompleted stops the timer,
' re-enables the buttons and reports success or the error.
Imports System.Data.SqlClient
Imports Mana.ShareModel.TDataEntity

Public Class FrmDBBack

    Public mForDBUpdate As Boolean = False
    Public mConnectionString As String
    ''' <summary>
    ''' Must be set before backing up; its mName is sent as the database name in the BACKUP
    ''' statement.
    ''' </summary>
    Public mBackupDB As DatabaseInfo

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        xFolder.SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        If xFolder.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtFile.Text = xFolder.SelectedPath
        End If
        checkControl()
    End Sub
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        '检查是否选择了备份目录
        If IO.Directory.Exists(txtFile.Text) = False Then
            MsgBox("请设置正确的备份路径", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Exit Sub
        End If
        '检查是否选择了要备份的数据库
        If mBackupDB Is Nothing Then
            MsgBox("未选择要备份的数据库", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Exit Sub
        End If

        progBack.Visible = True
        progBack.Value = progBack.Minimum
        ' Moves the bar off its minimum at once, so movement shows before the first timer tick.
        progBack.Increment(1)
        btnBack.Enabled = False
        ' Kept disabled while the worker runs, so the form cannot be closed mid-backup.
        xCancel.Enabled = False
        xTimer1.Start()
        ' The folder path is handed over as the worker argument, so the background thread never
        ' reads the text box.
        xWorker.RunWorkerAsync(txtFile.Text)
    End Sub
    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        Me.Close()
    End Sub
    Private Sub xWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles xWorker.DoWork
        Dim xPath As String
        xPath = e.Argument
        ' Creates the folder if it has been removed since the check in btnBack_Click.
        If IO.Directory.Exists(xPath) = False Then
            IO.Directory.CreateDirectory(xPath)
        End If
        ' Builds a name such as folder\ElbeniaDByyyy-MM-dd HHmmss.bak; the time has no colons,
        ' which Windows file names do not allow, and two backups in the same second get the same
        ' name.
        xPath = xPath & "\" & String.Format("ElbeniaDB{0}.bak", DateTime.Now.ToString("yyyy-MM-dd HHmmss"))

        Using sqlConn As New SqlClient.SqlConnection(mConnectionString)
            '执行BACKUP DATABASE
            Dim xCmd As New SqlClient.SqlCommand
            xCmd.Connection = sqlConn
            Try
                sqlConn.Open()
                xCmd.CommandType = CommandType.Text
                xCmd.CommandText = "BACKUP DATABASE @dbName"
                xCmd.CommandText &= " TO DISK= @diskPath"
                ' WITH FORMAT writes a new media header, replacing any existing backup sets in the
                ' target file.
                xCmd.CommandText &= " WITH FORMAT;"
                xCmd.Parameters.AddWithValue("@dbName", mBackupDB.mName)
                xCmd.Parameters.AddWithValue("@diskPath", xPath)
                xCmd.ExecuteNonQuery()
            Catch ex As Exception
                ' RunWorkerCompleted reports the failure through e.Error.
                Throw
            Finally
                If sqlConn.State = ConnectionState.Open Then
                    sqlConn.Close()
                End If
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork ends, so it can update controls directly.
    ''' </summary>
    Private Sub xWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles xWorker.RunWorkerCompleted
        xTimer1.Stop()
        progBack.Value = progBack.Maximum
        progBack.Visible = False
        btnBack.Enabled = True
        xCancel.Enabled = True
        If e.Error IsNot Nothing Then
            MsgBox("备份数据库出现错误：" & e.Error.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Else
            If e.Cancelled = False Then
                If MsgBox("数据库备份已完成，是否关闭本窗体？", MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                    Me.Close()
                End If
            End If
        End If
        checkControl()
    End Sub


    Private Sub xTimer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xTimer1.Tick
        progBack.Increment(1)
        ' Wraps the bar back to its minimum so it keeps cycling, because the backup reports no
        ' real progress.
        If progBack.Value >= progBack.Maximum Then
            progBack.Value = progBack.Minimum
        End If
    End Sub

    Private Sub FrmDBBack_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        checkControl()
    End Sub
    Private Sub checkControl()

    End Sub
End Class
