Option Explicit On
Option Infer Off

Imports System.IO

Namespace TlvBinary.Logging

	''' <summary>
	''' Interface für Flexible Item-Reader für TLV-Log-Streamreader
	''' </summary>
	Public Interface ITlvBinLogEntryExtender

		''' <summary>
		''' LogReader passes a FileStream, so the FileStream overload is the one it calls. Returning
		''' Nothing makes LogReader skip that record.
		''' </summary>
		Function GetExtItem(ByVal Data() As Byte, ByVal Info As KsTlvBinInfoEx) As LogBasic
		Function GetExtItem(ByVal Data As Stream, ByVal Info As KsTlvBinInfoEx) As LogBasic
		Function GetExtItem(ByVal Data As MemoryStream, ByVal Info As KsTlvBinInfoEx) As LogBasic
		Function GetExtItem(ByVal Data As FileStream, ByVal Info As KsTlvBinInfoEx) As LogBasic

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
