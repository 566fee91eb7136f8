''' <summary>
''' Declares the shared enumerations used across the program. Many of them use explicit power-of-two
''' values. The shown thread code steps through ctOpState as a state machine.
''' </summary>
Public Enum ctcDirection
    Undefined = 0
    Forward = 1
    Backward = 2
End Enum
''' <summary>
''' After Undefined, each value is a distinct power of two, so members can be combined with Or; 64
''' is left unassigned.
''' </summary>
Public Enum ctcAggregation
    Undefined = 0
    Distinct = 1
    Sum = 2
    Multiply = 4
    Mean = 8
    Median = 16
    Mode = 32
    High = 128
    Low = 256
    Open = 512
    [Close] = 1024
    RunningAverage = 2048
    SumOfSquares = 4096
    SumOfCubes = 8192
    RunningSquares = 16384
    RunningCubes = 32768
End Enum
#Region "--- colUI ---"
Public Enum ctcType
    Auto = 0
    List = 1
    [Single] = 2
End Enum
#End Region
#Region "--- clsLinker & clsLink Enumerations ---"
Public Enum ctlState
    [Error] = -1
    Offline = 0
    Starting = 1
    Running = 2
    ShuttingDownBegin = 4
    ShuttingDown = 8
End Enum
Public Enum ctlRole
    Listener
    Link
End Enum
Public Enum ctlPolarity
    Null = 0
    [In] = 1
    Out = 2
End Enum
Public Enum ctlStartAction
    Unknown = 0
    Listen = 1
    Accept = 2
    Connect = 4
End Enum
#End Region
Public Enum ePluginType
    Thread = 1
    Aggregation = 2
    Service = 3
End Enum
#Region "--- Enumeration: eConsoleMessageType ---"
' Bit pattern, so we make allow more complex filters.
Public Enum eConsoleMessageType
    ''' <summary>
    ''' Status is zero, so a bitwise And cannot pick it out; only the other four members are single
    ''' bits.
    ''' </summary>
    Status = &H0
    Information = &H1
    [Error] = &H2
    Warning = &H4
    AppLevel = &H8
End Enum
#End Region
Public Enum ctCommStyle
    Parameter = 0
    TCPIP = 1

End Enum
''' <summary>
''' trdDynamic.Main advances Initializing, Loading, Running, and on failure Error, Stopping,
''' Killing, Offline, one step per 100 ms tick at most.
''' </summary>
Public Enum ctOpState
    Offline = 0
    Initializing = 1   ' disconnected, initializing variables/data
    Loading = 2        ' spawning sub-threads
    Running = 4        ' connected, join/spawn another thread, file I/O, etc.
    [Error] = 8
    Stopping = 16      ' [ask sub-threads ]
    Killing = 32       ' killing sub-threads
End Enum
