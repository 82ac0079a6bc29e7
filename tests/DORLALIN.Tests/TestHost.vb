Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test's body on one thread that owns the program's forms, as the program's own UI
''' thread does, and answers the windows that a job opens, in the order the test expects them.
''' </summary>
Public Module TestHost

    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private UiThread As Thread

    ''' <summary>
    ''' Runs Body on the forms' thread and waits for it; what Body throws fails the test.
    ''' </summary>
    Public Sub OnUi(ByVal Body As Action)
        SyncLock Work
            If UiThread Is Nothing Then
                UiThread = New Thread(Sub()
                                          For Each Item As Action In Work.GetConsumingEnumerable()
                                              Item()
                                          Next
                                      End Sub)
                UiThread.IsBackground = True
                UiThread.Start()
            End If
        End SyncLock
        Dim Failure As Exception = Nothing
        Dim Done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         Body()
                     Catch ex As Exception
                         Failure = ex
                     Finally
                         Replies.Clear()
                     End Try
                     Done.Set()
                 End Sub)
        If Not Done.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The forms' thread is still busy: " & String.Join(", ", Seen))
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    ''' <summary>
    ''' The main window, the program's own default instance, shown once.
    ''' </summary>
    Public Function Main() As Form_Main
        Dim Window As Form_Main = Forms.Form_Main
        If Not Window.Visible Then Window.Show()
        Return Window
    End Function

    ''' <summary>
    ''' The program's default form instances, those its own code reaches by the forms' names.
    ''' </summary>
    Friend Function Forms() As Global.DORLALIN.My.MyProject.MyForms
        Return Global.DORLALIN.My.MyProject.Forms
    End Function

#Region "Answers"
    ''' <summary>
    ''' A window the test expects, by its type name or its caption, and what to do with it:
    ''' Nothing presses its accept button (OK or Yes).
    ''' </summary>
    Public Class Reply
        Public ReadOnly Key As String
        Public ReadOnly Act As Action(Of Form)
        Public Sub New(ByVal Key As String, Optional ByVal Act As Action(Of Form) = Nothing)
            Me.Key = Key : Me.Act = Act
        End Sub
    End Class

    ''' <summary>The captions of the windows seen, in order.</summary>
    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly Replies As New Queue(Of Reply)
    Private WithEvents Answerer As Windows.Forms.Timer
    Private LastTop As Form

    Public Sub Answer(ByVal ParamArray Steps() As Reply)
        For Each S As Reply In Steps
            Replies.Enqueue(S)
        Next
        If Answerer Is Nothing Then Answerer = New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
    End Sub

    ''' <summary>
    ''' Each time another window comes on top, the next reply is used if it names that window. A
    ''' modal window that no reply names is cancelled, so a test fails instead of waiting forever.
    ''' </summary>
    Private Sub Answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answerer.Tick
        Dim Top As Form = Nothing
        For Each Open As Form In Application.OpenForms
            If Open.Visible AndAlso Not TypeOf Open Is Form_Main Then Top = Open
        Next
        If Top Is LastTop Then Exit Sub
        LastTop = Top
        If Top Is Nothing Then Exit Sub
        Dim Window As Form = Top
        If Replies.Count > 0 AndAlso (Replies.Peek().Key = Window.GetType().Name Or Replies.Peek().Key = Window.Text) Then
            Dim R As Reply = Replies.Dequeue()
            Seen.Add(Window.Text)
            Window.BeginInvoke(Sub()
                                   If R.Act IsNot Nothing Then
                                       R.Act(Window)
                                   ElseIf Window.AcceptButton IsNot Nothing Then
                                       Window.AcceptButton.PerformClick()
                                   Else
                                       Window.DialogResult = DialogResult.Yes
                                   End If
                                   ' The same window may be shown again and answered again.
                                   LastTop = Nothing
                               End Sub)
        ElseIf Window.Modal Then
            Seen.Add("Unexpected: " & Window.Text)
            Window.BeginInvoke(Sub() Window.DialogResult = DialogResult.Cancel)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Calls one of a form's own event handlers by name.
    ''' </summary>
    Public Sub Raise(ByVal Target As Form, ByVal Handler As String, ByVal ParamArray Args() As Object)
        Target.GetType().GetMethod(Handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(Target, Args)
    End Sub

    ''' <summary>
    ''' Lets the forms run until Condition holds, for at most Seconds.
    ''' </summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 10) As Boolean
        Dim Watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do Until Condition()
            If Watch.Elapsed.TotalSeconds > Seconds Then Return False
            DelayMs(20)
        Loop
        Return True
    End Function

End Module
