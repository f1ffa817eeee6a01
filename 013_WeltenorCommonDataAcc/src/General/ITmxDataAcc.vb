' Data-access contract: a TmxDataConnection is assigned, ConnectToServer and Disconnect sit
' alongside IsConnected, and requests described by a cFunction are answered through
' GetSelectionList, DbRequest or DbRequestLB. Byte counters and the last broadcast and transmit
' records expose transfer state. Logs and an event bubbler are handed in through write-only
' properties, and progress, connection, message and exception events use the delegates declared in
' this namespace.
Imports Weltenor.Common.Interfaces
Imports Weltenor.Common.Interfaces.BaseServer
Imports ObleZa.Common.DAP.TlvBinary.Logging
Imports ObleZa.Common.DAP.DapBinary.Client

Namespace General

    <TmxCodeInfo("Max Mustermann", "2009-12-09", "0.8.8", _
    LastChangeDesc:="Disconnect hinzugefügt.")> _
    Public Interface ITmxDataAcc

        Property Connection() As TmxDataConnection

        Function ConnectToServer() As Boolean

        Function Disconnect() As Boolean

        ReadOnly Property IsConnected() As Boolean

        ReadOnly Property BytesSent() As Long

        ReadOnly Property BytesReceived() As Long

        ReadOnly Property LastBroadcast() As TmxDataTransmitInfo

        ReadOnly Property LastTransmit() As TmxDataTransmitInfo

        ''' <summary>
        ''' The caller fixes the result type for each request, while DbRequestLB returns Object, so
        ''' its callers must cast the result.
        ''' </summary>
        Function GetSelectionList(Of ListType)(ByVal fctSpec As cFunction) As ListType

        Function DbRequest(Of ResultType)(ByVal fctSpec As cFunction) As ResultType

        Function DbRequestLB(ByVal fctSpec As cFunction) As Object

        ReadOnly Property LastException() As Exception

        WriteOnly Property CommonLog() As LogMashine

        ReadOnly Property HasCommonLog() As Boolean

        WriteOnly Property ExceptLog() As LogMashine

        ReadOnly Property HasExceptLog() As Boolean

        WriteOnly Property EventBubbler() As TmxBaseEventBlubbler

        Event Progress As TmxDataAccProgressEventHandler

        Event ConnStateChange As TmxDataAccConnStateChangeEventHandler

        Event Message As TmxDataAccMessageEventHandler

        Event UserActionMessage As TmxDataAccMsgBoxEventHandler

        Event ExecptionOccurred As TmxDataAccEcceptionEventHandler

    End Interface

End Namespace
