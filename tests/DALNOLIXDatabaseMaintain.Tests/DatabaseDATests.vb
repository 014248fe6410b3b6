Imports System.Data.SqlClient
Imports System.IO
Imports Mana.DBProxy.DBManager

Public Class DatabaseDATests : Implements IClassFixture(Of TestServer)
    Private ReadOnly mServer As TestServer

    Public Sub New(ByVal pServer As TestServer)
        mServer = pServer
    End Sub

    Private ReadOnly Property mDatabase As DatabaseInfo
        Get
            Return TestServer.find(mServer.mDatabase)
        End Get
    End Property

    <Fact>
    Public Sub ListsTheUserDatabasesWithTheirDataFiles()
        Using xDA As New DatabaseDA(TestServer.mMaster)
            Dim xList As List(Of DatabaseInfo) = xDA.getUserDatabase()
            Assert.DoesNotContain(xList, Function(p) p.mName = "master" OrElse p.mName = "tempdb" OrElse p.mName = "model")
            Assert.Equal(xList.OrderBy(Function(p) p.mName, StringComparer.Ordinal).Select(Function(p) p.mName), xList.Select(Function(p) p.mName))
        End Using
        Assert.Equal(EmDatabaesState.ONLINE, CType(mDatabase.mState, EmDatabaesState))
        Assert.EndsWith(mServer.mDatabase & ".mdf", mDatabase.mDatabaseFileInfo.filename)
    End Sub

    <Fact>
    Public Sub EachSetterChangesTheDatabaseAsTheServerReportsIt()
        Using xDA As New DatabaseDA(TestServer.mMaster)
            xDA.setDatabaseState(mDatabase, EmDatabaesState.OFFLINE)
            Assert.Equal(EmDatabaesState.OFFLINE, CType(mDatabase.mState, EmDatabaesState))
            xDA.setDatabaseState(mDatabase, EmDatabaesState.ONLINE)
            Assert.Equal(EmDatabaesState.ONLINE, CType(mDatabase.mState, EmDatabaesState))
            xDA.setDatabaseUserMode(mDatabase, EmDatabaseUserMode.RESTRICTED_USER)
            Assert.Equal(EmDatabaseUserMode.RESTRICTED_USER, CType(mDatabase.mUserAccess, EmDatabaseUserMode))
            xDA.setDatabaseUserMode(mDatabase, EmDatabaseUserMode.MULTI_USER)
            xDA.setDatabaseReadWrite(mDatabase, EmDatabaseReadWrite.READ_ONLY)
            Assert.True(mDatabase.mReadonly)
            xDA.setDatabaseReadWrite(mDatabase, EmDatabaseReadWrite.READ_WRITE)
            xDA.setDatabaseAutoShrink(mDatabase, True)
            Assert.True(mDatabase.mIsAutoShrink)
            xDA.setDatabaseRecoveryModel(mDatabase, EmDatabaseRecoveryModel.BULK_LOGGED)
            Assert.Equal(EmDatabaseRecoveryModel.BULK_LOGGED, CType(mDatabase.mRecoveryModel, EmDatabaseRecoveryModel))
            Assert.False(mDatabase.mReadonly)
            Assert.ThrowsAny(Of SqlException)(Sub() xDA.setDatabaseState(mDatabase, EmDatabaesState.RESTORING))
        End Using
    End Sub

    <Fact>
    Public Sub SizeShrinkAndCheckActOnTheDatabase()
        Using xDA As New DatabaseDA(TestServer.mMaster)
            Assert.True(xDA.getDatabaseSize(mDatabase) > 0)
            Assert.Equal(String.Empty, xDA.shrinkDatabase(mDatabase))
            Assert.ThrowsAny(Of SqlException)(Sub() xDA.checkDatabase(mDatabase))
            xDA.setDatabaseUserMode(mDatabase, EmDatabaseUserMode.SINGLE_USER)
            xDA.checkDatabase(mDatabase)
            xDA.setDatabaseUserMode(mDatabase, EmDatabaseUserMode.MULTI_USER)
            Dim xOffline As DatabaseInfo = mDatabase
            xDA.setDatabaseState(xOffline, EmDatabaesState.OFFLINE)
            Assert.Equal(0.0, xDA.getDatabaseSize(xOffline))
            xDA.setDatabaseState(xOffline, EmDatabaesState.ONLINE)
        End Using
    End Sub

    <Fact>
    Public Sub DetachKeepsTheFilesAndDropDeletesThem()
        Dim xDetached As DatabaseInfo = TestServer.find(TestServer.newDatabase())
        Dim xDropped As DatabaseInfo = TestServer.find(TestServer.newDatabase())
        Using xDA As New DatabaseDA(TestServer.mMaster)
            xDA.detachDatabase(xDetached)
            xDA.dropDatabase(xDropped)
        End Using
        Assert.Null(TestServer.find(xDetached.mName))
        Assert.Null(TestServer.find(xDropped.mName))
        Assert.True(File.Exists(xDetached.mDatabaseFileInfo.filename))
        Assert.False(File.Exists(xDropped.mDatabaseFileInfo.filename))
    End Sub

    <Fact>
    Public Sub UserAccountListsTheSqlUsersTheLibraryAdded()
        Dim xConnectionString As String = TestServer.builder(mServer.mDatabase).ConnectionString
        Dim xManager As New SQLUserManager(xConnectionString)
        xManager.addSQLUser("reader" & mServer.mDatabase, "Pw#1")
        Using xDA As New DADatabasePrincipals(xConnectionString)
            Dim xUsers = xDA.getUserAccount()
            Assert.Equal({"reader" & mServer.mDatabase}, xUsers.Select(Function(p) p.name).ToArray)
        End Using
        xManager.removeSQLUser("reader" & mServer.mDatabase)
    End Sub
End Class
