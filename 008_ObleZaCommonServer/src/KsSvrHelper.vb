' Holds shared server constants, the tuning parameters of a server connection, and the argument
' types its events carry. GblValues holds the integer codes 0, 1 and -1 and banner strings that
' append the four-part version of the assembly containing GblValues. KsSvrConnParams is a value
' type whose properties clamp their input or substitute defaults, so an all-default instance still
' yields usable values from some getters. KsSvrConnEventArgs carries a message with trace level,
' event type and creation time. KsSvrRemoveAddHandlerEventArgs wraps one of three connection or
' channel objects together with a flag. In both, ReturnCode is the only member that can change
' after construction.
Option Explicit On
Option Strict On

Imports ObleZa.Common.Server.DEX

Partial Friend Class GblValues

    Friend Const WRK_REQ_EVT_HNDL_OK As Integer = 0
    Friend Const WRK_REQ_EVT_HNDL_ERR As Integer = 1
    Friend Const WRK_REQ_EVT_HNDL_CLOSECONN As Integer = -1
    Friend Const CHK_WD_DATA As String = "{3240C20D-8A1D-4302-902A-ED4EE79E5218}"
    ''' <summary>
    ''' Evaluated once, when GblValues is first used. ToString(4) gives all four version parts, e.g.
    ''' 1.2.3.4. A temporary GblValues instance is created only to reach its type and so its
    ''' assembly, which means all five strings carry the same version.
    ''' </summary>
    Friend Shared ReadOnly ServerVersHTTP As String = "EXAMPLECO HTTP-SERVER, Vers.: " & _
        System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly ServerVersDEX As String = "EXAMPLECO DEX-SERVER, Vers.: " & _
        System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly ServerVersDX2 As String = "EXAMPLECO DEX-ZWO-SERVER, Vers.: " & _
        System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly ServerVersDX2H As String = "EXAMPLECO DEX-ZWO-HTTP-SERVER, Vers.: " & _
        System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly DX2HProxySvr As String = "EXAMPLECO DEX-ZWO-HTTP-PROXY-SERVER, Vers.: " & _
        System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)

End Class

''' <summary>
''' As a Structure it is copied on assignment and when passed ByVal, so changing a property on a
''' copy leaves the original untouched. Its fields start at zero, and several getters map that zero
''' to a usable default.
''' </summary>
Public Structure KsSvrConnParams

    Private _SleepTime As Integer
    Private _MaxStopTime As Integer
    Private _ActionTimeOut As Integer
    Private _MaxConnDuration As Integer
    Private _ExternWorkerTimeOut As Integer
    Private _FireTraceEvents As Integer
    Private _ClientAnswerTimeOut As Integer
    Private _ConnCloseDelay As Integer
    Private _BlobSwitchLevelRec As Integer
    Private _BlobSwitchLevelSnd As Integer

    Public FireDataInEvents As Boolean
    Public FireDataOutEvents As Boolean

    Public FireWorkerEvents As Boolean

    Public DexAsyncMode As KsSvrConnSyncMode
    Public DexIsBroadCastChannel As Boolean
    Public DexOnlyConnWithBroadCast As Boolean
    Public DexBroadCastOnlyWithUser As Boolean
    Public DexAckHeartBeat As Boolean
    Public DexFireUserLogEvents As Boolean
    Public DexLogTraficIncomeHeartBeats As Boolean
    Public DexLogTraficOutgoHeartbeats As Boolean
    Public DexLogDataIncomeHeartBeats As Boolean
    Public DexLogDataOutgoHeartBeats As Boolean
    Public DexRequiresLoggedInUser As Boolean

    Public LogDataIncoming As Boolean
    Public LogDataOutgoing As Boolean

    ''' <summary>
    ''' Interval worker sleep time in ms
    ''' </summary>
    Public Property GenSleepTime As Integer
        Get
            Return _SleepTime
        End Get
        Set(ByVal value As Integer)
            ' Negative values become 0, and there is no upper bound.
            If value < 0 Then
                _SleepTime = 0
            Else
                _SleepTime = value
            End If
        End Set
    End Property

    Public Property GenMaxStopTime As Integer
        Get
            ' A zero field, as in a fresh structure, reads as 2000. Setting zero or a negative
            ' value stores 2000 directly.
            If _MaxStopTime = 0 Then Return 2000
            Return _MaxStopTime
        End Get
        Set(ByVal value As Integer)
            If value <= 0 Then
                _MaxStopTime = 2000
            Else
                _MaxStopTime = value
            End If
        End Set
    End Property

    Public Property GenActionTimeOut As Integer
        Get
            ' Values below 1 mean 0, values 1 to 5 are raised to 5, and larger ones are kept. For
            ' example, setting 3 stores 5, 6 stays 6, and -2 becomes 0.
            Select Case _ActionTimeOut
                Case Is < 1
                    _ActionTimeOut = 0
                Case 1 To 5
                    _ActionTimeOut = 5
            End Select
            Return _ActionTimeOut
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 1
                    value = 0
                Case 1 To 5
                    value = 5
            End Select
            _ActionTimeOut = value
        End Set
    End Property

    Public Property GenMaxConnDuration As Integer
        Get
            ' Follows the same scheme as GenActionTimeOut with a floor of 20: 0 or less gives 0
            ' and 1 to 20 gives 20. For example, 7 becomes 20 and 25 stays 25.
            Select Case _MaxConnDuration
                Case Is < 1
                    _MaxConnDuration = 0
                Case 1 To 20
                    _MaxConnDuration = 20
            End Select
            Return _MaxConnDuration
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 1
                    value = 0
                Case 1 To 20
                    value = 20
            End Select
            _MaxConnDuration = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the timeout value for External Workers
    ''' if the Server e.g. looses connection with the Database
    ''' </summary>
    ''' <value>at least 5s</value>
    ''' <returns>at least 5s</returns>
    Public Property GenExternWorkerTimeOut As Integer
        Get
            ' Raises the zero field of a fresh structure to 5 on first read, so the minimum holds
            ' even when the setter was never called.
            If _ExternWorkerTimeOut < 5 Then _ExternWorkerTimeOut = 5
            Return _ExternWorkerTimeOut
        End Get
        Set(ByVal value As Integer)
            If value < 5 Then value = 5
            _ExternWorkerTimeOut = value
        End Set
    End Property

    Public Property GenFireTraceEvents As Integer
        Get
            Return _FireTraceEvents
        End Get
        Set(ByVal value As Integer)
            ' Only negatives are rejected and stored as 0. Any positive level is kept.
            If value < 0 Then value = 0
            _FireTraceEvents = value
        End Set
    End Property

    Public Property ConnCloseDelay As Integer
        Get
            Return _ConnCloseDelay
        End Get
        Set(ByVal value As Integer)
            ' Clamped to 0..30000, so -10 gives 0 and 45000 gives 30000.
            If value < 0 Then
                _ConnCloseDelay = 0
            ElseIf value > 30000 Then
                _ConnCloseDelay = 30000
            Else
                _ConnCloseDelay = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter enforces a minimum of 1024, but the getter returns the raw field, so an unset
    ''' structure reports 0.
    ''' </summary>
    Public Property BlobSwitchLevelRec As Integer
        Get
            Return _BlobSwitchLevelRec
        End Get
        Set(ByVal value As Integer)
            If value < 1024 Then
                _BlobSwitchLevelRec = 1024
            Else
                _BlobSwitchLevelRec = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same minimum of 1024 as BlobSwitchLevelRec, and likewise 0 when never set.
    ''' </summary>
    Public Property BlobSwitchLevelSend As Integer
        Get
            Return _BlobSwitchLevelSnd
        End Get
        Set(ByVal value As Integer)
            If value < 1024 Then
                _BlobSwitchLevelSnd = 1024
            Else
                _BlobSwitchLevelSnd = value
            End If
        End Set
    End Property

    Public BlobAutoUseRec As Boolean
    Public BlobAutoUseSend As Boolean

    ''' <summary>
    ''' Reads yield at least 5, even for a fresh structure. Writes are clamped to 5..300, so 2 gives
    ''' 5 and 600 gives 300.
    ''' </summary>
    Public Property DexClientAnswerTimeOut As Integer
        Get
            If Me._ClientAnswerTimeOut < 5 Then Me._ClientAnswerTimeOut = 5
            Return Me._ClientAnswerTimeOut
        End Get
        Set(ByVal value As Integer)
            If value < 5 Then value = 5
            If value > 300 Then value = 300
            Me._ClientAnswerTimeOut = value
        End Set
    End Property

End Structure

''' <summary>
''' Does not derive from System.EventArgs, unlike KsSvrRemoveAddHandlerEventArgs.
''' </summary>
Public Class KsSvrConnEventArgs

    Private _Message As String = String.Empty ' context message 
    Private _TraceLevel As Integer = -1 ' context trace level (0 no trace)
    Private _EventType As String = "Trace" ' event type of trace event
    ''' <summary>
    ''' Initialised when the instance is created, so ToString shows the creation time, not the time
    ''' of formatting.
    ''' </summary>
    Private _Time As Date = Now ' context time of the trace event
    Private _RetCode As Integer ' event return code

    ''' <summary>
    ''' Normal Errormessage, no trace-level, no Event-Type 
    ''' </summary>
    ''' <param name="Msg">Message</param>
    Public Sub New(ByVal Msg As String)

        ' Keeps the defaults TraceLevel -1 and EventType "Trace". Concatenation turns a Nothing
        ' message into an empty string.
        Me._Message = String.Empty & Msg

    End Sub

    ''' <summary>
    ''' Normal trace-message, no Event-Type 
    ''' </summary>
    ''' <param name="Msg">Message</param>
    ''' <param name="TraceLvl">Trace-Level</param>
    Public Sub New(ByVal Msg As String, ByVal TraceLvl As Integer)

        Me._Message = String.Empty & Msg
        Me._TraceLevel = TraceLvl

    End Sub

    Public Sub New(ByVal Msg As String, ByVal TraceLvl As Integer, ByVal EventType As String)

        Me._Message = String.Empty & Msg
        Me._TraceLevel = TraceLvl
        ' Nothing as EventType becomes an empty string, not the default "Trace".
        Me._EventType = String.Empty & EventType

    End Sub


    Public ReadOnly Property Message() As String
        Get
            Return Me._Message
        End Get
    End Property

    Public ReadOnly Property TraceLevel() As Integer
        Get
            Return Me._TraceLevel
        End Get
    End Property

    Public ReadOnly Property EventType() As String
        Get
            Return Me._EventType
        End Get
    End Property

    Public Property ReturnCode() As Integer
        Get
            Return Me._RetCode
        End Get
        Set(ByVal value As Integer)
            Me._RetCode = value
        End Set
    End Property

    ''' <summary>
    ''' Formats as day/month/year with 24-hour time and milliseconds, then a space and the message.
    ''' The "/" in the format string is replaced by the current culture's date separator.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return Me._Time.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & Me._Message

    End Function

End Class

''' <summary>
''' The three constructors restrict the wrapped object to an HTTP connection, a broadcast or a
''' control channel, even though it is stored as Object.
''' </summary>
Public Class KsSvrRemoveAddHandlerEventArgs
    Inherits System.EventArgs

    Private _ObjToHandle As Object
    Private _AddHandler As Boolean
    Private _ReturnCode As Integer

    ''' <summary>
    ''' [AddHandler] needs brackets because AddHandler is a Visual Basic keyword.
    ''' </summary>
    Public Sub New(ByVal Obj As Http.KsHttpConnection, ByVal [AddHandler] As Boolean)

        Me._ObjToHandle = Obj
        Me._AddHandler = [AddHandler]

    End Sub

    Public Sub New(ByVal Obj As DEX.KsDexBroadCast, ByVal [AddHandler] As Boolean)

        Me._ObjToHandle = Obj
        Me._AddHandler = [AddHandler]

    End Sub

    Public Sub New(ByVal Obj As DEX.KsDexControlChannel, ByVal [AddHandler] As Boolean)

        Me._ObjToHandle = Obj
        Me._AddHandler = [AddHandler]

    End Sub

    Public ReadOnly Property ObjectToHandle() As Object
        Get
            Return Me._ObjToHandle
        End Get
    End Property

    ''' <summary>
    ''' Gives the full type name of the wrapped object, so the three kinds can be told apart. It is
    ''' empty when Nothing was passed.
    ''' </summary>
    Public ReadOnly Property ObjType() As String
        Get
            If Me._ObjToHandle Is Nothing Then Return String.Empty
            Return Me._ObjToHandle.GetType.FullName
        End Get
    End Property

    Public ReadOnly Property [AddHandler]() As Boolean
        Get
            Return Me._AddHandler
        End Get
    End Property

    ''' <summary>
    ''' The only writable member, and its default is 0.
    ''' </summary>
    Public Property ReturnCode() As Integer
        Get
            Return Me._ReturnCode
        End Get
        Set(ByVal value As Integer)
            Me._ReturnCode = value
        End Set
    End Property

End Class
