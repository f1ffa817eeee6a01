Option Explicit On
Option Infer Off

Namespace Interfaces
	''' <summary>
	''' Entry-Typen für Log-Items
	''' </summary>
	Public Enum KsDAPLogEntryType
		''' <summary>
		''' Normaler Logeintrag
		''' </summary>
		LogEntry

		''' <summary>
		''' Traceeintrag
		''' </summary>
		TraceEntry

		''' <summary>
		''' Fehlereinträge
		''' </summary>
		ErrorEntry

		''' <summary>
		''' Meldungen - "Text"
		''' </summary>
		MsgEntry

		''' <summary>
		''' Userdefinierter Log-Typ
		''' </summary>
		UserDefEntry = 99
	End Enum
End Namespace
