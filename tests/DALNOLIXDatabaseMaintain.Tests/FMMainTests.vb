Imports System.Data.SqlClient
Imports System.IO
Imports DevComponents.DotNetBar

''' <summary>
''' The program's start form, shown and connected through its own dialog, as a user starts it.
''' </summary>
Public Class MainFixture : Implements IDisposable
    ''' <summary>
    ''' The default instance of the program's start form, shared by every test in FMMainTests, so
    ''' the tests leave each other the same list and selection.
    ''' </summary>
    Public mMain As FMMain

    ''' <summary>
    ''' Queues the answer to the next connect dialog: it fills in the test server, SQL
    ''' authentication as sa and pPassword, then clicks OK; pTesting then reads the same dialog
    ''' after that click has been handled.
    ''' </summary>
    Public Shared Sub login(ByVal pDriver As FormDriver, ByVal pPassword As String, Optional ByVal pTesting As Action(Of FMConnectDatabase) = Nothing)
        pDriver.expect(Of FMConnectDatabase)(
            Sub(f)
                f.xServer.Text = TestServer.builder("master").DataSource
                f.xSqlServer.Checked = True
                f.xUserID.Text = "sa"
                f.xUserPWD.Text = pPassword
                f.xOK.PerformClick()
                If pTesting IsNot Nothing Then pTesting(f)
            End Sub)
    End Sub

    Public Sub New()
        Dim xDriver As New FormDriver
        ' The login must be queued before the form is shown, because Shown opens the connect
        ' dialog at once.
        login(xDriver, TestServer.builder("master").Password)
        xDriver.run(Sub()
                        mMain = Global.DALNOLIX.DatabaseMaintain.My.MyProject.Forms.FMMain
                        mMain.Show()
                    End Sub)
        ' The connection is done only when mCSBuilder is set, which happens only after the dialog
        ' returned OK.
        xDriver.waitFor(Function() mMain.mCSBuilder IsNot Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form belongs to the driver's UI thread, so it is closed there.
        FormDriver.onUi(Sub() mMain.Close())
    End Sub
End Class

Public Class FMMainTests : Implements IClassFixture(Of MainFixture)
    Private ReadOnly mMain As FMMain
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test starts with an empty queue and
    ''' mMessages, while the form is shared.
    ''' </summary>
    Private ReadOnly mDriver As New FormDriver

    Public Sub New(ByVal pFixture As MainFixture)
        mMain = pFixture.mMain
    End Sub

    ''' <summary>
    ''' A new database, selected in the main form's list.
    ''' </summary>
    Private Function selectNew() As String
        Dim xName As String = TestServer.newDatabase()
        ' The form lists only what it read last, so the new database shows up only after this
        ' reload.
        reload()
        selectDatabase(xName)
        Return xName
    End Function

    Private Sub reload()
        FormDriver.onUi(Sub() mMain.loadDatabase())
    End Sub

    Private Sub selectDatabase(ByVal pName As String)
        FormDriver.onUi(Sub()
                            mMain.selectDatabase(pName)
                            ' Fails here if the name is not listed, because selectDatabase then
                            ' leaves another row current.
                            Assert.Equal(pName, CStr(mMain.xDatabaseView.CurrentRow.Cells(0).Value))
                        End Sub)
    End Sub

    ''' <summary>
    ''' The texts of the database's row in the main form's list, Nothing when it is not listed.
    ''' </summary>
    Private Function shown(ByVal pName As String) As String()
        Dim xValues As String() = Nothing
        FormDriver.onUi(Sub()
                            ' The cell indexes follow loadDatabase's columns: 1 state, 2 user
                            ' mode, 3 recovery model, 6 size.
                            Dim xRow = mMain.xDatabaseView.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells(0).Value) = pName)
                            If xRow IsNot Nothing Then xValues = xRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray
                        End Sub)
        Return xValues
    End Function

    ''' <summary>
    ''' Clicks a command of the main form, on the UI thread as a user's click runs.
    ''' </summary>
    Private Sub click(ByVal pItem As BaseItem)
        ' run returns only after every queued step has been answered, so each test queues all its
        ' steps before it clicks.
        mDriver.run(Sub() pItem.RaiseClick())
    End Sub

    <Fact>
    Public Sub ConnectingAgainReportsAWrongPasswordThenListsTheDatabases()
        Dim xName As String = TestServer.newDatabase()
        Dim xImportWhileTesting As Boolean = True
        ' In queue order, the wrong password yields a message, then the dialog is answered again
        ' with the right password, all within the single xConnect click below.
        MainFixture.login(mDriver, "wrong", Sub(f) xImportWhileTesting = f.xImport.Enabled)
        mDriver.expectMessage()
        MainFixture.login(mDriver, TestServer.builder("master").Password)
        click(mMain.xConnect)
        Assert.False(xImportWhileTesting)
        Assert.Contains("Login failed for user 'sa'", mDriver.mMessages.Single)
        Assert.Equal("在线状态", shown(xName)(1))
        Assert.Equal("多用户", shown(xName)(2))
        Assert.True(CDbl(shown(xName)(6)) > 0)
        Assert.Null(shown("master"))
        Dim xNames = mMain.mDatabaseList.Select(Function(p) p.mName).ToList
        Assert.Equal(xNames.OrderBy(Function(p) p, StringComparer.Ordinal), xNames)
        ' A cancelled reconnect keeps the connected server, so the database stays listed.
        mDriver.expect(Of FMConnectDatabase)(Sub(f) f.xCancel.PerformClick())
        click(mMain.xConnect)
        Assert.NotNull(shown(xName))
    End Sub

    <Fact>
    Public Sub PropertiesWriteTheChangedSettings()
        Dim xName As String = selectNew()
        mDriver.expect(Of FMDBProperty)(
            Sub(f)
                f.xIsAutoShrink.Checked = True
                f.xRecoveryMode.SelectedItem = CType(f.xRecoveryMode.ComboBoxEx.DataSource, List(Of ValueObject(Of [Enum]))).Last
                f.xOK.PerformClick()
            End Sub)
        click(mMain.xProperty)
        ' TestServer.find reads the setting from the server, so it checks what was written, not
        ' just what the grid shows.
        Assert.True(TestServer.find(xName).mIsAutoShrink)
        Assert.Equal("简单", shown(xName)(3))
    End Sub

    <Fact>
    Public Sub StateAndUserModeCommandsChangeTheSelectedDatabase()
        Dim xName As String = selectNew()
        ' Each tuple holds a command, the expected text and its column (1 state, 2 user mode);
        ' order matters, since each click starts from the previous state and the run ends online
        ' and multi-user.
        For Each xCase In {Tuple.Create(mMain.xOffline, "脱机状态", 1), Tuple.Create(mMain.xEmergency, "紧急状态", 1),
                           Tuple.Create(mMain.xOnline, "在线状态", 1), Tuple.Create(mMain.xSingleUser, "单用户", 2),
                           Tuple.Create(mMain.xRestrictedUser, "限制用户", 2), Tuple.Create(mMain.xMultiUser, "多用户", 2)}
            click(xCase.Item1)
            Assert.Equal(xCase.Item2, shown(xName)(xCase.Item3))
        Next
    End Sub

    <Fact>
    Public Sub BackupThenRestoreOverTheDatabaseAndAsANewOne()
        Dim xName As String = selectNew()
        Dim xFolder As String = Path.Combine(Path.GetTempPath(), "backup" & xName)
        Directory.CreateDirectory(xFolder)
        Dim xBack As Action(Of FrmDBBack) = Sub(f)
                                                 f.txtFile.Text = xFolder
                                                 f.btnBack.PerformClick()
                                             End Sub
        ' While the database is offline, the queued steps answer the backup form, its error
        ' message and then close the form.
        click(mMain.xOffline)
        mDriver.expect(xBack)
        mDriver.expectMessage()
        mDriver.expect(Of FrmDBBack)(Sub(f) f.Close())
        click(mMain.xBackup)
        Assert.StartsWith("备份数据库出现错误", mDriver.mMessages.Single)
        click(mMain.xOnline)
        mDriver.expect(xBack)
        mDriver.expectMessage(DialogResult.Yes)
        click(mMain.xBackup)
        ' Last, because the failed backup's message is still first in mMessages.
        Assert.StartsWith("数据库备份已完成", mDriver.mMessages.Last)
        Dim xBackup As String = Directory.GetFiles(xFolder).Single
        ' After the rows are deleted, a count of 5 after the restore shows they came back from the
        ' backup.
        TestServer.execute(xName, "DELETE FROM Thing")
        restore(mMain.xRestore, xBackup)
        Assert.Equal(5, TestServer.execute(xName, "SELECT COUNT(*) FROM Thing"))

        ' Dropped outside the program, then reloaded, so the restore-as-new path must recreate a
        ' database the form no longer lists.
        TestServer.execute("master", "DROP DATABASE [" & xName & "]")
        reload()
        restore(mMain.xRestoreNew, xBackup)
        Assert.NotNull(shown(xName))
        Assert.Equal(5, TestServer.execute(xName, "SELECT COUNT(*) FROM Thing"))
    End Sub

    Private Sub restore(ByVal pCommand As BaseItem, ByVal pBackup As String)
        ' The restore form stays open after its message, so a third step closes it before run can
        ' finish.
        mDriver.expect(Of FrmDBRestore)(
            Sub(f)
                f.txtFile.Text = pBackup
                f.btnRestore.PerformClick()
            End Sub)
        mDriver.expectMessage()
        mDriver.expect(Of FrmDBRestore)(Sub(f) f.Close())
        click(pCommand)
        Assert.StartsWith("数据库还原成功", mDriver.mMessages.Last)
    End Sub

    <Fact>
    Public Sub AttachAfterDetachWithTheLogAndWithANewLog()
        Dim xName As String = selectNew()
        Dim xData As String = TestServer.find(xName).mDatabaseFileInfo.filename
        ' The log path is the data path without its last four characters plus _log.ldf; for
        ' example, D:\db\x.mdf gives D:\db\x_log.ldf.
        Dim xLog As String = xData.Substring(0, xData.Length - 4) & "_log.ldf"
        For Each xRebuild As Boolean In {False, True}
            selectDatabase(xName)
            ' The user mode set before detach is compared after attach: restricted user survives
            ' with the kept log, and the rebuild round sets and expects multi-user.
            click(If(xRebuild, mMain.xMultiUser, mMain.xRestrictedUser))
            click(mMain.xDetach)
            Assert.Null(shown(xName))
            ' Deleting the log makes the File.Exists check below prove that the rebuild created a
            ' new one.
            If xRebuild Then File.Delete(xLog)
            mDriver.expect(Of FrmAttachDB)(
                Sub(f)
                    f.txtDBFile.ControlText = xData
                    f.xRebuildLog.Checked = xRebuild
                    If Not xRebuild Then f.txtLogFile.ControlText = xLog
                    f.xDatabaseName.ControlText = xName
                    f.xAttach.RaiseClick()
                End Sub)
            click(mMain.xAttach)
            Assert.Equal("在线状态", shown(xName)(1))
            Assert.Equal(If(xRebuild, "多用户", "限制用户"), shown(xName)(2))
            Assert.True(File.Exists(xLog))
        Next
    End Sub

    <Fact>
    Public Sub DropAsksFirstThenDeletesTheDatabase()
        Dim xName As String = selectNew()
        ' No must leave the database listed; Yes must remove it from both the list and the server.
        mDriver.expectMessage(DialogResult.No)
        click(mMain.xDrop)
        Assert.NotNull(shown(xName))
        mDriver.expectMessage(DialogResult.Yes)
        click(mMain.xDrop)
        Assert.Null(shown(xName))
        Assert.Null(TestServer.find(xName))
    End Sub

    <Fact>
    Public Sub CheckNeedsSingleUserAndShrinkRunsQuietly()
        Dim xName As String = selectNew()
        ' The first check, on a multi-user database, gives a message mentioning single user; once
        ' in single-user mode, check and shrink add none, which leaves exactly one message.
        mDriver.expectMessage()
        click(mMain.xCheck)
        Assert.Contains("single user", mDriver.mMessages.Single)
        click(mMain.xSingleUser)
        click(mMain.xCheck)
        click(mMain.xShrink)
        Assert.Single(mDriver.mMessages)
        click(mMain.xOffline)
        ' Called directly, because offline shrink returns its text instead of throwing, and with
        ' that text the form would show a message box.
        Using xDA As New DatabaseDA(TestServer.mMaster)
            Assert.Contains("offline", xDA.shrinkDatabase(TestServer.find(xName)))
        End Using
    End Sub

    <Fact>
    Public Sub ScriptIsExecutedAndParsedOnTheSelectedDatabase()
        Dim xName As String = selectNew()
        ' The file in the program's Scripts folder makes the script form show the first expected
        ' message; the folder is deleted after the click.
        Dim xScripts As String = Path.Combine(Global.DALNOLIX.DatabaseMaintain.My.MyProject.Application.Info.DirectoryPath, "Scripts")
        Directory.CreateDirectory(xScripts)
        File.WriteAllText(Path.Combine(xScripts, "one.eds"), Convert.ToBase64String({1, 2, 3, 4, 5, 6, 7, 8}))
        mDriver.expectMessage()
        mDriver.expect(Of FMScript)(
            Sub(f)
                ' The 3 in the success message is the one inserted row plus the two rows with Id
                ' below 3.
                f.xScriptText.Text = "INSERT INTO Thing (Id, Name) VALUES (6, 'f'); UPDATE Thing SET Name = 'z' WHERE Id < 3"
                f.xExecute.RaiseClick()
            End Sub)
        mDriver.expectMessage()
        mDriver.expect(Of FMScript)(
            Sub(f)
                f.xScriptText.Text = "INSERT INTO Thing (Id, Name) VALUES (7, 'g')"
                ' Parsing does not execute, so row 7 is never inserted and the final count stays
                ' 6.
                f.xParse.RaiseClick()
            End Sub)
        mDriver.expectMessage()
        mDriver.expect(Of FMScript)(
            Sub(f)
                ' The malformed statement makes the fourth message start with the error prefix.
                f.xScriptText.Text = "INSERT INTO Thing VALUE (8)"
                f.xParse.RaiseClick()
            End Sub)
        mDriver.expectMessage()
        mDriver.expect(Of FMScript)(Sub(f) f.xClose.RaiseClick())
        click(mMain.xScript)
        Directory.Delete(xScripts, True)
        Assert.Equal({"无效的脚本文件", "执行成功,影响语句为3条!", "脚本正确,可以执行!"}, mDriver.mMessages.Take(3).ToArray)
        Assert.StartsWith("脚本有错误：", mDriver.mMessages(3))
        ' The 5 starting rows plus row 6 from the executed script give 6.
        Assert.Equal(6, TestServer.execute(xName, "SELECT COUNT(*) FROM Thing"))
    End Sub

    <Fact>
    Public Sub TableViewShowsABatchSmallerThanTheTable()
        selectNew()
        Dim xCounts As String() = Nothing
        mDriver.expect(Of FmTableView)(
            Sub(f)
                ' A batch of 2 on the five-row table: xAll shows 5, and xNow and the grid both
                ' show 2.
                f.xSize.Value = 2
                f.xItemTable.Items.Cast(Of BaseItem).Single(Function(p) p.Text = "Thing").RaiseClick()
                xCounts = {f.xAll.Text, f.xNow.Text, CStr(f.xDataGridView.Rows.Count)}
                f.Close()
            End Sub)
        click(mMain.xTable)
        Assert.Equal({"5", "2", "2"}, xCounts)
    End Sub

    <Fact>
    Public Sub UsersAreAddedGivenANewPasswordAndDeleted()
        Dim xName As String = selectNew()
        ' The user name includes the database name, so each run's user differs.
        Dim xUser As String = "user" & xName
        Dim xListed As New List(Of String)
        mDriver.expect(Of FMDBUserManager)(Sub(f) f.xAddUser.RaiseClick())
        mDriver.expect(Of FMAddUser)(
            Sub(f)
                f.xUserName.TextBox.Text = xUser
                f.xPwd.TextBox.Text = "Pw#1"
                f.xPwd2.TextBox.Text = "Pw#1"
                f.xOK.RaiseClick()
            End Sub)
        mDriver.expect(Of FMDBUserManager)(
            Sub(f)
                xListed.AddRange(f.xUser.Items.Cast(Of BaseItem).Select(Function(p) p.Text))
                f.xModifyPWD.RaiseClick()
            End Sub)
        mDriver.expect(Of FMModifyPassword)(
            Sub(f)
                f.xOldPassword.TextBox.Text = "Pw#1"
                f.xNewPassword.TextBox.Text = "Pw#2"
                f.xPwd2.TextBox.Text = "Pw#2"
                f.xOK.RaiseClick()
            End Sub)
        mDriver.expect(Of FMDBUserManager)(
            Sub(f)
                ' Signing in works with the new password and fails with the old one, which is
                ' recorded as "True False".
                xListed.Add(signsIn(xName, xUser, "Pw#2") & " " & signsIn(xName, xUser, "Pw#1"))
                f.xDele.RaiseClick()
            End Sub)
        ' The delete confirmation is answered Yes, so the user list then counts 0.
        mDriver.expectMessage(DialogResult.Yes)
        mDriver.expect(Of FMDBUserManager)(
            Sub(f)
                xListed.Add(f.xUser.Items.Count.ToString)
                f.Close()
            End Sub)
        click(mMain.xUser)
        Assert.Equal({xUser, "True False", "0"}, xListed.ToArray)
    End Sub

    ''' <summary>
    ''' Only a SqlException counts as a failed sign-in; any other exception reaches the test.
    ''' </summary>
    Private Shared Function signsIn(ByVal pDatabase As String, ByVal pUser As String, ByVal pPassword As String) As Boolean
        Dim xBuilder As SqlConnectionStringBuilder = TestServer.builder(pDatabase)
        xBuilder.UserID = pUser
        xBuilder.Password = pPassword
        Try
            Using xConn As New SqlConnection(xBuilder.ConnectionString)
                xConn.Open()
            End Using
            Return True
        Catch ex As SqlException
            Return False
        End Try
    End Function
End Class
