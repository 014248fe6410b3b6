Imports System.Data.SqlClient

''' <summary>
''' The SQL Server that BACKEND_SQL_SERVER and BACKEND_SQL_PASSWORD name (tests/run-all.sh starts
''' the stand-in and sets both), and new databases on it for the tests.
''' </summary>
Public Class TestServer
    ''' <summary>
    ''' Fails the test up front when the server variable is missing. It logs in as sa without
    ''' encryption and with pooling off, so disposing a connection closes it instead of keeping it
    ''' in a pool.
    ''' </summary>
    Public Shared Function builder(ByVal pDatabase As String) As SqlConnectionStringBuilder
        Dim xServer As String = Environment.GetEnvironmentVariable("BACKEND_SQL_SERVER")
        Assert.False(String.IsNullOrEmpty(xServer), "BACKEND_SQL_SERVER is not set")
        Return New SqlConnectionStringBuilder With {.DataSource = xServer, .UserID = "sa", .Encrypt = False, .Pooling = False,
            .Password = Environment.GetEnvironmentVariable("BACKEND_SQL_PASSWORD"), .InitialCatalog = pDatabase}
    End Function

    Public Shared ReadOnly Property mMaster As String
        Get
            Return builder("master").ConnectionString
        End Get
    End Property

    Public Shared Function newDatabase() As String
        ' Yields a name such as vb followed by eight hex digits from a fresh GUID, so each call
        ' gets its own database.
        Dim xName As String = "vb" & Guid.NewGuid.ToString("N").Substring(0, 8)
        execute("master", "CREATE DATABASE [" & xName & "]")
        ' Seeds a Thing table with five rows, Ids 1 to 5, through a connection to the new database
        ' itself.
        execute(xName, "CREATE TABLE Thing (Id int PRIMARY KEY, Name nvarchar(20)); INSERT INTO Thing (Id, Name) VALUES (1, 'a'), (2, 'b'), (3, 'c'), (4, 'd'), (5, 'e')")
        Return xName
    End Function

    Public Shared Function execute(ByVal pDatabase As String, ByVal pSql As String) As Object
        ' Each call opens and disposes its own connection, and the scalar result is the first
        ' column of the first row.
        Using xConn As New SqlConnection(builder(pDatabase).ConnectionString), xCmd As New SqlCommand(pSql, xConn)
            xConn.Open()
            Return xCmd.ExecuteScalar()
        End Using
    End Function

    Public Shared Function find(ByVal pDatabase As String) As DatabaseInfo
        Using xDA As New DatabaseDA(mMaster)
            Return xDA.getUserDatabase().Find(Function(p) p.mName = pDatabase)
        End Using
    End Function
End Class
