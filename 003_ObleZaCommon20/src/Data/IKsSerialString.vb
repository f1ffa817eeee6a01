' String round trip with an optional Base64 form; the plain ToSerialString overload gives no
' success flag, unlike the overload with a ByRef IsOk.
Namespace Data
Public Interface IKsSerialString
    Function ToSerialString() As String
    Function ToSerialString(ByVal AsBase64 As Boolean, ByRef IsOk As Boolean) As String
    Function FromSerialString(ByVal SerialData As String) As Boolean
    Function FromSerialString(ByVal SerialData As String, ByVal AsBase64 As Boolean) As Boolean
End Interface
End Namespace
