''' <summary>
''' Receive progress of one message. Exception = 99 stands apart from the ordered states.
''' </summary>
Public Enum KsMsgReceiveState

    NoData = 0
    Receiving = 1
    ReadyHeader = 2
    Ready = 3
    ReadyPlus = 4
    Exception = 99

End Enum
