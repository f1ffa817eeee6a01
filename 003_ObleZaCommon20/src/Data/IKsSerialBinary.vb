' Byte-array round trip: ToSerialData fills a ByRef array and FromSerialData reads one back.
Imports System

Namespace Data
Public Interface IKsSerialBinary
    Function ToSerialData(ByRef SerData() As Byte) As Boolean
    Function FromSerialData(ByVal SerData() As Byte) As Boolean
End Interface
End Namespace
