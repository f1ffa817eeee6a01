' Serialisation where the stream or array is set through a property first, and FromData or ToData
' is then called without arguments.
Imports System
Imports System.IO

Namespace Data
Public Interface IKsSerialBinary2
    Property DataStream() As Stream
    Property DataArray() As Byte()
    Function FromData() As Boolean
    Function ToData() As Boolean
End Interface
End Namespace
