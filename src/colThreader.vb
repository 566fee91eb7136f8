Public Class colThreader
    Private m_Threads As List(Of KeyValuePair(Of String, clsThread))
    ''' <summary>
    ''' Adds an already-created thread to the threader and starts it
    ''' </summary>
    Public Function Add(ByRef nT As clsThread) As Integer
        On Error GoTo eh
        Dim pT As KeyValuePair(Of String, clsThread)
        nT.Parent = Me
        pT = New KeyValuePair(Of String, clsThread)(nT.Name, nT)
        If Me.m_Threads.Count > 0 Then
            pT.Value.linkAdd(System.Net.Dns.GetHostName(), Me.m_Threads(0).Value.Port, ctlRole.Link, ctlPolarity.Out)
        End If
        pT.Value.Start()
        Me.m_Threads.Add(pT)
        Return Me.m_Threads.IndexOf(pT)
eh:
        Return -1
    End Function
    ''' <summary>
    ''' Adds and starts a new thread based on the supplied name and port.
    ''' </summary>
    Public Function Add(ByVal sName As String, ByVal port As Integer) As Integer
        On Error GoTo eh
        Dim pT As KeyValuePair(Of String, clsThread)
        pT = New KeyValuePair(Of String, clsThread)(sName, New clsThread(Me, sName, port, "ready"))
        If Me.m_Threads.Count > 0 Then
            pT.Value.linkAdd(System.Net.Dns.GetHostName(), Me.m_Threads(0).Value.Port, ctlRole.Link, ctlPolarity.Out)
        End If
        pT.Value.Start()
        Me.m_Threads.Add(pT)
        Return Me.m_Threads.IndexOf(pT)
eh:
        Return -1
    End Function
    ''' <summary>
    ''' Clears the thread collection. Ends all running threads and aborts them.
    ''' </summary>
    Public Function Clear() As Boolean
        Dim pT As KeyValuePair(Of String, clsThread)
        On Error GoTo eh
        For Each pT In Me.m_Threads
            If Not (pT.Value Is Nothing) Then
                pT.Value.Stop()
            End If
        Next
        Me.m_Threads.Clear()
        Return True
eh:
        Return False
    End Function
    ''' <summary>
    ''' Returns the number of threads in the collection.
    ''' </summary>
    Public Function Count() As Integer
        Return Me.m_Threads.Count
    End Function
    ''' <summary>
    ''' Search for index of thread with given name; -1 => not found.
    ''' </summary>
    Public Function GetIndex(ByVal sName As String) As Integer
        Dim i As Integer
        For i = 0 To Me.m_Threads.Count - 1
            If Me.m_Threads(i).Key = sName Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Retrieve thread by index
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As clsThread
        Get
            Return Me.m_Threads(index).Value
        End Get
    End Property
    ''' <summary>
    ''' Retrieve thread by name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sName As String) As clsThread
        Get
            Return Me.m_Threads(Me.GetIndex(sName)).Value
        End Get
    End Property
    ''' <summary>
    ''' Remove a thread by index. Will end thread and abort.
    ''' </summary>
    Protected Function Remove(ByVal index As Integer) As Integer
        On Error GoTo eh
        Dim pT As KeyValuePair(Of String, clsThread)
        pT = Me.m_Threads(index)
        If pT.Value.State <> Threading.ThreadState.Stopped Then
            Me.m_Threads(index).Value.Stop()
        End If
        Me.m_Threads.Remove(Me.m_Threads(index))
        Return 1
eh:
        Return -1
    End Function
    ''' <summary>
    ''' Remove a thread by name. Will end thread and abort.
    ''' </summary>
    Protected Function Remove(ByVal sName As String) As Integer
        On Error GoTo eh
        Return Me.Remove(Me.GetIndex(sName))
eh:
        Return -1
    End Function
    ''' <summary>
    ''' Initializes collection.
    ''' </summary>
    Public Sub New()
        Me.m_Threads = New List(Of KeyValuePair(Of String, clsThread))
    End Sub
End Class
