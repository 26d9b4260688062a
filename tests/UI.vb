Imports System.Reflection

' Answers the program's modal windows as a user would: each expected window is handled, in order,
' by a timer that ticks inside the modal loop. A window nobody expected is closed after a while
' and recorded, so a test fails instead of hanging.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Friend Module UI
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Unexpected As New List(Of String)
    Private ReadOnly Steps As New Queue(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents Pump As Timer
    Private Idle As Date
    Private Pending As Boolean

    Public Sub Begin()
        Messages.Clear()
        Unexpected.Clear()
        Steps.Clear()
        Pending = False
        Pump = New Timer With {.Interval = 50}
        Idle = Date.Now
        Pump.Start()
    End Sub

    ''' <summary>
    ''' When the next window of type T shows, Act gets it.
    ''' </summary>
    Public Sub Expect(Of T As Form)(ByVal Act As Action(Of T))
        Steps.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) Act(CType(f, T))))
    End Sub

    ''' <summary>
    ''' The next message box is answered with Result; its text goes to Messages.
    ''' </summary>
    Public Sub ExpectMessage(Optional ByVal Result As DialogResult = DialogResult.OK)
        Steps.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(MessageBoxType, Sub(f) f.DialogResult = Result))
    End Sub

    Private ReadOnly Property MessageBoxType() As Type
        Get
            Return GetType(Form).Assembly.GetType("System.Windows.Forms.MessageBox+MessageBoxForm")
        End Get
    End Property

    Private Function Text(ByVal f As Form) As String
        If f.GetType Is MessageBoxType Then
            Return CStr(MessageBoxType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
        End If
        Return f.GetType.Name & ": " & f.Text
    End Function

    Private Sub Pump_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Pump.Tick
        Dim Open As New List(Of Form)
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Modal Then Open.Add(f)
        Next
        If Open.Count = 0 OrElse Pending Then Return
        Dim Top As Form = Open(Open.Count - 1)
        If Steps.Count > 0 AndAlso Steps.Peek.Key Is Top.GetType Then
            If Top.GetType Is MessageBoxType Then Messages.Add(Text(Top))
            ' Run after this tick ends: the timer does not tick again while a tick runs, and the
            ' step may open the next modal window.
            Dim Act As Action(Of Form) = Steps.Dequeue().Value
            Pending = True
            Top.BeginInvoke(New MethodInvoker(Sub()
                                                  Pending = False
                                                  Act(Top)
                                              End Sub))
            Idle = Date.Now
        ElseIf (Date.Now - Idle).TotalSeconds > 15 Then
            Unexpected.Add(Text(Top))
            Top.DialogResult = DialogResult.Cancel
            Idle = Date.Now
        End If
    End Sub

    ''' <summary>
    ''' Stops answering; every expected window must have come and no other.
    ''' </summary>
    Public Sub Finish()
        Pump.Stop()
        Pump.Dispose()
        Assert.Empty(Unexpected)
        Assert.Equal(0, Steps.Count)
    End Sub

    ''' <summary>
    ''' Lets the window run until Done holds, as a user waits for it.
    ''' </summary>
    Public Sub WaitFor(ByVal Done As Func(Of Boolean))
        Dim Limit As Date = Date.Now.AddSeconds(30)
        While Not Done() AndAlso Date.Now < Limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(Done())
    End Sub

    ''' <summary>
    ''' Raises an event of a control through its own On... method, as Windows would on input.
    ''' </summary>
    Public Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal e As EventArgs)
        Target.GetType.GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {e.GetType}, Nothing).Invoke(Target, New Object() {e})
    End Sub

    ''' <summary>
    ''' A click on a toolbar button.
    ''' </summary>
    Public Sub Click(ByVal Bar As ToolBar, ByVal Button As ToolBarButton)
        Raise(Bar, "OnButtonClick", New ToolBarButtonClickEventArgs(Button))
    End Sub
End Module
