''' <summary>
''' A value and the description a list shows for it.
''' </summary>
Public Class ValueObject(Of T)
    Public Property mDescription As String
    Public Property mValue As T

    Public Sub New(ByVal pDescription As String, ByVal pValue As T)
        mDescription = pDescription
        mValue = pValue
    End Sub

    Public Overrides Function ToString() As String
        Return mDescription
    End Function
End Class
