' Reads the server's database list from sys.databases and runs maintenance commands against one
' database at a time, using the connection string given to the base class, with base-class inserts
' and updates turned off. Each altering method first calls checkDBProcess, which may show the user
' a Yes/No box when other processes use the database, and runs nothing if the answer is No. Names
' enter SQL text through quoteName or quoteLiteral. The size and shrink methods open their own
' SqlConnection and switch it to the target database before running.
Imports Mana.DBProxy
Imports Mana.DBProxy.DBArmor

Public Class DatabaseDA : Inherits DbArmorBase(Of DatabaseInfo)


    Sub New(ByVal pConnectionString As String)
        MyBase.New(SupportDb.SqlServer, pConnectionString)
        mTableName = "sys.databases"
        mDisableInsert = True
        mDisableUpdate = True
    End Sub


    Public Overrides Function getEmptyData(Optional ByVal pCreaterType As Object = Nothing) As DatabaseInfo
        Return New DatabaseInfo
    End Function

    ''' <summary>
    ''' Doubles each "]" so the name stays inside [ ] delimiters: "a]b" becomes "a]]b", giving
    ''' [a]]b]. Nothing is passed through as Nothing.
    ''' </summary>
    Private Shared Function quoteName(ByVal pName As String) As String
        If pName Is Nothing Then Return Nothing
        Return pName.Replace("]", "]]")
    End Function

    ''' <summary>
    ''' Doubles each single quote for use inside a '...' literal, so "it's" becomes "it''s".
    ''' </summary>
    Private Shared Function quoteLiteral(ByVal pName As String) As String
        If pName Is Nothing Then Return Nothing
        Return pName.Replace("'", "''")
    End Function

    Public Function getUserDatabase() As List(Of DatabaseInfo)
        ' The filter against 4 and the name ordering are set on the base-class agent just before
        ' the base-class query reads them.
        Me.mDBAgent.addCondition2("database_id", CompareType.ge, 4, "")
        Me.mDBAgent.addOrder("name", True)
        Return Me.mFunctions.getListByOuterCondition()
    End Function

    Public Function checkDBProcess(ByVal pDatabase As DatabaseInfo) As Boolean
        ' Any positive count for this database name prompts the user; answering No returns False,
        ' and every caller then returns without running its command.
        Dim lCount As Integer = DBManager.SqlManager.getOne.getDBProcess(mConnectionString, pDatabase.mName)
        If lCount > 0 Then
            If MsgBox("当前数据库正在被" & lCount & "个进程使用，操作可能无法成功，是否继续，如果不继续，请关掉使用此数据库的进程后再试", MsgBoxStyle.YesNo, "") = MsgBoxResult.No Then
                Return False
            End If
        End If
        Return True
    End Function

    Public Sub setDatabaseState(ByVal pDatabase As DatabaseInfo, ByVal pState As EmDatabaseState)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            ' The enum member's name is spliced in verbatim, so each member name must be a valid
            ' ALTER DATABASE SET option.
            v.addSqlString(String.Format("ALTER DATABASE [{0}] SET {1}", quoteName(pDatabase.mName), pState.ToString))
            v.executeSqlString(False)
        End Using
    End Sub

    Public Sub setDatabaseUserMode(ByVal pDatabase As DatabaseInfo, ByVal pState As EmDatabaseUserMode)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            v.addSqlString(String.Format("ALTER DATABASE [{0}] SET {1}", quoteName(pDatabase.mName), pState.ToString))
            v.executeSqlString(False)
        End Using
    End Sub

    Public Sub setDatabaseReadWrite(ByVal pDatabase As DatabaseInfo, ByVal pState As EmDatabaseReadWrite)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            v.addSqlString(String.Format("ALTER DATABASE [{0}] SET {1}", quoteName(pDatabase.mName), pState.ToString))
            v.executeSqlString(False)
        End Using
    End Sub

    Public Sub setDatabaseAutoShrink(ByVal pDatabase As DatabaseInfo, ByVal pState As Boolean)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            ' IIf picks "ON" for True and "OFF" for False.
            v.addSqlString(String.Format("ALTER DATABASE [{0}] SET AUTO_SHRINK {1}", quoteName(pDatabase.mName), IIf(pState, "ON", "OFF")))
            v.executeSqlString(False)
        End Using
    End Sub


    Public Sub setDatabaseRecoveryModel(ByVal pDatabase As DatabaseInfo, ByVal pState As EmDatabaseRecoveryModel)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            ' pState's name follows RECOVERY, so its members must spell recovery models the way
            ' SQL Server expects.
            v.addSqlString(String.Format("ALTER DATABASE [{0}] SET RECOVERY {1}", quoteName(pDatabase.mName), pState.ToString))
            v.executeSqlString(False)
        End Using
    End Sub

    Public Sub dropDatabase(ByVal pDatabase As DatabaseInfo)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            v.addSqlString(String.Format("DROP DATABASE [{0}]", quoteName(pDatabase.mName)))
            v.executeSqlString(False)
        End Using
    End Sub

    Public Sub detachDatabase(ByVal pDatabase As DatabaseInfo)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            v.connectionString = Me.mConnectionString
            ' Here the name is a quoted string argument rather than a bracketed identifier, hence
            ' quoteLiteral; the 'true' argument is sp_detach_db's skipchecks, which skips the
            ' statistics update before detaching.
            v.addSqlString(String.Format("EXEC sp_detach_db '{0}','true'", quoteLiteral(pDatabase.mName)))
            v.executeSqlString(False)
        End Using
    End Sub

    Public Sub checkDatabase(ByVal pDatabase As DatabaseInfo)
        If Not Me.checkDBProcess(pDatabase) Then Return
        Using v As New SqlAgent
            ' 1000 * 60 * 10 = 600,000, passed to SqlAgent as the timeout for a long check.
            v.mCommandTimeout = 1000 * 60 * 10
            v.connectionString = Me.mConnectionString
            ' REPAIR_ALLOW_DATA_LOSS lets CHECKDB fix errors by discarding data, and SQL Server
            ' runs repair options only in single-user mode, so setDatabaseUserMode may be needed
            ' first.
            v.addSqlString(String.Format("DBCC CHECKDB ([{0}],{1})", quoteName(pDatabase.mName), "REPAIR_ALLOW_DATA_LOSS"))
            v.executeSqlString(False)
        End Using
    End Sub

    ''' <summary>
    ''' No process check runs here. Open sits outside the Try, so a failed Open propagates, while
    ''' any later error or a missing database_size value returns 0.
    ''' </summary>
    Public Function getDatabaseSize(ByVal pDatabase As DatabaseInfo) As Double
        Using aConn As New System.Data.SqlClient.SqlConnection(mConnectionString)
            aConn.Open()
            Dim aCMD As System.Data.SqlClient.SqlCommand
            Dim aDA As System.Data.SqlClient.SqlDataAdapter
            aCMD = aConn.CreateCommand

            aCMD.CommandType = CommandType.StoredProcedure
            aCMD.CommandText = "sp_spaceused"

            aDA = New System.Data.SqlClient.SqlDataAdapter(aCMD)
            Dim aDS As New DataSet
            Try
                ' sp_spaceused without arguments reports on the current database, so switching
                ' first is what targets pDatabase.
                aConn.ChangeDatabase(pDatabase.mName)
                aDA.Fill(aDS)
                Dim xDoc As New Xml.XmlDocument
                xDoc.LoadXml(aDS.GetXml)
                Dim xList As Xml.XmlNodeList = xDoc.GetElementsByTagName("database_size")
                If Not xList Is Nothing AndAlso xList.Count > 0 Then
                    Dim x As Xml.XmlNode = xList(0)
                    ' Val reads the leading number and drops the unit text, so "12.50 MB" gives
                    ' 12.5.
                    Return Val(x.InnerText)
                Else
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Using
    End Function

    Public Function shrinkDatabase(pDatabase As DatabaseInfo) As String
        ' Returns an empty string on success and a message otherwise, including this fixed one
        ' when the user declines in checkDBProcess.
        If Not checkDBProcess(pDatabase) Then Return "数据库正被其他进程使用."
        Using aConn As New System.Data.SqlClient.SqlConnection(mConnectionString)
            aConn.Open()
            Dim aCmd As System.Data.SqlClient.SqlCommand = aConn.CreateCommand
            aCmd.CommandType = CommandType.Text
            aCmd.CommandText = "DBCC SHRINKDATABASE (0)"
            ' SqlCommand.CommandTimeout is in seconds, so 99999 allows about 27.8 hours.
            aCmd.CommandTimeout = 99999
            Try
                ' SHRINKDATABASE (0) acts on the current database, so the database must be switched
                ' first; an offline database fails here.
                aConn.ChangeDatabase(pDatabase.mName)
                aCmd.ExecuteNonQuery()
                Return String.Empty
            Catch ex As Exception
                Return ex.Message
            End Try
        End Using

    End Function

End Class
