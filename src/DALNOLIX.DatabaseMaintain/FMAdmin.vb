''' <summary>
''' Binds its own Load event and xOK's Click event to handlers whose bodies run no statements.
''' </summary>
Public Class FMAdmin

    Private Sub FMAdmin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub xOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xOK.Click

    End Sub
End Class
