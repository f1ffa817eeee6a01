Namespace TlvBinary
	''' <summary>
	''' Grundwerte der binären TLV-Protokollierung: die Tag-IDs der Protokolleinträge
	''' </summary>
	''' <remarks>
	''' Trace/Exception/Item entsprechen den Tags, die AppLogTraceEntry (&amp;HFE01), AppLogExceptEntry (&amp;HFE02)
	''' und AppLogEntry (&amp;HFE03) setzen; die Kategorie- und Level-Tags folgen darauf.
	''' </remarks>
	Public Class KsTlvBinBasics
		Public Const KsTagIdLogTrace As Integer = &HFE01
		Public Const KsTagIdLogException As Integer = &HFE02
		Public Const KsTagIdLogItem As Integer = &HFE03
		Public Const KsTagIdLogAppCategory As Integer = &HFE04
		Public Const KsTagIdLogAppLevel As Integer = &HFE05
		Public Const KsTagIdLogSystemCategory As Integer = &HFE06
		Public Const KsTagIdLogSystemLevel As Integer = &HFE07
	End Class
End Namespace
