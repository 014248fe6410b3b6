''' <summary>
''' A principal of the connection's database; "UserAccount" is the SQL users after the built-in ones.
''' </summary>
<DBTable("sys.database_principals")>
Public Class ETDatabasePrincipals : Inherits EntityBase
    <DBField(), DBKey(), DBCondition("UserAccount", CompareType.gt)> Public Property principal_id As Integer
    <DBField()> Public Property name As String
    <DBField(), DBCondition("UserAccount")> Public Property type As String
End Class
