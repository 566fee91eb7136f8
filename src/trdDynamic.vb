''' <summary>
''' Hosts a plugin loaded from the assembly file named in a clsPluginHeader and drives it through
''' ctOpState on a 100 ms tick. Initializing loads the assembly and creates the plugin object.
''' Loading then waits for the plugin's DoneInit. Running drains each link's inbound queue and calls
''' the plugin's Run. Error passes to Stopping, which calls the plugin's Kill, and Killing waits for
''' DoneKill before going Offline. Key-exchange messages are answered here with the header's Key,
''' and all other messages go to the plugin's ProcessMessage. The loop ends once the thread state
''' shows an abort request.
''' </summary>
Public Class trdDynamic
    Inherits clsThread

    ''' <summary>
    ''' Late-bound plugin instance; it stays Nothing until DynSpawn succeeds and returns to Nothing
    ''' once the Killing state sees DoneKill.
    ''' </summary>
    Private m_DynObj As Object
    Private m_i As Integer = 0
    ''' <summary>
    ''' Assembly loaded by DynSpawn; DynKill drops this reference.
    ''' </summary>
    Private m_Asm As Reflection.Assembly

    Public ReadOnly Property Assembly() As clsPluginHeader
        Get
            Return m_Assembly
        End Get
    End Property
    ''' <summary>
    ''' Only asks the plugin to shut down and leaves m_DynObj set, because the Killing state still
    ''' needs it to poll DoneKill.
    ''' </summary>
    Private Sub DynKill()
        If m_DynObj IsNot Nothing Then
            m_DynObj.Kill()
        End If
        If m_Asm IsNot Nothing Then
            m_Asm = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Loads the file named in the header and creates the type named by ClassName, then hands this
    ''' thread to the plugin's Initialize. CreateInstance returns Nothing when the type is absent,
    ''' so the Initialize call then fails and the Catch moves the thread to Error.
    ''' </summary>
    Private Sub DynSpawn()
        Try
            m_Asm = System.Reflection.Assembly.LoadFrom(Me.m_Assembly.Filename)
            m_DynObj = m_Asm.CreateInstance(Me.m_Assembly.ClassName)
            m_DynObj.Initialize(Me)
        Catch ex As Exception
            Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & _
                "Unable to spawn: " & _
                ex.Message)
            Me.OpState = ctOpState.Error
        End Try
    End Sub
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
            ' Each pass handles one state, so a failure shows up on a later tick rather than
            ' inside the same pass.
            Select Case Me.OpState
                Case ctOpState.Running
                    ' collect all messages
                    nL = Me.GetLinkCount()
                    If nL > 0 Then
                        For i = 0 To nL - 1
                            Me.GetLink(i, l)
                            Do While l.MessagesIn.Count > 0
                                s = l.MessagesIn.Dequeue
                                ' A message that arrives while no plugin exists moves the thread
                                ' to Error instead of being handled.
                                If Not (Me.m_DynObj Is Nothing) Then
                                    Me.ProcessMessage(i, s)
                                Else
                                    Me.OpState = ctOpState.Error
                                End If
                            Loop
                        Next i
                    End If
                    ' Run is called once per tick, after that tick's messages have been delivered.
                    If Not (Me.m_DynObj Is Nothing) Then
                        m_DynObj.Run()
                    Else
                        Me.OpState = ctOpState.Error
                    End If
                Case ctOpState.Initializing
                    Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & "dyn.Initializing")
                    ' Loading is set before DynSpawn so that the Error state DynSpawn sets on
                    ' failure is not overwritten.
                    Me.OpState = ctOpState.Loading
                    Me.DynSpawn()
                Case ctOpState.Loading
                    Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & "dyn.Loading")
                    ' DoneInit is polled each tick; the thread stays in Loading until the plugin
                    ' reports that its start-up is complete.
                    If Me.m_DynObj.DoneInit Then
                        Me.OpState = ctOpState.Running
                        Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & "dyn.Running")
                    End If
                Case ctOpState.Error
                    Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & "dyn.Error")
                    Me.OpState = ctOpState.Stopping
                Case ctOpState.Stopping
                    Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & "dyn.Stopping")
                    ' Killing is set before DynKill, so the next tick begins waiting on DoneKill.
                    Me.OpState = ctOpState.Killing
                    Me.DynKill()
                Case ctOpState.Killing
                    Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & "dyn.Killing")
                    ' With no plugin object there is nothing to wait for, so the thread goes
                    ' straight to Offline.
                    If Not (Me.m_DynObj Is Nothing) Then
                        If Me.m_DynObj.DoneKill Then
                            Me.m_DynObj = Nothing
                            Me.OpState = ctOpState.Offline
                        End If
                    Else
                        Me.OpState = ctOpState.Offline
                    End If
                ' Offline does nothing each tick until OpState is changed from outside this loop.
                Case ctOpState.Offline
                    ' nothing to do
            End Select
            ' sleep
            System.Threading.Thread.Sleep(100) ' wake up every 100ms to check
        Loop Until Me.State() And Threading.ThreadState.AbortRequested ' under Mono, On Error swallows Stop's abort
    End Sub
    ''' <summary>
    ''' The key exchange matches trdController's except that the header's Key replaces "ctrl"; for
    ''' example "Aabc" records "abc" and replies "B" followed by that Key, and anything else is
    ''' passed unchanged, with its link index, to the plugin.
    ''' </summary>
    Private Sub ProcessMessage(ByVal index As Integer, ByVal sMsg As String)
        Dim sMs() As String
        Console.WriteLine(Me.m_Assembly.Key & ">" & vbTab & _
            sMsg.Length & vbTab & _
            sMsg)
        If sMsg.Length > 0 Then
            If sMsg.Substring(0, 1) = TC_AUTHENTICATE Then
                If sMsg.Length > 1 Then
                    Me.Links(index).RemoteKey = sMsg.Substring(1)
                    Me.Links(index).MessagesOut.Enqueue(TC_AUTHSTRING & Me.m_Assembly.Key)
                Else
                    If Me.Links(index).RemoteKey = "unknown" Then
                        Me.Links(index).MessagesOut.Enqueue(TC_AUTHENTICATE & Me.m_Assembly.Key)
                    End If
                End If
            ElseIf sMsg.Substring(0, 1) = TC_AUTHSTRING Then
                If sMsg.Length > 1 Then
                    Me.Links(index).RemoteKey = sMsg.Substring(1)
                Else
                    If Me.Links(index).RemoteKey = "unknown" Then
                        Me.Links(index).MessagesOut.Enqueue(TC_AUTHENTICATE)
                    End If
                End If
            Else
                Me.m_DynObj.ProcessMessage(index, sMsg)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The owner is optional; the header is passed to the clsThread constructor and also kept for
    ''' the loading and logging code.
    ''' </summary>
    Public Sub New( _
            ByRef pAssembly As clsPluginHeader, _
        Optional ByRef p As colThreader = Nothing)
        MyBase.New(p, pAssembly)
        Me.m_Assembly = pAssembly
    End Sub
End Class
