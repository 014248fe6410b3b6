''' <summary>
''' Password-change dialog that masks all three inputs on load and, once both new-password entries
''' match, fills mOldPassword and mPassword for the caller to read when DialogResult is OK.
''' </summary>
Public Class FMModifyPassword
    Public Property mOldPassword As String
    Public Property mPassword As String

    Private Sub FMModifyPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        xOldPassword.TextBox.UseSystemPasswordChar = True
        xNewPassword.TextBox.UseSystemPasswordChar = True
        xPwd2.TextBox.UseSystemPasswordChar = True
    End Sub
    Private Sub xOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xOK.Click
        ' mPassword is set before the match check, so it may hold a rejected entry while the
        ' dialog stays open.
        mPassword = xNewPassword.TextBox.Text
        If String.Compare(mPassword, xPwd2.TextBox.Text) <> 0 Then
            MsgBox("二次密码不一致，请重新输入密码", MsgBoxStyle.OkOnly, "")
            Exit Sub
        End If
        mOldPassword = xOldPassword.TextBox.Text
        ' On a mismatch DialogResult is left unset, so a modal dialog stays open for re-entry.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub xPwd2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles xPwd2.KeyUp
        If e.KeyCode = Keys.Enter Then
            xOK_Click(sender, e)
        End If
    End Sub
End Class
