' Pluggable hash and encryption callbacks for transport containers; both report algorithm names as
' strings, and the Encrypt flag chooses the crypt direction.
Imports ObleZa.Common20.Data
Imports System
Imports System.IO
Imports ObleZa.Common20.FileHandling
Namespace Transport
Public Delegate Function KsDataTrnspContHashHandleDelegate(ByVal Inp As Stream, ByRef Hash As String, ByRef HashType As String) As Boolean
Public Delegate Function KsDataTrnspContCryptHandleDelegate(ByVal Key As String, ByVal Inp() As Byte, ByRef Out() As Byte, ByRef Hash As String, ByRef CryptType As String, ByVal Encrypt As Boolean) As Boolean
End Namespace
