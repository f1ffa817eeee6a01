' Log entry contract that produces one text line, with a prefix flag and a write-only UTC switch.
Imports Microsoft.VisualBasic
Imports System

Namespace Logging
Public Interface IKsLogEntry
    Function GetDataLine() As String
    ReadOnly Property ContainsPreFix() As Boolean
    WriteOnly Property UseUTC() As Boolean
End Interface
End Namespace
