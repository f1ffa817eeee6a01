''' <summary>
''' It define the atomar client State in an HTTP Client environment
''' </summary>
''' <remarks></remarks>
Public Enum KsHttpClntChannelStates As Integer
    ''' <summary>
    ''' An unset field holds 0, which is Initialized, not NotAvailable.
    ''' </summary>
    NotAvailable = -1
    Initialized = 0
    Conntecting = 1
    Connected = 2
    SendingRequest = 3
    WaitForResponse = 4
    ReceivingResponse = 5
    ReceivingTimeOut = 6
    ReceivingComplete = 7
    ReceivedDataNotValid = 8
    ConnectionClosing = 9
    ConnectionClosed = 10
    ConnectionBroken = 11
    RunIdle = 12
    ''' <summary>
    ''' 99 leaves room to append states after RunIdle.
    ''' </summary>
    xError = 99
End Enum
