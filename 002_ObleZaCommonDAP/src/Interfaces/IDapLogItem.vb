' Exposes a log entry's read-only timestamp, entry type, tag, level and message, plus a settable
' EntryIsWritten flag.
Namespace Interfaces
    ''' <summary>
    ''' Basis-Interface für Standard-basierte Log-Einträge.
    ''' </summary>
    Public Interface IDapLogItem

        ReadOnly Property [Date] As DateTime
        ReadOnly Property EntryType As KsDAPLogEntryType
        ReadOnly Property DapTAG As Integer
        ReadOnly Property LogLevel As Integer
        ReadOnly Property Message As String

        Property EntryIsWritten As Boolean

    End Interface
End Namespace
