' Contract for objects that convert to and from a transport string and report a data-type string
' and a numeric tag.
Option Explicit On
Option Strict On

Namespace Interfaces
    Public Interface IQuavitoTTLVHandler
        Function MakeTransportData() As String

        Function LoadFromTranspData(ByVal Data As String) As Boolean

        ReadOnly Property DexDataType() As String

        ReadOnly Property TagNumeric() As Integer
    End Interface
End Namespace
