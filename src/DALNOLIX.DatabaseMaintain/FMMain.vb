Imports System.Data.SqlClient

''' <summary>
''' The start form: connects to a server, lists its user databases and runs each maintenance job,
''' on the selected database where the job needs one. The list is loaded again after every change.
''' </summary>
Public Class FMMain
    Public mDatabaseList As New List(Of DatabaseInfo)
    Friend mCSBuilder As SqlConnectionStringBuilder

    ''' <summary>
    ''' Runs once the form is first displayed, so the connect dialog opens over the visible main
    ''' form with it as owner.
    ''' </summary>
    Private Sub FMMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        connect()
    End Sub

    ''' <summary>
    ''' A cancelled dialog keeps the server already connected, none at start.
    ''' </summary>
    Private Sub connect()
        ' Each dialog gets a fresh empty builder rather than the current one, and only an OK
        ' answer copies its builder into mCSBuilder; a cancel leaves mCSBuilder as it was, which
        ' is Nothing on the first run.
        Using xForm As New FMConnectDatabase
            xForm.mCSBuilder = New SqlConnectionStringBuilder
            If xForm.ShowDialog(Me) = DialogResult.OK Then mCSBuilder = xForm.mCSBuilder
        End Using
        ' Reloads even after a cancel, so the list of the server already connected is shown again,
        ' or the empty grid when none is.
        loadDatabase()
    End Sub

    ''' <summary>
    ''' Lists the databases again; the one selected stays selected while it is listed.
    ''' </summary>
    Friend Sub loadDatabase()
        ' The selection is kept by name before the data source is replaced, because rebinding
        ' resets the current row; it is Nothing when the grid has no current row.
        Dim xSelected As String = If(xDatabaseView.CurrentRow Is Nothing, Nothing, CStr(xDatabaseView.CurrentRow.Cells(0).Value))
        ' Cleared before the load, so a failed getUserDatabase leaves an empty list and
        ' selectedDatabase finds nothing from the previous server.
        mDatabaseList = New List(Of DatabaseInfo)
        Dim xTable As New DataTable
        ' The column order is relied on elsewhere: cell 0 holds the name that selectDatabase and
        ' selectedDatabase match on, cells 1 to 3 hold the state, user mode and recovery model
        ' texts, and cell 6 holds the size.
        For Each xColumn As String In {"数据库", "状态", "用户模式", "恢复模式", "只读", "自动收缩", "大小(MB)"}
            xTable.Columns.Add(xColumn)
        Next
        ' Without a connection, the grid is bound to the table with headers only.
        If mCSBuilder IsNot Nothing Then
            Try
                Using xDA As New DatabaseDA(mCSBuilder.ConnectionString)
                    ' The list and each row's size come from one DatabaseDA on the server
                    ' connection, which stays open for the whole loop.
                    mDatabaseList = xDA.getUserDatabase()
                    For Each xDatabase As DatabaseInfo In mDatabaseList
                        xTable.Rows.Add(xDatabase.mName, getDatabaseStateText(xDatabase.mState), getDatabaseUserModeText(xDatabase.mUserAccess),
                                        getDatabaseRecoveryModelText(xDatabase.mRecoveryModel), xDatabase.mReadonly, xDatabase.mIsAutoShrink,
                                        xDA.getDatabaseSize(xDatabase))
                    Next
                End Using
            Catch ex As Exception
                ' A failure part way through keeps the rows added so far and shows only the
                ' message; if the size query fails, mDatabaseList already holds the full list.
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.Title)
            End Try
        End If
        ' Binding comes after the Try, so even a failed load replaces the old server's rows.
        xDatabaseView.DataSource = xTable
        ' A database that is no longer listed, such as one just dropped or detached, matches no
        ' row, and the grid keeps the current row it got from binding.
        selectDatabase(xSelected)
    End Sub

    Friend Sub selectDatabase(ByVal pName As String)
        ' Every row is compared; when several match, the last one becomes current, and a name that
        ' matches none leaves the current cell unchanged.
        For Each xRow As DataGridViewRow In xDatabaseView.Rows
            If CStr(xRow.Cells(0).Value) = pName Then xDatabaseView.CurrentCell = xRow.Cells(0)
        Next
    End Sub

    ''' <summary>
    ''' Matching by name returns the DatabaseInfo from the last load rather than a row index. With
    ''' no current row, or a name missing from mDatabaseList, it prompts and returns Nothing, and
    ''' every caller stops on Nothing.
    ''' </summary>
    Private Function selectedDatabase() As DatabaseInfo
        If xDatabaseView.CurrentRow IsNot Nothing Then
            Dim xName As String = CStr(xDatabaseView.CurrentRow.Cells(0).Value)
            Dim xDatabase As DatabaseInfo = mDatabaseList.Find(Function(p) p.mName = xName)
            If xDatabase IsNot Nothing Then Return xDatabase
        End If
        MsgBox("请选择数据库", MsgBoxStyle.OkOnly, My.Application.Info.Title)
        Return Nothing
    End Function

    ''' <summary>
    ''' The server connection string with the database as its initial catalog.
    ''' </summary>
    Private Function databaseConnectionString(ByVal pDatabase As DatabaseInfo) As String
        ' The copy leaves mCSBuilder's own catalog untouched; for example, a builder for master
        ' and a database named Shop give the same server and login with Initial Catalog=Shop.
        Dim xBuilder As New SqlConnectionStringBuilder(mCSBuilder.ConnectionString)
        xBuilder.InitialCatalog = pDatabase.mName
        Return xBuilder.ConnectionString
    End Function

    ''' <summary>
    ''' Runs pAction on the selected database, shows an error, then reloads the list.
    ''' </summary>
    Private Sub changeDatabase(ByVal pAction As Action(Of DatabaseDA, DatabaseInfo), Optional ByVal pDatabase As DatabaseInfo = Nothing)
        ' xDrop passes the database it already confirmed; every other caller acts on the current
        ' row.
        If pDatabase Is Nothing Then pDatabase = selectedDatabase()
        If pDatabase Is Nothing Then Exit Sub
        Try
            ' Each action gets its own DatabaseDA on the server connection string, and that
            ' DatabaseDA is disposed before the reload.
            Using xDA As New DatabaseDA(mCSBuilder.ConnectionString)
                pAction(xDA, pDatabase)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.Title)
        End Try
        ' Reloads after a failure too, so the grid shows what the server now reports rather than
        ' the intended change.
        loadDatabase()
    End Sub

    Private Sub showForm(ByVal pForm As Form)
        ' The dialog is disposed after it closes, then the reload picks up whatever it changed.
        Using pForm
            pForm.ShowDialog(Me)
        End Using
        loadDatabase()
    End Sub

    ''' <summary>
    ''' Shows the form that pCreate makes for the selected database.
    ''' </summary>
    Private Sub showForm(ByVal pCreate As Func(Of DatabaseInfo, Form))
        Dim xDatabase As DatabaseInfo = selectedDatabase()
        If xDatabase Is Nothing Then Exit Sub
        showForm(pCreate(xDatabase))
    End Sub

    Private Sub xConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xConnect.Click
        connect()
    End Sub

    Private Sub xProperty_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xProperty.Click
        ' Property, backup, restore and script forms get the server connection string plus the
        ' DatabaseInfo, while the table and user forms get a connection string scoped to the
        ' database.
        showForm(Function(pDatabase) New FMDBProperty With {.mDatabaseInfo = pDatabase, .mConnectionString = mCSBuilder.ConnectionString})
    End Sub

    Private Sub xOnline_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xOnline.Click
        ' setDatabaseState does the work; these three commands differ only in the state passed.
        changeDatabase(Sub(pDA, pDatabase) pDA.setDatabaseState(pDatabase, EmDatabaseState.ONLINE))
    End Sub

    Private Sub xOffline_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xOffline.Click
        changeDatabase(Sub(pDA, pDatabase) pDA.setDatabaseState(pDatabase, EmDatabaseState.OFFLINE))
    End Sub

    Private Sub xEmergency_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xEmergency.Click
        changeDatabase(Sub(pDA, pDatabase) pDA.setDatabaseState(pDatabase, EmDatabaseState.EMERGENCY))
    End Sub

    Private Sub xMultiUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xMultiUser.Click
        ' Each user-mode command passes its mode to setDatabaseUserMode inside changeDatabase.
        changeDatabase(Sub(pDA, pDatabase) pDA.setDatabaseUserMode(pDatabase, EmDatabaseUserMode.MULTI_USER))
    End Sub

    Private Sub xSingleUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xSingleUser.Click
        changeDatabase(Sub(pDA, pDatabase) pDA.setDatabaseUserMode(pDatabase, EmDatabaseUserMode.SINGLE_USER))
    End Sub

    Private Sub xRestrictedUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xRestrictedUser.Click
        changeDatabase(Sub(pDA, pDatabase) pDA.setDatabaseUserMode(pDatabase, EmDatabaseUserMode.RESTRICTED_USER))
    End Sub

    Private Sub xBackup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xBackup.Click
        showForm(Function(pDatabase) New FrmDBBack With {.mBackupDB = pDatabase, .mConnectionString = mCSBuilder.ConnectionString})
    End Sub

    Private Sub xRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xRestore.Click
        showForm(Function(pDatabase) New FrmDBRestore With {.mRestoreDB = pDatabase, .mConnectionString = mCSBuilder.ConnectionString})
    End Sub

    Private Sub xRestoreNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xRestoreNew.Click
        ' Restoring as a new database needs no selection, only a connection; without one it
        ' returns quietly, with no prompt.
        If mCSBuilder Is Nothing Then Exit Sub
        showForm(New FrmDBRestore With {.mRestoreDB = Nothing, .mConnectionString = mCSBuilder.ConnectionString})
    End Sub

    ''' <summary>
    ''' Attaches the data file with its log file, or with a new log when the rebuild box is checked.
    ''' </summary>
    Private Sub xAttach_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xAttach.Click
        ' Like xRestoreNew, a missing connection returns without a message.
        If mCSBuilder Is Nothing Then Exit Sub
        Using xForm As New FrmAttachDB
            ' Any answer other than OK skips both the attach and the reload.
            If xForm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                ' The attach goes straight through SqlClient on the server connection, not through
                ' DatabaseDA.
                Using xConn As New SqlConnection(mCSBuilder.ConnectionString), xCmd As SqlCommand = xConn.CreateCommand
                    xCmd.CommandType = CommandType.StoredProcedure
                    xCmd.Parameters.AddWithValue("@dbname", xForm.xDatabaseName.ControlText)
                    ' With the rebuild box checked, sp_attach_single_file_db gets only the data
                    ' file and the server creates a new log; otherwise sp_attach_db gets the data
                    ' and log files as @filename1 and @filename2.
                    If xForm.xRebuildLog.Checked Then
                        xCmd.CommandText = "sp_attach_single_file_db"
                        xCmd.Parameters.AddWithValue("@physname", xForm.txtDBFile.ControlText)
                    Else
                        xCmd.CommandText = "sp_attach_db"
                        xCmd.Parameters.AddWithValue("@filename1", xForm.txtDBFile.ControlText)
                        xCmd.Parameters.AddWithValue("@filename2", xForm.txtLogFile.ControlText)
                    End If
                    xConn.Open()
                    xCmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.Title)
            End Try
        End Using
        ' Reached after a success or a reported failure, but not after a cancelled dialog.
        loadDatabase()
    End Sub

    Private Sub xDetach_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xDetach.Click
        changeDatabase(Sub(pDA, pDatabase) pDA.detachDatabase(pDatabase))
    End Sub

    Private Sub xDrop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xDrop.Click
        Dim xDatabase As DatabaseInfo = selectedDatabase()
        If xDatabase Is Nothing Then Exit Sub
        ' A No answer ends here; the database confirmed is passed on, so changeDatabase does not
        ' read the selection a second time.
        If MsgBox("确定要删除数据库" & xDatabase.mName & "吗？", MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.No Then Exit Sub
        changeDatabase(Sub(pDA, pDatabase) pDA.dropDatabase(pDatabase), xDatabase)
    End Sub

    Private Sub xCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xCheck.Click
        changeDatabase(Sub(pDA, pDatabase) pDA.checkDatabase(pDatabase))
    End Sub

    Private Sub xShrink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xShrink.Click
        changeDatabase(Sub(pDA, pDatabase)
                           ' shrinkDatabase reports some conditions, such as an offline database,
                           ' as text rather than an exception, so only a non-empty text is shown.
                           Dim xInfo As String = pDA.shrinkDatabase(pDatabase)
                           If xInfo <> String.Empty Then MsgBox(xInfo, MsgBoxStyle.OkOnly, My.Application.Info.Title)
                       End Sub)
    End Sub

    Private Sub xScript_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xScript.Click
        showForm(Function(pDatabase) New FMScript With {.mDatabaseInfo = pDatabase, .mConnectionString = mCSBuilder.ConnectionString})
    End Sub

    Private Sub xTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xTable.Click
        ' The table and user forms receive only a connection string, with the selected database as
        ' its initial catalog.
        showForm(Function(pDatabase) New FmTableView With {.mConnectionString = databaseConnectionString(pDatabase)})
    End Sub

    Private Sub xUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xUser.Click
        showForm(Function(pDatabase) New FMDBUserManager With {.mConnectionString = databaseConnectionString(pDatabase)})
    End Sub

    Private Sub xExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles xExit.Click
        Me.Close()
    End Sub
End Class
