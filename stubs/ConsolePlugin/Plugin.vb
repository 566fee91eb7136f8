' Stand-in for an outside service plugin: it notes its start and its stop on the app console.
Public Class Plugin
    Public ReadOnly Key As String = "console"
    Public DoneInit As Boolean
    Public DoneKill As Boolean
    Private m_Plugins As Object

    Public Sub ReadHeader(ByRef pKey As String, ByRef pName As String, ByRef pDescription As String, ByRef pMaxInstances As Integer, ByRef pAutoStart As Boolean, ByRef pPluginType As Integer, ByRef pListenPort As Integer)
        pKey = Key
        pName = "Console notes"
        pDescription = "Notes its start and its stop on the app console."
        pMaxInstances = 1
        pAutoStart = True
        pPluginType = 3 ' ePluginType.Service
        pListenPort = 0
    End Sub
    Public Sub Initialize(ByRef PT As Object)
        m_Plugins = PT
        m_Plugins.App.ConsoleMessage(Key & " started")
        DoneInit = True
    End Sub
    Public Sub Kill()
        m_Plugins.App.ConsoleMessage(Key & " stopped")
        DoneKill = True
    End Sub
End Class
