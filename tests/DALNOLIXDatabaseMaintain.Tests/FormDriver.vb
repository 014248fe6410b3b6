Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs the forms on one UI thread of their own and answers the dialogs that the code under test
''' opens, in the order they are expected: a UI timer finds the next expected form among the open
''' forms and runs its step on that form's thread. A step not met, or a dialog left open, for 30 s
''' fails the test, and the dialogs still open are cancelled so that the run goes on.
''' </summary>
Public Class FormDriver
    Private Shared ReadOnly mUi As Control = startUi()
    Private ReadOnly mSteps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private mTimer As System.Windows.Forms.Timer
    Private mWaitingSince As Date
    Private mTimedOut As String
    Public ReadOnly mMessages As New List(Of String)

    Private Shared Function startUi() As Control
        Dim xReady As New ManualResetEvent(False)
        Dim xControl As Control = Nothing
        Dim xThread As New Thread(Sub()
                                      xControl = New Control
                                      xControl.CreateControl()
                                      xReady.Set()
                                      Application.Run()
                                  End Sub)
        xThread.IsBackground = True
        xThread.SetApartmentState(ApartmentState.STA)
        xThread.Start()
        xReady.WaitOne()
        Return xControl
    End Function

    ''' <summary>
    ''' Runs pAction on the UI thread and waits for it; its exception is thrown here.
    ''' </summary>
    Public Shared Sub onUi(ByVal pAction As Action)
        Dim xError As ExceptionDispatchInfo = Nothing
        mUi.Invoke(Sub()
                       Try
                           pAction()
                       Catch ex As Exception
                           xError = ExceptionDispatchInfo.Capture(ex)
                       End Try
                   End Sub)
        If xError IsNot Nothing Then xError.Throw()
    End Sub

    Public Sub New()
        onUi(Sub()
                 mTimer = New System.Windows.Forms.Timer With {.Interval = 100}
                 AddHandler mTimer.Tick, AddressOf tick
             End Sub)
    End Sub

    Private Sub enqueue(ByVal pMatch As Func(Of Form, Boolean), ByVal pStep As Action(Of Form))
        mSteps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(pMatch, pStep))
    End Sub

    Public Sub expect(Of T As Form)(ByVal pStep As Action(Of T))
        enqueue(Function(f) TypeOf f Is T, Sub(f) pStep(CType(f, T)))
    End Sub

    ''' <summary>
    ''' The next message box: its text is kept in mMessages and it is answered with pAnswer.
    ''' </summary>
    Public Sub expectMessage(Optional ByVal pAnswer As DialogResult = DialogResult.OK)
        enqueue(Function(f) f.GetType.Name = "MessageBoxForm",
                Sub(f)
                    mMessages.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                    f.DialogResult = pAnswer
                End Sub)
    End Sub

    Private Sub tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim xForms As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList
        If mSteps.Count = 0 AndAlso Not xForms.Any(Function(f) f.Modal) Then
            mWaitingSince = Now
            Exit Sub
        End If
        If Now > mWaitingSince.AddSeconds(30) Then
            mTimedOut = mSteps.Count & " steps left, open: " & String.Join(", ", xForms.Where(Function(f) f.Modal).Select(Function(f) f.Text))
            mSteps.Clear()
            For Each xForm As Form In xForms.Where(Function(f) f.Modal)
                xForm.BeginInvoke(Sub() xForm.DialogResult = DialogResult.Cancel)
            Next
            Exit Sub
        End If
        If mSteps.Count = 0 Then Exit Sub
        Dim xStep = mSteps.Peek
        For Each xForm As Form In xForms
            If xForm.Visible AndAlso xStep.Key(xForm) Then
                mSteps.Dequeue()
                mWaitingSince = Now
                xForm.BeginInvoke(Sub() xStep.Value.Invoke(xForm))
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs pAction on the UI thread with the steps being answered, then waits for the rest.
    ''' </summary>
    Public Sub run(ByVal pAction As Action)
        mWaitingSince = Now
        onUi(Sub()
                 mTimer.Start()
                 pAction()
             End Sub)
        waitFor()
    End Sub

    ''' <summary>
    ''' Waits until every expected step has run and pDone holds; fails after 30 s.
    ''' </summary>
    Public Sub waitFor(Optional ByVal pDone As Func(Of Boolean) = Nothing)
        Dim xEnd As Date = Now.AddSeconds(30)
        Dim xDone As Boolean = False
        While Not xDone
            Assert.True(mTimedOut Is Nothing AndAlso Now < xEnd, "timed out: " & mTimedOut)
            Thread.Sleep(50)
            onUi(Sub() xDone = mSteps.Count = 0 AndAlso (pDone Is Nothing OrElse pDone()))
        End While
        onUi(Sub() mTimer.Stop())
    End Sub
End Class
