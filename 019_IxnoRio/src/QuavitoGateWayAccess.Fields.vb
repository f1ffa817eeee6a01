Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc

''' <summary>
''' The gateway's own state, which its halves set and read, and the names and forms in which the Quavito
''' halves call helpers of the Tmx half and of the base class.
''' </summary>
Partial Friend Class QuavitoGateWayAccess

    ''' <summary>Sub folder of the temp folder where the progress handler (012) leaves downloaded data.</summary>
    Private Const cTmpSubDir As String = "QuavitoData\"

    ''' <summary>Shows server and connection messages automatically; frmHpt switches it on after the log-in.</summary>
    Private _ShowMsgBox As Boolean = False
    Private _DallavelConn As Weltenor.Comm.DALLAVEL.TmxDallavel
    Private _ResultDataType As String = String.Empty
    Private _WorkYear As Integer
    Private _CltID As String = String.Empty
    Private _WorkComp As String = String.Empty
    ''' <summary>The program as it names itself to the server (WorkProg, DataProg).</summary>
    Private _WorkProg As String = GblAppSetting.MyVers
    Private _BaseDir As String = GblAppSetting.AppPath
    Private _OwnerForm As System.Windows.Forms.Form
    Private _OwnerControl As System.Windows.Forms.Control
    Private _RightHndlr As Weltenor.Common.DataAcc.DataExchange.TmxRightHandlerCompUser
    Private _TarifInfo As String = String.Empty
    Private _BlaBaseDataDict As New Dictionary(Of Integer, QuavitoBlaBaseData)

    ''' <summary>The action text (or, with True, the end of the access) as QuavitoGateWayAccess.ShiftExports.vb reports it.</summary>
    Private Overloads Sub RaiseEvent_Action(ByVal Sender As Object, ByVal Action As String)
        RaiseEvent_Action(Sender, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(Action))
    End Sub

    Private Overloads Sub RaiseEvent_Action(ByVal Sender As Object, ByVal Finished As Boolean)
        RaiseEvent_Action(Sender, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(Finished))
    End Sub

    Private Function ShowQuavitoMsg(ByVal Data As String) As Boolean
        Return ShowTmxMsg(Data)
    End Function

    Private Function GetDbResQuavitoTlv(ByVal DataB64 As String) As TmxDbAccResult
        Return GetDbResTmxTlv(DataB64)
    End Function

End Class
