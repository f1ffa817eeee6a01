' Container payload format codes; Unknown is -1, so 0 means flat text.
Namespace Transport
Public Enum KsDtaTrnspContFormat
    Unknown = -1
    TextFlat = 0
    TextJSON = 1
    [KsBinary] = 2
End Enum
End Namespace
