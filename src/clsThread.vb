Public Class clsThread
    Inherits clsLinker

    Public Parent As colThreader
    Private m_Params As List(Of KeyValuePair(Of String, Object))
    Protected m_Thread As Threading.Thread
    Private m_Name As String
    Private m_Port As Integer
    Private m_OpState As ctOpState = ctOpState.Offline
    Public Property OpState() As ctOpState
        Get
            Return m_OpState
        End Get
        Set(ByVal value As ctOpState)
            m_OpState = value
        End Set
    End Property
    Public Overridable Sub Main()
        ' override: initialization here, then
        ' always in loop:
        '   1. look for messages to process
        '   2. take actions
        '   3. sleep enough so that CPU time not hogged
        Console.WriteLine("OVERRIDE clsThread.Main()!")
    End Sub
    Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal Value As String)
            Me.m_Name = Value
        End Set
    End Property
    Public Property Port() As Integer
        Get
            Return Me.m_Port
        End Get
        Set(ByVal Value As Integer)
            Me.m_Port = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds a key-value pairing to the thread parameter collection.
    ''' </summary>
    Public Function paramAdd(ByVal sName As String, ByVal oValue As Object) As Boolean
        On Error GoTo eh
        m_Params.Add(New KeyValuePair(Of String, Object)(sName, oValue))
        Return True
eh:
        Return False
    End Function
    ''' <summary>
    ''' Clears the thread parameter collection.
    ''' </summary>
    Public Function paramClear() As Boolean
        On Error GoTo eh
        Me.m_Params.Clear()
        Return True
eh:
        Return False
    End Function
    ''' <summary>
    ''' Returns the number of key-value pairs in the thread parameter collection.
    ''' </summary>
    Public Function paramCount() As Integer
        Return Me.m_Params.Count
    End Function
    ''' <summary>
    ''' Search for index of thread-parameter with given key; -1 => not found.
    ''' </summary>
    Public Function paramGetIndex(ByVal sName As String) As Integer
        Dim i As Integer
        For i = 0 To Me.m_Params.Count - 1
            If Me.m_Params(i).Key = sName Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Retrieve thread parameter by index. Will add thread parameter if none exists.
    ''' </summary>
    Default Public Property paramItem(ByVal index As Integer) As Object
        Get
            Return Me.m_Params(index)
        End Get
        Set(ByVal Value As Object)
            If index >= 0 And index < Me.m_Params.Count Then
                Me.m_Params(index) = New KeyValuePair(Of String, Object)(Me.m_Params(index).Key, Value)
            Else
                Me.paramAdd("param" & CStr(index), Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Retrieve thread parameter by key. Will add thread parameter if none exists.
    ''' </summary>
    Default Public Property paramItem(ByVal sName As String) As Object
        Get
            Return Me.m_Params(Me.paramGetIndex(sName))
        End Get
        Set(ByVal Value As Object)
            Dim index As Integer
            index = Me.paramGetIndex(sName)
            If index >= 0 And index < Me.m_Params.Count Then
                Me.m_Params(index) = New KeyValuePair(Of String, Object)(Me.m_Params(index).Key, Value)
            Else
                Me.paramAdd(sName, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Remove a thread parameter by index. >=0 success; -1 failure.
    ''' </summary>
    Protected Function paramRemove(ByVal index As Integer) As Integer
        On Error GoTo eh
        Me.m_Params.Remove(Me.m_Params(index))
        Return 1
eh:
        Return -1
    End Function
    ''' <summary>
    ''' Remove a thread parameter by key. >=0 success; -1 failure.
    ''' </summary>
    Protected Function paramRemove(ByVal sName As String) As Integer
        On Error GoTo eh
        Return Me.paramRemove(Me.paramGetIndex(sName))
eh:
        Return -1
    End Function
    ''' <summary>
    ''' Should be called once thread spawned; colThreader.Add calls it, so that a subclass's own
    ''' constructor has run before its Main.
    ''' </summary>
    Public Sub Start()
        Me.m_Thread.Start()
    End Sub
    ''' <summary>
    ''' Return thread's state
    ''' </summary>
    Public Function State() As Threading.ThreadState
        Return Me.m_Thread.ThreadState
    End Function
    ''' <summary>
    ''' Call to abort a sub-thread
    ''' </summary>
    Public Sub [Stop]()
        Dim lnk As clsLink
        SyncLock Links
            For Each lnk In Me.Links : lnk.Shutdown() : Next
        End SyncLock
        Me.m_Thread.Abort()
    End Sub
    ''' <summary>
    ''' Should pause the thread - not sure if this will work (never tested)
    ''' </summary>
    Public Sub Pause()
        Me.m_Thread.Suspend()
    End Sub
    ''' <summary>
    ''' Should resume a paused thread -- not sure if this will work.
    ''' </summary>
    Public Sub [Resume]()
        Me.m_Thread.Resume()
    End Sub
    ''' <summary>
    ''' Causes current executing thread to sleep for a given number of milliseconds.
    ''' </summary>
    Public Overloads Sub Sleep(ByVal millisecondsTimeout As Integer)
        System.Threading.Thread.Sleep(millisecondsTimeout)
    End Sub
    ''' <summary>
    ''' Causes current executing thread to sleep for a given time.
    ''' </summary>
    Public Overloads Sub Sleep(ByVal timeout As TimeSpan)
        System.Threading.Thread.Sleep(timeout)
    End Sub
    Private m_Asm As Reflection.Assembly = Nothing
    Protected m_Assembly As clsPluginHeader = Nothing

    ''' <summary>
    ''' Constructor that will initialize the thread to run the given assembly/
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef p As colThreader, ByVal pAssembly As clsPluginHeader)
        Me.m_OpState = ctOpState.Initializing
        m_Assembly = pAssembly
        FriendInit(LocalNonLoopbackIP(), pAssembly.ListenPort, TC_AUTHENTICATE) ' request key
        Parent = p
        Me.m_Name = pAssembly.Name
        Me.m_Port = pAssembly.ListenPort
        Me.m_Params = New List(Of KeyValuePair(Of String, Object))
        Me.m_Thread = New Threading.Thread(New Threading.ThreadStart(AddressOf Me.Main))
    End Sub
    ''' <summary>
    ''' Default constructor that will accept the authentication stream.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef p As colThreader, Optional ByVal sName As String = "", Optional ByVal port As Integer = -1, Optional ByVal sGreeting As String = "ready")
        MyBase.New(LocalNonLoopbackIP(), port, sGreeting)
        Me.m_OpState = ctOpState.Initializing
        Parent = p
        Me.m_Name = sName
        Me.m_Port = port
        Me.m_Params = New List(Of KeyValuePair(Of String, Object))
        Me.m_Thread = New Threading.Thread(New Threading.ThreadStart(AddressOf Me.Main))
    End Sub

End Class
