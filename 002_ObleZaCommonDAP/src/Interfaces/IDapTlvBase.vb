Namespace Interfaces

	''' <summary>
	''' Grundlegender TLV-Baustein des DAP-Standards
	''' </summary>
	Public Interface IDapTlvBase

		''' <summary>
		''' Tag-Nummer als Hex
		''' </summary>
		ReadOnly Property TAGdec As Integer

		''' <summary>
		''' Typ des Daten-Anteils als Hex
		''' </summary>
		ReadOnly Property DataType As Integer

		''' <summary>
		''' Länge des gesamten TLV-Elementes
		''' </summary>
		ReadOnly Property Length As Integer

		''' <summary>
		''' String form of the TLV element; the counterpart of ToTLV.
		''' </summary>
		Function FromTLV(ByVal Data As String) As Boolean

		Function ToTLV() As String

	End Interface
End Namespace
