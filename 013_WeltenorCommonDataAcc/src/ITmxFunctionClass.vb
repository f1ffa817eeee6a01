' Standard contract for function classes. Each dependency, namely the common log, exception log,
' Weltenor connection, event bubbler and database connections, is handed over through a write-only
' property paired with Needs and Has Boolean properties. Errors and program responses are read
' back through LastException and ProgRespStruct.
#Region " Options "
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports Weltenor.Common.Exceptions
Imports Weltenor.Common.Interfaces
Imports Weltenor.Common.DataAcc.General
Imports ObleZa.Common.DAP.TlvBinary.Logging
Imports Weltenor.Common.Interfaces.BaseServer
#End Region


#Region " 'Standard'-Funktionen und Eigenschaften als Interface "
''' <summary>
''' Implementiert einen Satz standardisierter Funktionen und Eigenschaften in den Funktionsklassen
''' </summary>
#End Region
<TmxCodeInfo("Max Mustermann", "2009-11-24", "0.2.0", _
LastChangeDesc:="DbConnection in Dictionary um gewandelt, um mehrere Verbindungen implementieren zu können.")> _
Public Interface ITmxFunctionClass


#Region " Common-Log (Event-Protokoll) "
    ''' <summary>
    ''' Because the setter is write-only, an implementer never hands the injected log back; only the
    ''' Boolean properties below reveal anything about it.
    ''' </summary>
    WriteOnly Property CommonLog() As LogMashine

    ReadOnly Property NeedsCommonLog() As Boolean

    ReadOnly Property HasCommonLog() As Boolean
#End Region

#Region " Exception-Log (Fehler-Protokoll) "
    WriteOnly Property ExceptLog() As LogMashine

    ReadOnly Property NeedsExceptLog() As Boolean

    ReadOnly Property HasExceptLog() As Boolean
#End Region

#Region " WeltenorConnection "
    WriteOnly Property TmxDbConn() As TmxDataConnection

    ReadOnly Property NeedsTmxDbConn() As Boolean

    ReadOnly Property HasTmxDbConn() As Boolean
#End Region

#Region " Event-Bubbler "
    WriteOnly Property EventBubbler() As TmxBaseEventBlubbler

    ReadOnly Property NeedsEventBubbler() As Boolean

    ReadOnly Property HasEventBubbler() As Boolean
#End Region


#Region " Datenbank-Verbindung "
    ''' <summary>
    ''' Values are typed Object, so each connection stored under its string key must be cast to its
    ''' concrete type before use.
    ''' </summary>
    WriteOnly Property DataBaseConnection() As Dictionary(Of String, Object)

    ReadOnly Property NeedsDbConnection() As Boolean

    ReadOnly Property HasDbConnection() As Boolean
#End Region


#Region " Exceptions "
    ''' <summary>
    ''' Typed as TmxBaseException, which is narrower than the plain Exception that ITmxDataAcc
    ''' exposes.
    ''' </summary>
    ReadOnly Property LastException() As TmxBaseException
#End Region

#Region " Programm-Message "
    ReadOnly Property ProgRespStruct() As TmxResponseStrct
#End Region


End Interface
