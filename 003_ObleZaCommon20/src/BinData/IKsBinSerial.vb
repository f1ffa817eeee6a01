' Contract for types that serialise to a stream or a new byte array, rebuild from a stream or from
' a buffer at an offset, and report two lengths.
Imports System.IO

Namespace BinData
Public Interface IKsBinSerial

#Region " Interface Methodes and Properties "
    Function GetBytes(ByRef Stream As Stream) As Boolean
    Function GetBytes() As Byte()
    Function FromBytes(ByRef Stream As Stream) As Boolean
    Function FromBytes(ByRef Buffer As Byte(), ByVal Offset As Integer) As Boolean
#End Region

    Overloads Function GetTotalLen() As Integer
    Overloads Function GetPayLoadLen() As Integer

End Interface
End Namespace
