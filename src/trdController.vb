''' <summary>
''' Runs a polling loop that wakes every 100 ms, drains the inbound queue of each link, and handles
''' each message in turn. Messages starting with TC_AUTHENTICATE or TC_AUTHSTRING carry out a key
''' exchange: the remote key is recorded on the link, and the reply carries this thread's key
''' "ctrl". Any other message is sent back with its second space-separated field increased by one.
''' The loop ends once the thread state shows an abort request.
''' </summary>
Public Class trdController
    Inherits clsThread
    Private m_Key As String = "ctrl"
    Public ReadOnly Property Key() As String
        Get
            Return Me.m_Key
        End Get
    End Property
    Public Overrides Sub Main()
        ' override: initialization here, then
        ' always in loop:
        '   1. look for messages to process
        '   2. take actions
        '   3. sleep enough so that CPU time not hogged
        On Error Resume Next
        Dim nL, i As Integer
        Dim l As clsLink
        Dim s As String
        Do
            ' collect all messages
            nL = Me.GetLinkCount()
            If nL > 0 Then
                For i = 0 To nL - 1
                    Me.GetLink(i, l)
                    ' Each link's queue is emptied before moving to the next, so one tick handles
                    ' every message already waiting.
                    Do While l.MessagesIn.Count > 0
                        s = l.MessagesIn.Dequeue
                        ProcessMessage(i, s)
                    Loop
                Next i
            End If
            ' sleep
            System.Threading.Thread.Sleep(100) ' wake up every 100ms to check
        Loop Until Me.State() And Threading.ThreadState.AbortRequested ' under Mono, On Error swallows Stop's abort
    End Sub
    Private Sub ProcessMessage(ByVal index As Integer, ByVal sMsg As String)
        Dim sMs() As String
        Console.WriteLine(Me.m_Key & ">" & vbTab & _
            sMsg.Length & vbTab & _
            sMsg)
        ' Empty messages are logged but otherwise ignored.
        If sMsg.Length > 0 Then
            ' For example "Aabc" sets RemoteKey to "abc" and replies "Bctrl"; a bare "A" draws
            ' "Actrl" only while the remote key is still "unknown".
            If sMsg.Substring(0, 1) = TC_AUTHENTICATE Then
                If sMsg.Length > 1 Then
                    Me.Links(index).RemoteKey = sMsg.Substring(1)
                    Me.Links(index).MessagesOut.Enqueue(TC_AUTHSTRING & Me.m_Key)
                Else
                    If Me.Links(index).RemoteKey = "unknown" Then
                        Me.Links(index).MessagesOut.Enqueue(TC_AUTHENTICATE & Me.m_Key)
                    End If
                End If
            ElseIf sMsg.Substring(0, 1) = TC_AUTHSTRING Then
                ' A TC_AUTHSTRING message only records the key; a bare one, while the key is still
                ' "unknown", asks again with a bare TC_AUTHENTICATE.
                If sMsg.Length > 1 Then
                    Me.Links(index).RemoteKey = sMsg.Substring(1)
                Else
                    If Me.Links(index).RemoteKey = "unknown" Then
                        Me.Links(index).MessagesOut.Enqueue(TC_AUTHENTICATE)
                    End If
                End If
            Else
                sMs = Split(sMsg, " ")
                ' For example "ping 4" is answered with "ping 5"; any words after the second are
                ' dropped.
                sMs(1) = CStr(CInt(sMs(1)) + 1)
                Me.Links(index).MessagesOut.Enqueue(sMs(0) & " " & sMs(1))
            End If
        End If
    End Sub
    Public Sub New( _
            ByRef p As colThreader, _
            ByVal sName As String)
        ' Hands the owner, the name, 3250 and "ready" straight to the clsThread constructor.
        MyBase.New(p, sName, 3250, "ready")
    End Sub
End Class
