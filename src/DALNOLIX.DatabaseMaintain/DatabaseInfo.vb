''' <summary>
''' A database as sys.databases reports it; DatabaseDA reads it, and DatabaseFileDA adds its data file.
''' </summary>
Public Class DatabaseInfo : Inherits EntityBase
    <DBField("name"), DBKey()> Public Property mName As String
    <DBField("database_id")> Public Property mDatabaseId As Integer
    <DBField("state")> Public Property mState As Integer
    <DBField("user_access")> Public Property mUserAccess As Integer
    <DBField("recovery_model")> Public Property mRecoveryModel As Integer
    <DBField("is_read_only")> Public Property mReadonly As Boolean
    <DBField("is_auto_shrink_on")> Public Property mIsAutoShrink As Boolean
    Public Property mDatabaseFileInfo As DatabaseFileInfo
End Class

''' <summary>
''' The data file of a database, from sys.sysdatabases.
''' </summary>
<DBView("sys.sysdatabases")>
Public Class DatabaseFileInfo : Inherits EntityBase
    <DBField(), DBKey()> Public Property dbid As Integer
    <DBField()> Public Property filename As String
End Class

''' <summary>
''' Linked to DatabaseDA: each database it reads gets its mDatabaseFileInfo.
''' </summary>
<DBLink(GetType(DatabaseDA))>
Public Class DatabaseFileDA : Inherits DbArmorBase(Of DatabaseFileInfo)

    Public Overrides Sub linkSelect(ByVal pLinkSender As Object, ByVal pLinkData As Object, ByVal pTrans As IDbTransaction)
        Dim xDatabase As DatabaseInfo = pLinkData
        mDBAgent.connectionString = CType(pLinkSender, DatabaseDA).mConnectionString
        mCondition.dbid = xDatabase.mDatabaseId
        xDatabase.mDatabaseFileInfo = mFunctions.getDBListByCondition("dbid").FirstOrDefault
    End Sub
End Class
