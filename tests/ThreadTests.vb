' Tests that open ports run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ThreadTests
    ' Waits up to five seconds for the condition.
    Friend Shared Function WaitFor(bCondition As Func(Of Boolean)) As Boolean
        Dim dEnd As DateTime = DateTime.Now.AddSeconds(5)
        Do Until bCondition() OrElse DateTime.Now > dEnd
            Threading.Thread.Sleep(20)
        Loop
        Return bCondition()
    End Function
    ' The next message the link reads; Nothing when none comes within five seconds.
    Friend Shared Function NextMessage(l As clsLink) As String
        WaitFor(Function() l.MessagesIn.Count > 0)
        Return l.MessagesIn.Dequeue()
    End Function
    ' A client of this program's own kind: a link to the host name on the port.
    Friend Shared Function Connect(iPort As Integer) As clsLink
        Dim c As New clsLinker
        c.linkAdd(Net.Dns.GetHostName(), iPort, ctlRole.Link, ctlPolarity.Out)
        Return c.Links(0)
    End Function

    ' A thread whose own constructor sets its field only after a while: its Main must not run before.
    Private Class trdLate
        Inherits clsThread
        Private m_Word As String
        Public Seen As String
        Public Sub New(p As colThreader)
            MyBase.New(p, "late")
            Threading.Thread.Sleep(200)
            m_Word = "set"
        End Sub
        Public Overrides Sub Main()
            Seen = m_Word
        End Sub
    End Class

    <Fact>
    Public Sub ThreaderLinksEachThreadToTheFirstAndClearStopsThem()
        Dim threads As New colThreader
        Try
            Assert.Equal(0, threads.Add("first", 3260))
            Assert.Equal(1, threads.Add("second", 3261))
            Assert.Equal("ready", NextMessage(threads(1).Links(1)))
            Assert.Equal(2, threads.Count())
            Assert.Equal(1, threads.GetIndex("second"))
            Assert.Same(threads(1), threads("second"))
            Assert.Equal(-1, threads.Add("third", 3260))

            Dim late As New trdLate(threads)
            Assert.Equal(2, threads.Add(late))
            Assert.True(WaitFor(Function() (late.State() And Threading.ThreadState.Stopped) <> 0))
            Assert.Equal("set", late.Seen)
        Finally
            Assert.True(threads.Clear())
        End Try
        Assert.Equal(0, threads.Count())
        ' Stop shut the listeners, so their ports can be listened on again at once.
        Assert.Equal(0, threads.Add("again", 3260))
        threads.Clear()
    End Sub

    <Fact>
    Public Sub ControllerGreetsTradesKeysAndAnswersPings()
        Dim threads As New colThreader
        Dim ctrl As New trdController(threads, "ctrl")
        threads.Add(ctrl)
        Dim first As clsLink = Connect(3250)
        Dim second As clsLink = Nothing
        Try
            Assert.Equal("ready", NextMessage(first))
            first.MessagesOut.Enqueue("Akey1")
            Assert.Equal("Bctrl", NextMessage(first))
            Assert.Equal("key1", threads(0).Links(1).RemoteKey)
            second = Connect(3250)
            Assert.Equal("ready", NextMessage(second))
            second.MessagesOut.Enqueue("A")
            Assert.Equal("Actrl", NextMessage(second))
            second.MessagesOut.Enqueue("ping 1")
            Assert.Equal("ping 2", NextMessage(second))
        Finally
            first.Shutdown()
            If second IsNot Nothing Then second.Shutdown()
            threads.Clear()
        End Try
        ' The controller's loop ends once it is stopped.
        Assert.True(WaitFor(Function() (ctrl.State() And Threading.ThreadState.Stopped) <> 0))
    End Sub

    <Fact>
    Public Sub ThreadKeepsParametersAndPausesAndResumes()
        Dim threads As New colThreader
        Dim ctrl As New trdController(threads, "ctrl")
        threads.Add(ctrl)
        Try
            ctrl("speed") = 5
            ctrl(7) = "x"
            Assert.Equal(2, ctrl.paramCount())
            Assert.Equal(1, ctrl.paramGetIndex("param7"))
            ctrl(1) = "y"
            Assert.Equal("y", ctrl("param7").Value)
            Assert.Equal(-1, ctrl.paramGetIndex("size"))
            ctrl("speed") = 6
            Assert.Equal(6, ctrl("speed").Value)
            Assert.True(ctrl.paramClear())
            Assert.Equal(0, ctrl.paramCount())

            ctrl.Pause()
            Assert.True(WaitFor(Function() (ctrl.State() And Threading.ThreadState.Suspended) <> 0))
            ctrl.Resume()
            Assert.True(WaitFor(Function() (ctrl.State() And (Threading.ThreadState.Suspended Or Threading.ThreadState.SuspendRequested)) = 0))
        Finally
            threads.Clear()
        End Try
    End Sub
End Class
