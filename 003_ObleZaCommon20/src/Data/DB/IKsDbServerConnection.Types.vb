' Declares a counter callback taking an ID plus add, remove and connect flags, registered per key
' on connections, and an enum of provider kinds.
Imports System
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports ObleZa.Common20.Globalisation
Imports ObleZa.Common20.Logging.Server

Namespace Data.DB
Public Delegate Sub KsDbServerCounterDelegate(ByVal ID As String, ByVal Add As Boolean, ByVal Remove As Boolean, ByVal IsConnect As Boolean)
Public Enum KsDbConnType
    NoConn = 0
    SqlServer = 1
    OleDB = 2
    Odbc = 3
    Oracle = 4
    MySql = 5
    ''' <summary>
    ''' Other and Unknown are set apart at 98 and 99, so the provider codes are not contiguous.
    ''' </summary>
    Other = 98
    Unknown = 99
End Enum
End Namespace
