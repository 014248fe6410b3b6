''' <summary>
''' Answers the dialogs that the code under test opens, in the order they are expected: a UI timer
''' finds the next expected form among the open forms and runs its step on that form's thread.
''' </summary>
Public Class FormDriver
    Private ReadOnly mSteps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private WithEvents mTimer As New Timer With {.Interval = 100}
    Public ReadOnly mMessages As New List(Of String)

    Public Sub expect(Of T As Form)(ByVal pStep As Action(Of T))
        mSteps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) TypeOf f Is T, Sub(f) pStep(CType(f, T))))
        mTimer.Start()
    End Sub

    ''' <summary>
    ''' The next message box: its text is kept in mMessages and it is answered with pAnswer.
    ''' </summary>
    Public Sub expectMessage(Optional ByVal pAnswer As DialogResult = DialogResult.OK)
        mSteps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType.Name = "MessageBoxForm",
            Sub(f)
                mMessages.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.DialogResult = pAnswer
            End Sub))
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        If mSteps.Count = 0 Then
            mTimer.Stop()
            Exit Sub
        End If
        Dim xStep = mSteps.Peek
        For Each xForm As Form In Application.OpenForms.Cast(Of Form).ToList
            If xForm.Visible AndAlso xStep.Key(xForm) Then
                mSteps.Dequeue()
                xForm.BeginInvoke(Sub() xStep.Value.Invoke(xForm))
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pumps messages until every expected step has run and pDone holds, or fails after 30 s.
    ''' </summary>
    Public Sub waitFor(Optional ByVal pDone As Func(Of Boolean) = Nothing)
        Dim xEnd As Date = Now.AddSeconds(30)
        While mSteps.Count > 0 OrElse (pDone IsNot Nothing AndAlso Not pDone())
            Assert.True(Now < xEnd, "timed out with " & mSteps.Count & " dialog steps left")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Application.DoEvents()
    End Sub
End Class
