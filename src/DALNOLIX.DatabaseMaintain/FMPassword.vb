''' <summary>
''' Prompts for a password in a masked text box. OK or Enter copies the typed text into mPassword
''' and closes with DialogResult.OK, while Cancel closes with DialogResult.Cancel and leaves
''' mPassword unchanged, so callers should read it only after an OK result.
''' </summary>
Public Class FMPassword

    Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' 密码内容
    ''' </summary>
    Private _mPassword As String
    Public Property mPassword() As String
        Get
            Return Me._mPassword
        End Get
        Set(ByVal value As String)
            Me._mPassword = value
        End Set
    End Property
    Private Sub FMPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        xPwd.TextBox.UseSystemPasswordChar = True
    End Sub

    Private Sub xOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xOK.Click
        ' The text is stored before the result is set, so it is ready once the dialog closes.
        mPassword = xPwd.TextBox.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub xPwd_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles xPwd.KeyUp
        ' KeyUp fires once per key release, so Enter submits once through the same path as OK.
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            xOK_Click(sender, e)
        End If

    End Sub
End Class
