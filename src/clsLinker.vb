''' <summary>
''' The TCP links of a thread. With a port, Links(0) is the listener, and each connection it accepts
''' becomes the next link, greeted with sGreeting.
''' </summary>
Public Class clsLinker
    Public ReadOnly Links As New List(Of clsLink)

    ''' <summary>
    ''' Sets up nothing; the caller runs FriendInit itself.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ip As Net.IPAddress, port As Integer, sGreeting As String)
        FriendInit(ip, port, sGreeting)
    End Sub
    ''' <summary>
    ''' Listens on ip:port when port > 0; a port already in use throws.
    ''' </summary>
    Public Sub FriendInit(ip As Net.IPAddress, port As Integer, sGreeting As String)
        If port > 0 Then AddLink(New clsLink(New Net.Sockets.TcpListener(ip, port), Me, sGreeting))
    End Sub
    ''' <summary>
    ''' Connects out to sHost:iPort and appends that link.
    ''' </summary>
    Public Sub linkAdd(sHost As String, iPort As Integer, role As ctlRole, polarity As ctlPolarity)
        Dim c As New Net.Sockets.TcpClient()
        c.Connect(HostAddresses(sHost), iPort)
        AddLink(New clsLink(c, role, polarity))
    End Sub
    Friend Sub AddLink(l As clsLink)
        SyncLock Links
            Links.Add(l)
        End SyncLock
    End Sub
    Public Function GetLinkCount() As Integer
        SyncLock Links
            Return Links.Count
        End SyncLock
    End Function
    Public Sub GetLink(index As Integer, ByRef l As clsLink)
        SyncLock Links
            l = Links(index)
        End SyncLock
    End Sub
    ''' <summary>
    ''' The IPv4 address of the host name that isn't loopback; else its first IPv4 address.
    ''' </summary>
    Public Shared Function LocalNonLoopbackIP() As Net.IPAddress
        Dim ips() As Net.IPAddress = HostAddresses(Net.Dns.GetHostName())
        Return If(Array.Find(ips, Function(a) Not Net.IPAddress.IsLoopback(a)), ips(0))
    End Function
    ''' <summary>
    ''' The IPv4 addresses of sHost as the system resolver gives them. Mono answers the machine's own
    ''' host name with its interface addresses instead; spelled in capitals, the name is not taken
    ''' for its own.
    ''' </summary>
    Private Shared Function HostAddresses(sHost As String) As Net.IPAddress()
        Return Array.FindAll(Net.Dns.GetHostAddresses(sHost.ToUpperInvariant()), Function(a) a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork)
    End Function
End Class

''' <summary>
''' One TCP link: a listener, or a link whose background I/O puts each line it reads into
''' MessagesIn and sends each line put into MessagesOut.
''' </summary>
Public Class clsLink
    Public ReadOnly MessagesIn As New colMessages
    Public ReadOnly MessagesOut As New colMessages
    Public RemoteKey As String = "unknown"
    Public Role As ctlRole
    Public Polarity As ctlPolarity
    Private m_Client As Net.Sockets.TcpClient
    Private m_Listener As Net.Sockets.TcpListener
    Private m_Open As Boolean = True

    Public Sub New(pClient As Net.Sockets.TcpClient, pRole As ctlRole, pPolarity As ctlPolarity)
        m_Client = pClient
        Role = pRole
        Polarity = pPolarity
        Background(AddressOf ReadLines)
        Background(AddressOf WriteLines)
    End Sub
    Public Sub New(pListener As Net.Sockets.TcpListener, pOwner As clsLinker, sGreeting As String)
        m_Listener = pListener
        Role = ctlRole.Listener
        m_Listener.Start()
        Background(Sub() AcceptLinks(pOwner, sGreeting))
    End Sub
    ''' <summary>
    ''' Closes the link and ends its I/O.
    ''' </summary>
    Public Sub Shutdown()
        m_Open = False
        If m_Listener IsNot Nothing Then m_Listener.Stop()
        If m_Client IsNot Nothing Then m_Client.Close()
    End Sub
    Private Sub Background(pStart As Threading.ThreadStart)
        Dim t As New Threading.Thread(pStart)
        t.IsBackground = True
        t.Start()
    End Sub
    Private Sub AcceptLinks(pOwner As clsLinker, sGreeting As String)
        Try
            Do
                Dim l As New clsLink(m_Listener.AcceptTcpClient(), ctlRole.Link, ctlPolarity.In)
                l.MessagesOut.Enqueue(sGreeting)
                pOwner.AddLink(l)
            Loop
        Catch ex As Exception
            ' Shutdown stops the listener, which ends the loop.
        End Try
    End Sub
    Private Sub ReadLines()
        Try
            Dim r As New IO.StreamReader(m_Client.GetStream())
            Dim s As String = r.ReadLine()
            Do While s IsNot Nothing
                MessagesIn.Enqueue(s)
                s = r.ReadLine()
            Loop
        Catch ex As Exception
        End Try
        Shutdown()
    End Sub
    Private Sub WriteLines()
        Try
            Dim w As New IO.StreamWriter(m_Client.GetStream())
            w.AutoFlush = True
            Do While m_Open
                Do While MessagesOut.Count > 0
                    w.WriteLine(MessagesOut.Dequeue())
                Loop
                Threading.Thread.Sleep(10)
            Loop
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' A queue of messages that the link's I/O and the owning thread may use at once.
''' </summary>
Public Class colMessages
    Inherits Concurrent.ConcurrentQueue(Of String)
    Public Function Dequeue() As String
        Dim s As String = Nothing
        TryDequeue(s)
        Return s
    End Function
End Class
