Option Explicit On
Option Infer Off

Imports System.IO

Namespace TlvBinary

	''' <summary>
	''' Interface für Flexible Item-Reader für TLV-Streamreader
	''' </summary>
	Public Interface ITlvBinTlvExtender

		''' <summary>
		''' The overload is chosen by the argument's compile-time type. ReadExtendedTLV always
		''' reaches the Stream overload, so all four should give the same result for the same
		''' record.
		''' </summary>
		Function GetExtItem(ByVal Data() As Byte, ByVal Info As KsTlvBinInfoEx) As KsTlvBinBase
		Function GetExtItem(ByVal Data As Stream, ByVal Info As KsTlvBinInfoEx) As KsTlvBinBase
		Function GetExtItem(ByVal Data As MemoryStream, ByVal Info As KsTlvBinInfoEx) As KsTlvBinBase
		Function GetExtItem(ByVal Data As FileStream, ByVal Info As KsTlvBinInfoEx) As KsTlvBinBase

		''' <summary>
		''' Flag, ob das Ding geklapped hat
		''' </summary>
		ReadOnly Property IsResultOK As Boolean

		''' <summary>
		''' hier kann die Fehlererzeugende Exception abgeholt werden
		''' </summary>
		ReadOnly Property LastException As Exception

	End Interface


End Namespace
