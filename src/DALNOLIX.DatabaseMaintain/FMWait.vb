''' <summary>
''' A form with an empty load handler, so loading runs no code.
''' </summary>
Public Class FMWait

    Private Sub FMWait_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
