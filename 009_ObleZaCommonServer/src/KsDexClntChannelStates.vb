''' <summary>
''' It defines various Channel States in the server Process
''' </summary>
''' <remarks></remarks>
Public Enum KsDexClntChannelStates As Integer
    ''' <summary>
    ''' A field of this type left unset holds 0, which is Initialized, not NotAvailable.
    ''' </summary>
    NotAvailable = -1
    Initialized = 0
    WaitForWork = 1
    RequestSending = 2
    ResponseWaiting = 3
    DataReceiving = 4
    DataAnalyzing = 5
    ResponseReturning = 6
    ReceivingUnexpected = 40
    xConnecting = 50
    xClosingConn = 51
    xClosed = 52
    xBrokenConn = 53
    xError = 99
    ''' <summary>
    ''' The users of KsDexClientSync (TmxDbSvrConn) name the states so; these names stand for
    ''' the same values.
    ''' </summary>
    Connected = WaitForWork
    ReadyToConnect = Initialized
    NoConnection = NotAvailable
    Disconnecting = xClosingConn
    DisconnectNow = xClosingConn
    Disconnected = xClosed
    Disposed = xClosed
    DisconnectError = xBrokenConn
    ConnectionError = xError
End Enum
