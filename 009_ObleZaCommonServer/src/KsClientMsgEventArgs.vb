Imports ObleZa.Common.Server.DEX

''' <summary>
''' Carries an incoming DEX response, request or both; whichever is not passed stays Nothing.
''' Handlers can hand a result back through ReturnCode and ReturnResponse.
''' </summary>
Public Class KsDexClntIncomeDataEventArgs
    Inherits EventArgs

    Private _Resp As KsDexResponse = Nothing
    Private _Reqst As KsDexRequest = Nothing
    Private _RetResp As KsDexResponse = Nothing
    ''' <summary>
    ''' It stays 0 unless a handler sets it.
    ''' </summary>
    Private _RetCode As Integer

    Public Sub New(ByVal Resp As KsDexResponse)
        MyBase.New()
        _Resp = Resp
    End Sub

    Public Sub New(ByVal Reqst As KsDexRequest)
        MyBase.New()
        _Reqst = Reqst
    End Sub
    Public Sub New(ByVal Resp As KsDexResponse, ByVal Reqst As KsDexRequest)
        MyBase.New()
        _Resp = Resp
        _Reqst = Reqst
    End Sub

    Public ReadOnly Property Response() As KsDexResponse
        Get
            Return _Resp
        End Get
    End Property

    Public ReadOnly Property Request() As KsDexRequest
        Get
            Return _Reqst
        End Get
    End Property

    Public Property ReturnCode() As Integer
        Get
            Return _RetCode
        End Get
        Set(ByVal value As Integer)
            _RetCode = value
        End Set
    End Property
    Public Property ReturnResponse() As KsDexResponse
        Get
            Return _RetResp
        End Get
        Set(ByVal value As KsDexResponse)
            _RetResp = value
        End Set
    End Property
End Class

''' <summary>
''' Carries progress values. State stays CountDown when a constructor takes no xState. CurVal comes
''' before StartVal in every constructor; KsHttpClient passes the elapsed seconds first and the
''' timeout second.
''' </summary>
Public Class KsSvrClientProgressEventArgs
    Inherits EventArgs

    Private _State As KsSvrClientProgressArgsStates = KsSvrClientProgressArgsStates.CountDown
    Private _StartVal As Integer = 0
    Private _CurVal As Integer = 0
    Private _Factor As Integer = 1
    Private _Message As String = String.Empty
    Private _Abort As Boolean = False

    Public Enum KsSvrClientProgressArgsStates
        CountDown
        Aborted
        Ready
        Failed
        ProgressCount
    End Enum

    ''' <summary>
    ''' Ein Progress Event bzw. der Wert eines solchen wird übergeben.
    ''' </summary>
    ''' <param name="CurVal">Der aktuelle Wert</param>
    ''' <param name="StartVal">Der zum Beginn vorhandene Wert (nur bei Countdown als Endwert gültig)</param>
    Public Sub New(ByVal CurVal As Integer, ByVal StartVal As Integer)
        MyBase.New()
        _StartVal = StartVal
        _CurVal = CurVal
    End Sub
    ''' <summary>
    ''' Ein Progress Event bzw. der Wert eines solchen wird übergeben.
    ''' </summary>
    ''' <param name="xState">Der aktuelle Status</param>
    ''' <param name="CurVal">Der aktuelle Wert</param>
    ''' <param name="StartVal">Der zum Beginn vorhandene Wert (nur bei Countdown als Endwert gültig)</param>
    Public Sub New(ByVal xState As KsSvrClientProgressArgsStates, ByVal CurVal As Integer, ByVal StartVal As Integer)
        MyBase.New()
        _State = xState
        _StartVal = StartVal
        _CurVal = CurVal
    End Sub
    ''' <summary>
    ''' Ein Progress Event bzw. der Wert eines solchen wird übergeben.
    ''' </summary>
    ''' <param name="xState">Der aktuelle Status</param>
    ''' <param name="CurVal">Der aktuelle Wert</param>
    ''' <param name="StartVal">Der zum Beginn vorhandene Wert (nur bei Countdown als Endwert gültig)</param>
    ''' <param name="Msg">Eine Nachricht anführen</param>
    Public Sub New(ByVal xState As KsSvrClientProgressArgsStates, ByVal CurVal As Integer, ByVal StartVal As Integer, ByVal Msg As String)
        MyBase.New()
        _State = xState
        _StartVal = StartVal
        _CurVal = CurVal
        ' A Nothing message becomes an empty string, so Message never returns Nothing.
        _Message = String.Empty & Msg
    End Sub

    ''' <summary>
    ''' Ein Progress Event bzw. der Wert eines solchen wird übergeben.
    ''' </summary>
    ''' <param name="CurVal">Der aktuelle Wert</param>
    ''' <param name="StartVal">Der zum Beginn vorhandene Wert (nur bei Countdown als Endwert gültig)</param>
    ''' <param name="Factor">Ein Multiplikationsfaktor</param>
    Public Sub New(ByVal CurVal As Integer, ByVal StartVal As Integer, ByVal Factor As Integer)
        MyBase.New()
        _StartVal = StartVal
        _CurVal = CurVal
        FctMultiply = Factor
    End Sub
    ''' <summary>
    ''' Ein Progress Event bzw. der Wert eines solchen wird übergeben.
    ''' </summary>
    ''' <param name="xState">Der aktuelle Status</param>
    ''' <param name="CurVal">Der aktuelle Wert</param>
    ''' <param name="StartVal">Der zum Beginn vorhandene Wert (nur bei Countdown als Endwert gültig)</param>
    ''' <param name="Factor">Ein Multiplikationsfaktor</param>
    Public Sub New(ByVal xState As KsSvrClientProgressArgsStates, ByVal CurVal As Integer, ByVal StartVal As Integer, ByVal Factor As Integer)
        MyBase.New()
        _State = xState
        _StartVal = StartVal
        _CurVal = CurVal
        FctMultiply = Factor
    End Sub
    ''' <summary>
    ''' Ein Progress Event bzw. der Wert eines solchen wird übergeben.
    ''' </summary>
    ''' <param name="xState">Der aktuelle Status</param>
    ''' <param name="CurVal">Der aktuelle Wert</param>
    ''' <param name="StartVal">Der zum Beginn vorhandene Wert (nur bei Countdown als Endwert gültig)</param>
    ''' <param name="Msg">Eine Nachricht anführen</param>
    ''' <param name="Factor">Ein Multiplikationsfaktor</param>
    Public Sub New(ByVal xState As KsSvrClientProgressArgsStates, ByVal CurVal As Integer, ByVal StartVal As Integer, ByVal Msg As String, ByVal Factor As Integer)
        MyBase.New()
        _State = xState
        _StartVal = StartVal
        _CurVal = CurVal
        _Message = String.Empty & Msg
        FctMultiply = Factor
    End Sub

    Public ReadOnly Property Factor() As Integer
        Get
            Return _Factor
        End Get
    End Property

    Public ReadOnly Property State() As KsSvrClientProgressArgsStates
        Get
            Return _State
        End Get
    End Property

    Public ReadOnly Property CurrentValue() As Integer
        Get
            Return _CurVal
        End Get
    End Property

    Public ReadOnly Property StartValue() As Integer
        Get
            Return _StartVal
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property

    ''' <summary>
    ''' The only member handlers can write; this class just stores it.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Return _Abort
        End Get
        Set(ByVal value As Boolean)
            _Abort = value
        End Set
    End Property

    ''' <summary>
    ''' All Factor assignments pass through here, so Factor is always at least 1. For example, 0 or
    ''' -5 becomes 1.
    ''' </summary>
    Private WriteOnly Property FctMultiply() As Integer
        Set(ByVal value As Integer)
            If value < 1 Then value = 1
            _Factor = value
        End Set
    End Property
End Class

''' <summary>
''' UsedItems tells which fields a constructor filled. The rest keep their defaults: Unknown, False
''' or an empty string.
''' </summary>
Public Class KsSvrClientConnStateChangeEventArgs
    Inherits EventArgs

    Private _MainConnState As KsSvrCltCnnStates = KsSvrCltCnnStates.Unknown
    Private _BrdCstCnnState As KsSvrCltCnnStates = KsSvrCltCnnStates.Unknown
    Private _UsrLogIn As Boolean = False
    Private _UserID As String = String.Empty
    Private _UsedItems As KsSvrClientConnStatEvtUsedItems = KsSvrClientConnStatEvtUsedItems.NoItems

    ''' <summary>
    ''' These are bit flags: UserComplete is 12 = UserLogIn 4 + UserID 8, and StatesBoth is 3 =
    ''' MainState 1 + BroadCastState 2. AllItems is -1, so every bit is set and any flag test
    ''' matches.
    ''' </summary>
    <Flags()> _
    Public Enum KsSvrClientConnStatEvtUsedItems
        NoItems = 0
        MainState = 1
        BroadCastState = 2
        UserLogIn = 4
        UserID = 8
        UserComplete = 12
        StatesBoth = 3
        AllItems = -1
    End Enum

    Public Enum KsSvrCltCnnStates
        Unknown
        Connected
        Disconnected
        Receiving
        Sending
    End Enum

    ''' <summary>
    ''' IsMainCnnState decides which state field receives ConnState; the other stays Unknown.
    ''' </summary>
    Public Sub New(ByVal ConnState As KsSvrCltCnnStates, ByVal IsMainCnnState As Boolean)
        MyBase.New()
        If IsMainCnnState Then
            _MainConnState = ConnState
            _UsedItems = KsSvrClientConnStatEvtUsedItems.MainState
        Else
            _BrdCstCnnState = ConnState
            _UsedItems = KsSvrClientConnStatEvtUsedItems.BroadCastState
        End If
    End Sub
    Public Sub New(ByVal MainCnnState As KsSvrCltCnnStates, ByVal BrdCstCnnState As KsSvrCltCnnStates)
        MyBase.New()
        _MainConnState = MainCnnState
        _BrdCstCnnState = BrdCstCnnState
        _UsedItems = KsSvrClientConnStatEvtUsedItems.StatesBoth
    End Sub
    Public Sub New(ByVal UsrLogIn As Boolean, ByVal UserID As String)
        MyBase.New()
        _UsrLogIn = UsrLogIn
        ' Concatenating with String.Empty turns Nothing into an empty string, so UserIDCurrent
        ' never returns Nothing.
        _UserID = String.Empty & UserID
        _UsedItems = KsSvrClientConnStatEvtUsedItems.UserComplete
    End Sub
    Public Sub New(ByVal UsrLogIn As Boolean)
        MyBase.New()
        _UsrLogIn = UsrLogIn
        _UsedItems = KsSvrClientConnStatEvtUsedItems.UserLogIn
    End Sub
    Public Sub New(ByVal UserID As String)
        MyBase.New()
        _UserID = String.Empty & UserID
        _UsedItems = KsSvrClientConnStatEvtUsedItems.UserID
    End Sub
    Public Sub New(ByVal MainCnnState As KsSvrCltCnnStates, ByVal BrdCstCnnState As KsSvrCltCnnStates, ByVal UsrLogIn As Boolean, ByVal UserID As String)
        MyBase.New()
        _MainConnState = MainCnnState
        _BrdCstCnnState = BrdCstCnnState
        _UsrLogIn = UsrLogIn
        _UserID = String.Empty & UserID
        ' Only this constructor sets every item.
        _UsedItems = KsSvrClientConnStatEvtUsedItems.AllItems
    End Sub

    Public ReadOnly Property MainConnState() As KsSvrCltCnnStates
        Get
            Return _MainConnState
        End Get
    End Property
    Public ReadOnly Property BroadCastConnState() As KsSvrCltCnnStates
        Get
            Return _BrdCstCnnState
        End Get
    End Property
    Public ReadOnly Property IsUserLogedIn() As Boolean
        Get
            Return _UsrLogIn
        End Get
    End Property
    Public ReadOnly Property UserIDCurrent() As String
        Get
            Return _UserID
        End Get
    End Property
    Public ReadOnly Property UsedItems() As KsSvrClientConnStatEvtUsedItems
        Get
            Return _UsedItems
        End Get
    End Property

End Class
