Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.Interfaces

Namespace Interfaces


    ''' <summary>
    ''' Returns only a success flag, so the implementer fills its own members from the reader.
    ''' </summary>
    Public Interface ITmxDbReader

        Function FromDataReader(ByVal Reader As SqlClient.SqlDataReader) As Boolean

    End Interface

    '''<summary>
    ''' Dieses Interfaces verpflichtet alle UC's, welche Datenzugriffe aufweisen, 
    ''' die einer Datenzugriffsüberwachung unterzogen werden sollen, die hier festgelegten Ereignisse 
    ''' und Eigenschaften zu implementieren
    ''' 1. Von welcher UC wurden die Daten angefordert
    ''' 2. Eigenschaft für den SessionID (zur eindeutigen Erkunng der Verbindung via DAP-Client/-Server)
    ''' 3. Die zu übertragenden Daten
    ''' </summary>
    ''' <remarks></remarks>
    <TmxCodeInfo("Max Mustermann", "2009-12-28", "0.1.0", _
    LastChangeDesc:="")> _
    Public Interface ITmxDtaAccUcInterf
        Inherits Weltenor.Common.Interfaces.IQuavitoUiControl

        ''' <summary>
        ''' Der Event, welcher von der UC zum Weiterleiten der Datenzugriffsinformationen ausgelöst wird
        ''' </summary>
        Event TmxDataAccessEvent As TmxDtaAccUcDataEventHandler

        ''' <summary>
        ''' All four members are write-only. The hosting code pushes the logs, the session ID and
        ''' the connection into the control, and none of them can be queried back through this
        ''' interface.
        ''' </summary>
        WriteOnly Property CommonLog() As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine

        WriteOnly Property ExecptionLog() As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine

        WriteOnly Property SessionID() As String

        WriteOnly Property DataConn() As TmxDataConnection

    End Interface

    ''' <param name="sender">Alls Parameter wird die UC selbst übertragen, welche für die Datenübertragung angefragt wird</param>
    ''' <param name="e">Ein umfangreiches Argument, welches alle benötigten Informationen enthält</param>
    Public Delegate Sub TmxDtaAccUcDataEventHandler(ByVal sender As Object, ByRef e As TmxDtaAccUCDataEventArgs)


End Namespace
