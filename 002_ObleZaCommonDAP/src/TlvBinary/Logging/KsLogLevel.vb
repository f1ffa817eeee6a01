Option Explicit On
Option Infer Off

Namespace TlvBinary.Logging

	''' <summary>
	''' Generische Log-Levels als Basis..<para/>
	''' ... wird wohl nicht mehr ordendlich osdern differnzierter nach typ arbeiten
	''' </summary>
	Public Enum KsGenLogLevel

		''' <summary>
		''' kein log
		''' </summary>
		None

		''' <summary>
		''' logge ALLES 
		''' </summary>
		All

		''' <summary>
		''' loge jeden "fast-alltäglichen" Eintrag
		''' </summary>
		NearlyAll

		''' <summary>
		''' loge "fast wichtige" + all Eigenen Einträge
		''' </summary>
		MostlyAll

		''' <summary>
		''' loge sehr oft Details
		''' </summary>
		ExtremlyDetailed

		''' <summary>
		''' loge oft Details
		''' </summary>
		VeryDetailed

		''' <summary>
		''' logge viele Einträge
		''' </summary>
		MoreDetailed

		''' <summary>
		''' logge "wichtige" Einträge
		''' </summary>
		Detailed

		''' <summary>
		''' logge nur wichtige Einträge
		''' </summary>
		Important

		''' <summary>
		''' logge nur sehr wichtige Einträge
		''' </summary>
		VeryImportant

		''' <summary>
		''' logge nur extreme Einträge
		''' </summary>
		OnlyVeryImportant
	End Enum

	''' <summary>
	''' Log-Levels
	''' </summary>
	Public Enum KsLogLevel

		''' <summary>
		''' kein log
		''' </summary>
		None = 0

		''' <summary>
		''' logge ALLES
		''' </summary>
		All = 1

		''' <summary>
		''' logge detaillierte Trace-Einträge
		''' </summary>
		TraceDetailed = 2

		''' <summary>
		''' logge Trace-Einträge
		''' </summary>
		Trace = 3

		''' <summary>
		''' logge Benutzer-Einträge und Aktivitäten
		''' </summary>
		UserLogAndActivity = 4

		''' <summary>
		''' logge normale Einträge
		''' </summary>
		Normal = 5

		''' <summary>
		''' logge Infos
		''' </summary>
		Infos = 6

		''' <summary>
		''' logge Benutzer-Einträge
		''' </summary>
		UserLog = 7

		''' <summary>
		''' logge Warnungen
		''' </summary>
		Warnings = 8

		''' <summary>
		''' logge schwere Warnungen
		''' </summary>
		WaringsHeavy = 9

		''' <summary>
		''' logge nur Fehler
		''' </summary>
		Errors = 10

		''' <summary>Meldung der Stufe 0 (None) bzw. 10 (Errors), wie die Aufrufer sie nennen</summary>
		mess00 = 0
		mess10 = 10
	End Enum

End Namespace
