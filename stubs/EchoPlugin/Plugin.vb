' Stand-in for an outside thread plugin: it answers each message on its link with its key, a space
' and the message.
Public Class Plugin
    Public ReadOnly Key As String = "echo"
    Public DoneInit As Boolean
    Public DoneKill As Boolean
    Private m_Thread As Object

    Public Sub ReadHeader(ByRef pKey As String, ByRef pName As String, ByRef pDescription As String, ByRef pMaxInstances As Integer, ByRef pAutoStart As Boolean, ByRef pPluginType As Integer, ByRef pListenPort As Integer)
        pKey = Key
        pName = "Echo"
        pDescription = "Answers each message with its key and the message."
        pMaxInstances = 0
        pAutoStart = True
        pPluginType = 1 ' ePluginType.Thread
        pListenPort = 3251
    End Sub
    Public Sub Initialize(ByRef PT As Object)
        m_Thread = PT
        DoneInit = True
    End Sub
    Public Sub Run()
    End Sub
    Public Sub ProcessMessage(Index As Integer, sMsg As String)
        m_Thread.Links(Index).MessagesOut.Enqueue(Key & " " & sMsg)
    End Sub
    Public Sub Kill()
        DoneKill = True
    End Sub
End Class
