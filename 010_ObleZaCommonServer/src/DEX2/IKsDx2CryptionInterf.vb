' Declares a staged cipher contract. Data goes in as a string, optionally Base64, or as bytes.
' DataEncode or DataDecode then runs with the Key property or with a key passed in, and the result
' comes back through ByRef parameters. Each step returns a Boolean for success. GetCodeChkData
' makes a check string from clear data, and ChkData takes clear data together with such a string.
Namespace DEX2

    Public Interface IKsDx2CryptionInterf

        Property Key() As String

        Sub Clear(ByVal Enc As Boolean, ByVal Dec As Boolean)

        Function AddDataToEncode(ByVal Data As String, ByVal AsBase64 As Boolean) As Boolean
        Function AddDataToEncode(ByVal Data() As Byte) As Boolean
        Function AddDataToDecode(ByVal Data As String, ByVal AsBase64 As Boolean) As Boolean
        Function AddDataToDecode(ByVal Data() As Byte) As Boolean

        Function DataEncode() As Boolean
        Function DataEncode(ByVal Key As String) As Boolean
        Function DataDecode() As Boolean
        Function DataDecode(ByVal Key As String) As Boolean

        Function GetDecodedData(ByRef Data As String, ByVal AsBase64 As Boolean) As Boolean
        Function GetDecodedData(ByRef Data() As Byte) As Boolean
        Function GetEncodedData(ByRef Data As String, ByVal AsBase64 As Boolean) As Boolean
        Function GetEncodedData(ByRef Data() As Byte) As Boolean

        Function GetCodeChkData(ByVal ClearData As String) As String
        Function GetCodeChkData(ByVal ClearData() As Byte) As String
        Function ChkData(ByVal ClearData As String, ByVal CheckData As String) As Boolean
        Function ChkData(ByVal ClearData() As Byte, ByVal CheckData As String) As Boolean

    End Interface

End Namespace
