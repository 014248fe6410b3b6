''' <summary>
''' Dialog that collects a user name and a password typed twice, and closes with OK only when both
''' password boxes match; the caller should read mUserName and mPassword after an OK result.
''' </summary>
Public Class FMAddUser

    Private _mUserName As String
    Public Property mUserName() As String
        Get
            Return _mUserName
        End Get
        Set(ByVal value As String)
            _mUserName = value
        End Set
    End Property

    Private _mPassword As String
    Public Property mPassword() As String
        Get
            Return _mPassword
        End Get
        Set(ByVal value As String)
            _mPassword = value
        End Set
    End Property

    Private Sub FMAddUser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        xPwd.TextBox.UseSystemPasswordChar = True
        xPwd2.TextBox.UseSystemPasswordChar = True

    End Sub

    Private Sub xOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xOK.Click
        ' mPassword is set before the check, so after a mismatch it already holds the first box's
        ' text while mUserName keeps its old value.
        mPassword = xPwd.TextBox.Text
        ' Compare with ignoreCase False is case-sensitive, so "Abc" against "abc" fails and the
        ' dialog stays open.
        If String.Compare(mPassword, xPwd2.TextBox.Text, False) <> 0 Then
            MsgBox("二次密码不一致，请重新输入密码")
            Exit Sub
        End If
        mUserName = xUserName.TextBox.Text
        ' Setting DialogResult on a modal form closes it and returns OK to the ShowDialog caller.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Enter in the repeat box runs the same check as OK.
    ''' </summary>
    Private Sub xPwd2_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles xPwd2.KeyUp
        If e.KeyCode = Keys.Enter Then
            xOK_Click(sender, e)
        End If
    End Sub

End Class
