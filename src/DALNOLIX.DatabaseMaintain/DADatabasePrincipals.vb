Imports Mana.DBProxy
Imports Mana.DBProxy.DBArmor


''' <summary>
''' Read-only access: insert and update are turned off in the constructor.
''' </summary>
Public Class DADatabasePrincipals : Inherits DbArmorBase(Of ETDatabasePrincipals)

    Public Overrides Function getEmptyData(Optional ByVal pCreaterType As Object = Nothing) As ETDatabasePrincipals
        Return New ETDatabasePrincipals
    End Function

    Sub New(ByVal pConnectionString As String)
        MyBase.New(SupportDb.SqlServer, pConnectionString)
        Me.mDisableInsert = True
        Me.mDisableUpdate = True

    End Sub


    ''' <summary>
    ''' Lists the SQL users after the four built-in principals: principal_id above 4 and type "S".
    ''' </summary>
    Public Function getUserAccount() As DBList(Of ETDatabasePrincipals)
        Me.mCondition.principal_id = 4
        Me.mCondition.type = "S"
        Return Me.mFunctions.getDBListByCondition("UserAccount")
    End Function

End Class
