Option Explicit On
Option Strict Off

Imports ObleZa.Common.DAP.DapBinary
Imports ObleZa.Common.DAP.DapBinary.Client
Imports ObleZa.Common.DAP.DapBinary.Server

Imports Weltenor.Common.Interfaces


Namespace Interfaces

    ''' <summary>
    ''' Wird zwischen User Control und DataAcc hin- und hergereicht
    ''' </summary>
    ''' <history>
    '''   2009-08-18:
    '''      Anpassung auf Funktion-/Requested Data nach Rewrite der Daba.Client/Server Klassen
    ''' </history>
    ''' 
    <Serializable(), QuavitoCodeInfo("Jan Beispiel", "2009-12-28", "0.1.0", LastChangeDesc:="")> _
    Public Class QuavitoDtaAccUCDataEventArgs : Inherits EventArgs
        Private Dim _DbAccFct As cFunction
        Private Dim _ReqAction As QuavitoUiCtrlActions = QuavitoUiCtrlActions.NoAction

        Private Dim _UcParentResult As QuavitoUiCtrlParentAnswer
        Private Dim _UcDataResult As SystemRequestedData

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal xDbAccFct As cFunction)
            MyBase.New()
            _DbAccFct = xDbAccFct
        End Sub

        Public Sub New(ByVal xReqAction As QuavitoUiCtrlActions, ByVal xDbAccFct As cFunction)
            MyBase.New()
            _DbAccFct = xDbAccFct
            _ReqAction = xReqAction
        End Sub

#Region "Properties"
        Public ReadOnly Property DbAccFct() As cFunction
            Get
                Return _DbAccFct
            End Get
        End Property

        ''' <summary>
        ''' Anwort (wenn möglich) des Parents bzw. Fernauskunft, welche Reaktion Sinnvoll ist (bzw. wurde durchgeführt)
        ''' </summary>
        Public Property UcParentResult() As QuavitoUiCtrlParentAnswer
            Get
                Return _UcParentResult
            End Get
            Set(ByVal value As QuavitoUiCtrlParentAnswer)
                _UcParentResult = value
            End Set
        End Property

        ''' <summary>
        ''' als SystemRequesteData aufgebrachte Daten, sofern sie aus einer Requesting angefallen sind
        ''' </summary>
        Public Property DataResult() As SystemRequestedData
            Get
                Return _UcDataResult
            End Get
            Set(ByVal value As SystemRequestedData)
                _UcDataResult = value
            End Set
        End Property

        ''' <summary>
        ''' benötigte Reaktion (gegenüber aktuell im Parent angezeigten Objekt/Reaktion)
        ''' </summary>
        ''' <history>
        '''     2007-10-23: Kein gesondertes Handling von ParNav mehr nötig wenn TabPages für jeden Tree vorhanden sind
        '''     2009-12-28: geklont aus QuavitoBase01, deshalb im Namespace angepaßt
        ''' </history>
        Public ReadOnly Property UcReqAction() As QuavitoUiCtrlActions
            Get
                Return _ReqAction
            End Get
        End Property

#End Region
    End Class
End Namespace
