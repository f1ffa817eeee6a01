''' <summary>
''' Names the receive progress of a message with six distinct values (0, 1, 2, 3, 4 and 99) plus the
''' codes 95 to 98. Every other member is an alias of one of the six. Aliases share a value, so code
''' cannot tell them apart. For example, MessageIncomplete, HeaderReceived and LenCheckOK are all 2,
''' so a Select Case listing two of them only ever takes the first branch. Likewise, ToString on 2
''' may give any of those names. Compare states by value, never by their written name.
''' </summary>
Public Enum KsMsgReceiveState

    NoData = 0
    Receiving = 1
    ReadyHeader = 2
    Ready = 3
    ReadyPlus = 4
    Exception = 99
    ''' <summary>
    ''' The callers name the states differently; these names stand for the same values.
    ''' </summary>
    NothingReceived = NoData
    NotInit = NoData
    NextToReceive = NoData
    cNoData = NoData
    MSGNOT_HANDLED = NoData
    HeaderIncomplete = Receiving
    Recieving = Receiving
    Reading = Receiving
    cHeaderReceiving = Receiving
    MSGNEEDS_PROCESSING = Receiving
    DataIncomplete = ReadyHeader
    LenCheckOK = ReadyHeader
    FirstHeaderReadReady = ReadyHeader
    HeaderReceived = ReadyHeader
    MessageIncomplete = ReadyHeader
    ReceivingMsgIncomplete = ReadyHeader
    LastRecPacket = ReadyHeader
    cContentReceiving = ReadyHeader
    MSGPROCESSED_REGARDED = ReadyHeader
    Complete = Ready
    Completed = Ready
    CompleteMessageReceived = Ready
    ReceiveCompleted = Ready
    MessageComplete = Ready
    ReceivedCompletly = Ready
    Finished = Ready
    DataComplete = Ready
    MsgCompleteNoData = Ready
    ContentCorrect = Ready
    cTransportCompleted = Ready
    MSGCOMPLETE_ACCEPTED = Ready
    CompletedWithHash = ReadyPlus
    ReceiveCompletedLenError = ReadyPlus
    FaultySize = ReadyPlus
    DataCompleteHasUnReqData = ReadyPlus
    MsgHeaderCompleteWithData = ReadyPlus
    ContentTooLong = ReadyPlus
    cMsgLenLimitPreEx = ReadyPlus
    [Error] = Exception
    Corrupt = Exception
    CorruptData = Exception
    FatalClientError = Exception
    ExceptionByReceive = Exception
    DecodeError = Exception
    WrongDataFormat = Exception
    ReceivedDataNotValid = Exception
    ''' <summary>Set by the callers themselves, never returned by AddReceivedData.</summary>
    ReceivedConnClose = 95
    xUnknown = 96
    SocketError = 97
    cBrokenSim = 98

End Enum
