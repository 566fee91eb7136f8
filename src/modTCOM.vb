''' <summary>
''' Defines the one-letter prefixes that mark protocol messages and the interface that a loadable
''' plugin exposes. The thread classes compare the first character of each incoming message with
''' TC_AUTHENTICATE and TC_AUTHSTRING to run a key exchange.
''' </summary>
Module modTCOM
    Public Const TC_AUTHENTICATE As String = "A"
    Public Const TC_AUTHSTRING As String = "B"
    Public Const TC_BROADCAST As String = "C"
    Public Const TC_FORWARD As String = "D"

    ''' <summary>
    ''' trdDynamic holds its plugin as Object and calls Initialize, Run, ProcessMessage, Kill,
    ''' DoneInit and DoneKill late-bound, by name.
    ''' </summary>
    Public Interface IPluginThread
        ReadOnly Property Name() As String
        ReadOnly Property Key() As String
        ReadOnly Property Description() As String
        ReadOnly Property ListenPort() As Integer
        ReadOnly Property MaxInstances() As Integer
        ReadOnly Property AutoStart() As Boolean
        ReadOnly Property PluginType() As ePluginType
        ReadOnly Property DoneInit() As Boolean
        ReadOnly Property DoneKill() As Boolean
        Sub Initialize(ByRef PT As Object)
        Sub Kill()
        Sub ProcessMessage(ByVal Index As Integer, ByVal sMsg As String)
        Sub Run()
        ''' <summary>
        ''' Every parameter is an optional ByRef, so a caller can pass only the fields it needs.
        ''' </summary>
        Sub ReadHeader( _
        Optional ByRef pKey As String = Nothing, _
        Optional ByRef pName As String = Nothing, _
        Optional ByRef pDescription As String = Nothing, _
        Optional ByRef pMaxInstances As Integer = Nothing, _
        Optional ByRef pAutoStart As Boolean = Nothing, _
        Optional ByRef pPluginType As ePluginType = Nothing, _
        Optional ByRef pListenPort As Integer = Nothing)
    End Interface
End Module
