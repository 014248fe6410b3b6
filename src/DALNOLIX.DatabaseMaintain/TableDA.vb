''' <summary>
''' A table or view of the connection's database.
''' </summary>
<DBView("INFORMATION_SCHEMA.TABLES")>
Public Class TableViewInfo : Inherits EntityBase
    <DBField()> Public Property TABLE_NAME As String
    <DBField()> Public Property TABLE_TYPE As String
End Class

Public Class TableDA : Inherits DbArmorBase(Of TableViewInfo)

    Sub New(ByVal pConnectionString As String)
        MyBase.New(SupportDb.SqlServer, pConnectionString)
    End Sub
End Class
