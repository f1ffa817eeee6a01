''' <summary>
''' Two enumerations classify JSON node kinds and value kinds, with Unknown as zero.
''' </summary>
Public Enum KsJsnType
    Unknown = 0

    [Object]
    Array
    Element
    Value
End Enum
Public Enum KsJsnValueTypes
    Unknown = 0

    [Null]
    [Boolean]
    Number
    [String]
End Enum
