' A Windows Forms dialog that collects SQL Server connection settings, tests them on a background
' worker, and closes with OK once a connection to the master database opens. OK writes the control
' values into mCSBuilder, and connectServer locks the inputs and starts the worker plus a progress
' timer. DoWork reports an empty result on success or a message on failure. RunWorkerCompleted
' then restores the controls through connectEnd and either sets DialogResult or shows the message.
' Import fills the controls from a config file's connection string and runs the same OK path.
Imports System.Data.SqlClient
Public Class FMConnectDatabase
    ''' <summary>
    ''' Reused if the caller has already set it, so any keys that OK does not overwrite survive into
    ''' the tested connection string.
    ''' </summary>
    Public Property mCSBuilder As SqlClient.SqlConnectionStringBuilder
    Public Property mAttachDBFile As String

    Private Sub FMConnectDatabase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.xUserPWD.UseSystemPasswordChar = True
    End Sub

    Private Sub xWindows_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xWindows.CheckedChanged
        authTypeChanged()
    End Sub


    Private Sub authTypeChanged()
        Me.xUserID.Enabled = Not Me.xWindows.Checked
        Me.xUserPWD.Enabled = Not Me.xWindows.Checked
        Me.xUserIDLab.Enabled = Not Me.xWindows.Checked
        Me.xUserPWDLab.Enabled = Not Me.xWindows.Checked
        ' Switching to SQL Server authentication with an empty user box proposes "sa". Switching
        ' to Windows authentication clears the box.
        If Me.xUserID.Enabled Then
            If String.IsNullOrEmpty(Me.xUserID.Text) Then
                Me.xUserID.Text = "sa"
            End If
        Else
            Me.xUserID.Text = ""
        End If
    End Sub


    Private Sub xOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xOK.Click
        If Me.mCSBuilder Is Nothing Then
            Me.mCSBuilder = New SqlConnectionStringBuilder
        End If
        With Me.mCSBuilder
            ' With pooling off, every test opens a new physical connection instead of reusing a
            ' pooled one that might hide a bad setting.
            .Pooling = False
            .DataSource = Me.xServer.Text
            .IntegratedSecurity = Me.xWindows.Checked
            If Not .IntegratedSecurity Then
                .UserID = Me.xUserID.Text
                .Password = Me.xUserPWD.Text
            Else
                ' Dropping the keys stops credentials from an earlier SQL-auth attempt or a preset
                ' builder from riding along with integrated security.
                .Remove("User ID")
                .Remove("Password")
            End If
            ' Targeting master lets the test succeed without any particular application database
            ' existing.
            .InitialCatalog = "master"
        End With
        Me.connectServer()
    End Sub

    Private Sub connectServer()
        Me.xOK.Enabled = False
        Me.xCancel.Enabled = False
        Me.xServer.Enabled = False
        Me.xServerLab.Enabled = False
        Me.xAuthLab.Enabled = False
        Me.xWindows.Enabled = False
        Me.xSqlServer.Enabled = False
        Me.xUserID.Enabled = False
        Me.xUserIDLab.Enabled = False
        Me.xUserPWD.Enabled = False
        Me.xUserPWDLab.Enabled = False
        Me.xImport.Enabled = False

        ' RunWorkerAsync throws if the worker is already busy; OK and Import were disabled above so
        ' a second test cannot start.
        Me.xBackgroundWorker.RunWorkerAsync()
        Me.xProgressBar.Visible = True
        Me.xProgressBar.Value = 1
        Me.xTimer.Enabled = True
    End Sub


    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        If Me.xBackgroundWorker.IsBusy Then
            Me.xBackgroundWorker.CancelAsync()
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub xTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles xTimer.Tick
        ' The timer only animates the bar. With a Maximum of 100, the value climbs from 1 to 100
        ' and then wraps back to 1.
        If Me.xProgressBar.Value < Me.xProgressBar.Maximum Then
            Me.xProgressBar.Value += 1
        Else
            Me.xProgressBar.Value = 1
        End If
    End Sub

    Private Sub xBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles xBackgroundWorker.DoWork
        Dim connectionString As String = Me.mCSBuilder.ToString
        ' An empty result means success, so any failure has to produce non-empty text.
        If String.IsNullOrEmpty(connectionString) Then
            e.Result = "请正确设置数据库服务器的连接参数"
            Exit Sub
        End If
        Using cn As New SqlConnection(connectionString)
            Try
                cn.Open()
                e.Result = String.Empty
            Catch ex As Exception
                e.Result = "连接数据库服务器异常:" & ex.Message
            End Try
        End Using
    End Sub

    Private Sub connectEnd()
        Me.xOK.Enabled = True
        Me.xCancel.Enabled = True
        Me.xServer.Enabled = True
        Me.xServerLab.Enabled = True
        Me.xAuthLab.Enabled = True
        Me.xWindows.Enabled = True
        Me.xSqlServer.Enabled = True
        Me.xImport.Enabled = True
        Me.xUserID.Enabled = Not Me.xWindows.Checked
        Me.xUserIDLab.Enabled = Not Me.xWindows.Checked
        Me.xUserPWD.Enabled = Not Me.xWindows.Checked
        Me.xUserPWDLab.Enabled = Not Me.xWindows.Checked
        Me.xProgressBar.Visible = False
        Me.xTimer.Enabled = False
    End Sub

    Private Sub xBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles xBackgroundWorker.RunWorkerCompleted
        Me.connectEnd()
        ' CStr of a missing result gives an empty string, which this check also treats as success.
        If String.IsNullOrEmpty(CStr(e.Result)) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MsgBox(e.Result.ToString)
        End If
    End Sub

    Private Sub xImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xImport.Click
        If Me.xOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim appCfg As New AppConfigProxy(Me.xOpenFile.FileName)
            Dim cs As New SqlClient.SqlConnectionStringBuilder
            ' The current builder's string is passed as the second argument alongside the key
            ' name.
            cs.ConnectionString = appCfg.readConnectionString("baseConnectionString", Me.mCSBuilder.ConnectionString)
            Me.xServer.Text = cs.DataSource
            Me.xWindows.Checked = cs.IntegratedSecurity
            Me.xSqlServer.Checked = Not cs.IntegratedSecurity
            ' Setting xWindows.Checked above runs authTypeChanged, which may have filled in "sa".
            ' The imported user and password overwrite it here.
            If Me.xSqlServer.Checked Then
                Me.xUserID.Text = cs.UserID
                Me.xUserPWD.Text = cs.Password
            End If
            If Not String.IsNullOrEmpty(cs.AttachDBFilename) Then
                Me.mAttachDBFile = cs.AttachDBFilename
            End If
            ' Pending messages are processed so the imported values are painted before the inputs
            ' lock for the test.
            Application.DoEvents()
            ' Reusing the OK handler gives imported settings exactly the same test and close
            ' behaviour as values typed by hand.
            Me.xOK_Click(sender, e)
        End If
    End Sub

End Class
