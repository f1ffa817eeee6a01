' Field value codes; from Byte = 2 onward they number implicitly (ByteArray is 3, Object is 16),
' so they do not match the BinData type codes.
Imports ObleZa.Common20.Data

Namespace Data
Public Enum KsDataFieldValueType
    UnknownOrEmpty = 0
    [Boolean] = 1
    [Byte] = 2
    ByteArray
    [SByte]
    [Int16]
    [UInt16]
    [Int32]
    [UInt32]
    [Int64]
    [Uint64]
    [Single]
    [Double]
    [Decimal]
    [DateTime]
    [String]
    [Object]
End Enum
End Namespace
