' Sends commands to the DALLAVEL service as JSON over HTTP POST and turns each typed answer into a
' Boolean, a ByRef result or one of the Last* properties. Every public call fills a
' TmxDallavelCommand with a command name (LogIn, GetShiftList, SetEmpl, ReadBLA and so on), the
' client software name and version, and, after login, the session ID and user index that LogIn
' stored. It then hands the command to SendRqst and branches on the answer's Type string. SendRqst
' and IsAvailable both choose by UseOldVersion between two transports: an asynchronous
' HttpWebRequest that is polled until RespCallback fills a TmxHttpState, or a KsHttpClient2 that
' is reused across calls. Until LogIn succeeds, commands go out with an empty session ID and user
' index -1. The Abort flag, the timeout and the shared client are kept on the instance, so each
' carries over into the next call.
Imports ObleZa.Common.Json
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports System.Net
Imports System.IO
Imports ObleZa.Net
Imports ObleZa.Net.Data.Http


''' <summary>
''' Client for the DALLAVEL JSON API. Every call sends one TmxDallavelCommand and gets back one
''' TmxDallavelResponse, whose Type string selects the branch. The API functions catch all exceptions
''' and report failure as False. Server error objects land in LastDallavelError. One instance holds
''' one session and one set of last results, so calls on the same instance from several threads
''' overwrite each other's state.
''' </summary>
Public Class TmxDallavel
  Implements IDisposable


#Region "Private members"

  ''' <summary>
  ''' Sent as the request Content-Type and compared case-insensitively but exactly with the answer's
  ''' Content-Type in both transports. "APPLICATION/JSON; CHARSET=UTF-8" therefore passes, while a
  ''' plain "application/json" without the charset part fails the comparison, and the request
  ''' returns False.
  ''' </summary>
  Private Const cContTypeJsn = "application/json; charset=utf-8"
  Private _UsrAgnt As String = "Weltenor DALLAVEL-Api, Vers.: " & _
      Reflection.Assembly.GetAssembly(MyClass.GetType).GetName.Version.ToString(4)
  ''' <summary>
  ''' Only the new transport (SendRequestNew and IsAvailNew) uses this client. It is created on
  ''' first use and then reused, set to Nothing after an exception or an answer without keep-alive
  ''' so the next call builds a fresh one, and disposed together with its logger in Dispose.
  ''' </summary>
  Private WithEvents _HttpConn As KsHttpClient2
  Private _AllDone As System.Threading.ManualResetEvent = New System.Threading.ManualResetEvent(False)
  ''' <summary>
  ''' Milliseconds. This default is used by LogIn, LogOut, GetEmplList and GetVehilceList, which
  ''' call the SendRqst overload without a timeout. Every other API function passes its own TimeOut
  ''' argument instead.
  ''' </summary>
  Private _Timeout As Integer = 10000
  Private _BaseURI As String = String.Empty
  Private _AvailURI As String = String.Empty
  Private _UserNme As String = String.Empty
  Private _UserPwd As String = String.Empty
  Private _UserCmp As String = String.Empty
  ''' <summary>
  ''' -1 until LogIn stores the server's UID. LogOut sets it to 0, not back to -1, and only when the
  ''' echoed UID matches.
  ''' </summary>
  Private _UserIdx As Integer = -1
  ''' <summary>
  ''' Empty until LogIn stores the server's SID. Every command except LogIn sends it, so calls made
  ''' before a successful LogIn carry an empty session ID.
  ''' </summary>
  Private _SessId As String = String.Empty
  ''' <summary>
  ''' Filled from the LogIn answer together with the session ID.
  ''' </summary>
  Private _SessUpTo As Date
  ''' <summary>
  ''' Filled from the LogIn answer.
  ''' </summary>
  Private _Language As String = String.Empty
  Private _ExternSw As String = String.Empty
  Private _ExternSwVers As String = String.Empty
  ''' <summary>
  ''' Optional sink that receives the request JSON and the raw answer text of each successful
  ''' exchange in both transports. A Nothing value disables it.
  ''' </summary>
  Private _ExternLog As ITmxDallavelLog
  ''' <summary>
  ''' Controls whether TmxApiError fires on error answers and whether TmxDownLoad fires during the
  ''' old transport's body read. It has no effect on the KsHttpClient2, which always gets its own
  ''' FireEvents set to True.
  ''' </summary>
  Private _FireEvents As Boolean
  ''' <summary>
  ''' Read by the polling and read loops of SendRequestOld and IsAvailOld only. The new transport
  ''' never checks it.
  ''' </summary>
  Private _Abort As Boolean

  Private _LastApiError As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
  Private _LastRespData As Object = Nothing
  Private _DbResult As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult = Nothing
  ''' <summary>
  ''' True by default, so a new instance uses the HttpWebRequest transport until the caller sets
  ''' UseOldVersion to False.
  ''' </summary>
  Private _UseOldVersion As Boolean = True

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Leaves BaseURI empty and Timeout at 10000 ms. BaseURI must be set before any request, because
  ''' both transports build the request address from it.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Values go through the property setters, so the URI is trimmed and the timeout clamped.
  ''' New("...", 500) ends up with a Timeout of 1000, and New("...", 60000) ends up with 30000.
  ''' </summary>
  Public Sub New(xBaseURI As String, xTimeOut As Integer)
    MyBase.New()

    BaseURI = xBaseURI
    Timeout = xTimeOut

  End Sub

  ''' <summary>
  ''' Same as the two-argument constructor, plus the client software name that every command sends
  ''' as ClientSoftware.
  ''' </summary>
  Public Sub New(xBaseURI As String, xTimeOut As Integer, xExternalSoftw As String)
    MyBase.New()

    BaseURI = xBaseURI
    Timeout = xTimeOut
    ExternalSoftware = xExternalSoftw

  End Sub

  ''' <summary>
  ''' Also decides at construction whether TmxApiError and TmxDownLoad are raised.
  ''' </summary>
  Public Sub New(xBaseURI As String, xTimeOut As Integer, xExternalSoftw As String, xFireEvents As Boolean)
    MyBase.New()

    BaseURI = xBaseURI
    Timeout = xTimeOut
    ExternalSoftware = xExternalSoftw
    FireEvents = xFireEvents

  End Sub

  ''' <summary>
  ''' Also presets the user name that LogIn sends as UsrNme. The password and company are still set
  ''' through their properties before LogIn.
  ''' </summary>
  Public Sub New(xBaseURI As String, xTimeOut As Integer, xExternalSoftw As String, xFireEvents As Boolean, xUserName As String)
    MyBase.New()

    BaseURI = xBaseURI
    Timeout = xTimeOut
    ExternalSoftware = xExternalSoftw
    FireEvents = xFireEvents
    UserName = xUserName

  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Read on every SendRqst and IsAvailable call, so a change takes effect on the next request.
  ''' Switching to False starts the KsHttpClient2 path lazily on its next use.
  ''' </summary>
  Public Property UseOldVersion() As Boolean
    Get
      Return Me._UseOldVersion
    End Get
    Set(value As Boolean)
      Me._UseOldVersion = value
    End Set
  End Property

  Public Property BaseURI() As String
    Get
      Return Me._BaseURI
    End Get
    Set(value As String)
      Me._BaseURI = (String.Empty & value).Trim
    End Set
  End Property

  ''' <summary>
  ''' When empty, both availability probes derive their address from BaseURI. Once set, they use
  ''' this address unchanged.
  ''' </summary>
  Public Property AvailableBaseURI() As String
    Get
      Return Me._AvailURI
    End Get
    Set(value As String)
      ' Same Nothing-to-empty and trim handling as BaseURI.
      Me._AvailURI = (String.Empty & value).Trim
    End Set
  End Property

  Public Property Timeout() As Integer
    Get
      Return Me._Timeout
    End Get
    Set(value As Integer)

      ' Clamps to the range 1000 to 30000 ms: 500 becomes 1000, 45000 becomes 30000, and 15000 is
      ' kept. The per-call TimeOut arguments of the API functions bypass this clamp; the
      ' transports only raise them to at least 3000.
      Select Case value
        Case Is < 1000
          Me._Timeout = 1000
        Case Is > 30000
          Me._Timeout = 30000
        Case Else
          Me._Timeout = value
      End Select
    End Set
  End Property

  Public Property UserName() As String
    Get
      Return Me._UserNme
    End Get
    Set(value As String)
      ' Trimmed like the other text settings, so LogIn sends "anna" for " anna ".
      Me._UserNme = (String.Empty & value).Trim
    End Set
  End Property

  Public Property UserCompany() As String
    Get
      Return Me._UserCmp
    End Get
    Set(value As String)
      ' Sent by LogIn as the CltID parameter.
      Me._UserCmp = (String.Empty & value).Trim
    End Set
  End Property

  Public Property UserPwd() As String
    Get
      Return Me._UserPwd
    End Get
    Set(value As String)
      ' Trimmed as well, so leading or trailing blanks that are part of a password never reach the
      ' server.
      Me._UserPwd = (String.Empty & value).Trim
    End Set
  End Property

  Public Property ExternalSoftware() As String
    Get
      Return Me._ExternSw
    End Get
    Set(value As String)
      ' Sent as ClientSoftware with every command, LogIn included.
      Me._ExternSw = (String.Empty & value).Trim
    End Set
  End Property

  Public Property ExternalSoftwareVersion() As String
    Get
      Return Me._ExternSwVers
    End Get
    Set(value As String)
      ' Sent as ClientSwVersion with every command.
      Me._ExternSwVers = (String.Empty & value).Trim
    End Set
  End Property

  Public Property Logger() As ITmxDallavelLog
    Get
      Return Me._ExternLog
    End Get
    Set(value As ITmxDallavelLog)
      ' May be changed between calls. Each transport reads the field at the moment it logs.
      Me._ExternLog = value
    End Set
  End Property

  Public Property FireEvents() As Boolean
    Get
      Return Me._FireEvents
    End Get
    Set(value As Boolean)
      ' Read after an error answer and in the old transport's read loop. No event fires while this
      ' is False.
      Me._FireEvents = value
    End Set
  End Property

  Public Property Abort() As Boolean
    Get
      Return Me._Abort
    End Get
    Set(value As Boolean)
      ' Setting True makes a running or later SendRequestOld or IsAvailOld leave its wait loop and
      ' return False. The class never resets the flag itself, so the caller must set it back to
      ' False before further old-path requests can succeed.
      Me._Abort = value
    End Set
  End Property


  ''' <summary>
  ''' Holds a fresh error object after a TmxDallavelErrorObj answer. If the error payload cannot be
  ''' cast to KsJsnObject, it stays a new, unfilled object while the call returns False.
  ''' </summary>
  Public ReadOnly Property LastDallavelError() As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
    Get
      Return Me._LastApiError
    End Get
  End Property

  Public ReadOnly Property HasApiError() As Boolean
    Get
      ' True whenever the last error answer was stored. Every API function clears the field at its
      ' start, so this describes only the most recent call, with one exception: IsAvailable leaves
      ' it untouched.
      Return ((Me._LastApiError Is Nothing) = False)
    End Get
  End Property


  ''' <summary>
  ''' Only GetEmplGptData, GetEmplGptSelData, GetEmplGptShftList and GetEmplGrossPymList clear
  ''' this at their start. Other calls only overwrite it on a TmxDallavelDbResult answer, so after
  ''' them it can still hold an earlier call's result.
  ''' </summary>
  Public ReadOnly Property LastDbResult() As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
    Get
      Return Me._DbResult
    End Get
  End Property

  Public ReadOnly Property HasDbResult() As Boolean
    Get
      ' Reflects LastDbResult, including a result left over from an earlier call as described on
      ' that property.
      Return ((Me._DbResult Is Nothing) = False)
    End Get
  End Property
  ''' <summary>
  ''' Set only by GetEmplGrossPym on a TmxGPEmplBLAedt answer, as the RespValue object returned by
  ''' the answer. GetEmplGrossPym and DelEmplGrossPym clear it at their start, and other calls leave
  ''' it as it was.
  ''' </summary>
  Public ReadOnly Property LastRespData() As Object
    Get
      Return Me._LastRespData
    End Get
  End Property

  Public ReadOnly Property HasRespData() As Boolean
    Get
      Return ((Me._LastRespData Is Nothing) = False)
    End Get
  End Property

#End Region

#Region "API-Functions"

  ''' <summary>
  ''' Convenience form that discards the probe's result text.
  ''' </summary>
  Public Function IsAvailable() As Boolean
    Dim LastResult As String = String.Empty
    Return IsAvailable(LastResult)
  End Function
  ''' <summary>
  ''' Result receives the probe's answer body, or a status description from the old path. It keeps
  ''' the caller's value whenever the probe fails before any answer is read.
  ''' </summary>
  Public Function IsAvailable(ByRef Result As String) As Boolean

    If _UseOldVersion Then
      Return IsAvailOld(Result)
    Else
      Return IsAvailNew(Result)
    End If

  End Function

  Public Function IsConnectionOK() As Boolean

  End Function

#Region "LogIn/LogOut"
  ''' <summary>
  ''' Sends the trimmed user name, password and company as parameters, with no session ID. On a
  ''' TmxLogIn answer it stores the user index, session ID, expiry and language that all later
  ''' commands rely on.
  ''' </summary>
  Public Function LogIn() As Boolean

    Try
      ' Starts at True. Every failure path below overwrites it, and an exception does so through
      ' the Catch.
      LogIn = True
      ' Clearing first makes HasApiError reflect only this call's answer.
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "LogIn"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .AddParameter(Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter.NewParameter("UsrNme", _UserNme))
        .AddParameter(Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter.NewParameter("UsrPwd", _UserPwd))
        .AddParameter(Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter.NewParameter("CltID", _UserCmp))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' A False from SendRqst covers timeouts, Abort, a wrong Content-Type, unparsable JSON and
      ' network errors. None of these fill LastDallavelError, so the caller cannot tell them apart
      ' from here.
      If SendRqst(CmdObj, RespObj) Then
        ' Type names the kind of payload in RespValue. Only the two cases below are understood;
        ' any other Type ends in Case Else and returns False.
        Select Case RespObj.Type
          Case "TmxLogIn"
            Dim XtrObj As IKsJsnConvert = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelRespLogIn
            ' A False from GetValue means the payload did not fit TmxDallavelRespLogIn. The stored
            ' session fields are then left as they were.
            If Not RespObj.GetValue(XtrObj) Then
              LogIn = False
              GoTo _LogIn_Exit
            Else
              With CType(XtrObj, Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelRespLogIn)
                Me._UserIdx = .UID
                Me._SessId = .SID
                Me._SessUpTo = .UpTo
                Me._Language = .Language

              End With
              LogIn = True
              GoTo _LogIn_Exit
            End If

          ' The error payload is serialized back to JSON and parsed into a fresh
          ' TmxDallavelErrorObj. If RespValue is not a KsJsnObject, the cast throws and the outer
          ' Catch returns False.
          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            ' Raised only after LastDallavelError is filled, so a handler can read it through the
            ' sender as well as the event args.
            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            LogIn = False
            GoTo _LogIn_Exit
          ' An answer of any other Type is neither an error object nor a login result. The call
          ' fails without storing anything.
          Case Else
            LogIn = False
        End Select

      Else
        ' Transport failure. The session fields keep whatever an earlier LogIn stored.
        LogIn = False
        GoTo _LogIn_Exit
      End If

    Catch ex As Exception
      ' Besides transport problems, this catches a RespValue that cannot be cast to KsJsnObject in
      ' the error branch.
      LogIn = False

    End Try

' Every GoTo above lands here after the function value is set. The Select's Case Else falls
' through to the same point.
_LogIn_Exit:

  End Function


  ''' <summary>
  ''' Sends the stored user index and session ID. On a TmxLogOut answer, the local session state is
  ''' cleared only for the values the server echoes back.
  ''' </summary>
  Public Function LogOut() As Boolean

    Try
      LogOut = True
      ' Same per-call reset of the error state as in LogIn.
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "LogOut"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .UserId = Me._UserIdx
        .SessionID = Me._SessId
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj) Then
        Select Case RespObj.Type
          Case "TmxLogOut"
            Dim XtrObj As IKsJsnConvert = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelRespLogOut
            If Not RespObj.GetValue(XtrObj) Then
              LogOut = False
              GoTo _LogOut_Exit
            Else
              With CType(XtrObj, Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelRespLogOut)
                ' Only a matching UID is cleared, to 0. If the server answers with another UID,
                ' the local index stays and the call still returns True.
                If (Me._UserIdx = .UID) Then
                  Me._UserIdx = 0
                Else
                End If
                ' Likewise, the session ID is emptied only when the echoed SID equals the stored
                ' one, so a mismatch leaves the old session in place for later commands.
                If Me._SessId = .SID Then
                  Me._SessId = String.Empty
                Else
                End If
              End With
              LogOut = True
              GoTo _LogOut_Exit
            End If

          ' Same error handling as in LogIn: the payload is re-parsed into LastDallavelError
          ' before TmxApiError fires.
          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            LogOut = False
            GoTo _LogOut_Exit
          Case Else
            LogOut = False
        End Select

      Else
        ' Transport failure leaves the session fields untouched, so later commands still send the
        ' old session ID.
        LogOut = False
        GoTo _LogOut_Exit
      End If

    Catch ex As Exception
      LogOut = False

    End Try

_LogOut_Exit:

  End Function

#End Region

#Region "Reports"

  ''' <summary>
  ''' Sends only the session data. The call returns True exactly when the answer's Type is
  ''' TmxEmplList, and the LastRespData and LastDbResult properties are not touched.
  ''' </summary>
  Public Function GetEmplList(ByRef EmplList As Microsoft.VisualBasic.Collection) As Boolean

    Try
      GetEmplList = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplList"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Uses the instance Timeout through the two-argument SendRqst, unlike the report calls
      ' further down that take their own TimeOut.
      If SendRqst(CmdObj, RespObj) Then
        Select Case RespObj.Type
          Case "TmxEmplList"
            Dim XtrObj As New KsJsnArray
            GetEmplList = True
            GoTo _GetEmplList_Exit

          ' Error answers are handled the same way by every API function: LastDallavelError is
          ' filled first, then TmxApiError fires if FireEvents is set.
          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplList = False
            GoTo _GetEmplList_Exit
          Case Else
            GetEmplList = False
        End Select

      Else
        GetEmplList = False
        GoTo _GetEmplList_Exit
      End If

    Catch ex As Exception
      GetEmplList = False

    End Try


_GetEmplList_Exit:

  End Function

  ''' <summary>
  ''' Sends WorkYear, WithDel and SortMode under those names with the command GetVhclList, using the
  ''' instance Timeout. It returns True on a TmxVhclList answer.
  ''' </summary>
  Public Function GetVehilceList(WorkYear As Integer, WithDel As Boolean, SortMode As Integer, ByRef EmplList As Microsoft.VisualBasic.Collection) As Boolean

    Try
      GetVehilceList = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetVhclList"
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WorkYear", WorkYear))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WithDel", WithDel))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("SortMode", SortMode))

        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj) Then
        Select Case RespObj.Type
          Case "TmxVhclList"
            Dim XtrObj As New KsJsnArray
            GetVehilceList = True
            GoTo _GetVehilceList_Exit

          ' A server error is the only reason this call fills LastDallavelError. Other failures
          ' leave it Nothing.
          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetVehilceList = False
            GoTo _GetVehilceList_Exit
          Case Else
            GetVehilceList = False
        End Select

      Else
        GetVehilceList = False
        GoTo _GetVehilceList_Exit
      End If

    Catch ex As Exception
      GetVehilceList = False

    End Try


_GetVehilceList_Exit:

  End Function

  ''' <summary>
  ''' TimeOut is passed through to the transport, which raises values below 3000 to 3000.
  ''' GetShiftList(1500, ...) therefore waits up to 3000 ms, while 20000 is kept even though the
  ''' Timeout property would clamp it to 30000 only at the top.
  ''' </summary>
  Public Function GetShiftList(TimeOut As Integer, WorkYear As Integer, Month As Integer, TaxiID As Integer, PersID As Integer) As Boolean

    Try
      GetShiftList = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetShiftList"
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WorkYear", WorkYear))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Month", Month))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("TaxiID", TaxiID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))

        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Success requires the answer Type TmxShiftList. Any other non-error Type returns False.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxShiftList"
            Dim XtrObj As New KsJsnArray
            GetShiftList = True
            GoTo _GetShiftList_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetShiftList = False
            GoTo _GetShiftList_Exit
          Case Else
            GetShiftList = False
        End Select

      Else
        GetShiftList = False
        GoTo _GetShiftList_Exit
      End If

    Catch ex As Exception
      GetShiftList = False

    End Try


_GetShiftList_Exit:

  End Function

  ''' <summary>
  ''' Sends the shift ID, the work year and the four flags under the names WithEvts, WithAccD,
  ''' WithRawD and CloseSht. It returns True on a TmxShiftData answer.
  ''' </summary>
  Public Function GetShiftData(TimeOut As Integer, WorkYear As Integer, ID As Integer, WithEvts As Boolean, WithAccD As Boolean, WithRawD As Boolean, CloseSht As Boolean) As Boolean

    Try
      GetShiftData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetShiftData"
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("ID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WorkYear", WorkYear))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WithEvts", WithEvts))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WithAccD", WithAccD))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WithRawD", WithRawD))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("CloseSht", CloseSht))

        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' The per-call TimeOut applies, with the 3000 ms floor of the transports.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxShiftData"
            Dim XtrObj As New KsJsnArray
            GetShiftData = True
            GoTo _GetShiftData_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetShiftData = False
            GoTo _GetShiftData_Exit
          Case Else
            GetShiftData = False
        End Select

      Else
        GetShiftData = False
        GoTo _GetShiftData_Exit
      End If

    Catch ex As Exception
      GetShiftData = False

    End Try


_GetShiftData_Exit:

  End Function

  ''' <summary>
  ''' Sends no parameters beyond the session data and returns True on a TmxBaseData answer.
  ''' </summary>
  Public Function GetBaseData(TimeOut As Integer) As Boolean

    Try
      GetBaseData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetBaseData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Uses the caller's TimeOut rather than the instance Timeout.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            GetBaseData = True
            GoTo _GetBaseData_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetBaseData = False
            GoTo _GetBaseData_Exit
          Case Else
            GetBaseData = False
        End Select

      Else
        GetBaseData = False
        GoTo _GetBaseData_Exit
      End If

    Catch ex As Exception
      GetBaseData = False

    End Try


_GetBaseData_Exit:

  End Function

  ''' <summary>
  ''' Parameter names differ from the argument names: fkTaxiID goes out as fkVhclIDx and fkTimID as
  ''' fkTimIDx. Month and WorkYear keep their names.
  ''' </summary>
  Public Function GetInsikaData(TimeOut As Integer, WorkYear As Integer, fkTaxiID As Integer, fkTimID As Integer, Month As Integer, ByRef DataStr As String) As Boolean

    Try
      GetInsikaData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetInsikaData"
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Month", Month))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("fkVhclIDx", fkTaxiID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("fkTimIDx", fkTimID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("WorkYear", WorkYear))

        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          ' The payload is read into a single KsJsnValue, and its string form is handed back
          ' through DataStr. Error answers and other Types leave DataStr as the caller passed it.
          Case "TmxInsikaData"
            Dim XtrObj As New KsJsnValue
            Dim XtrCnv As IKsJsnConvert = XtrObj
            ' The Boolean from GetValue is not part of the result. DataStr gets ValStr either way.
            RespObj.GetValue(XtrCnv)
            DataStr = XtrObj.ValStr
            GetInsikaData = True
            GoTo _GetInsikaData_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetInsikaData = False
            GoTo _GetInsikaData_Exit
          Case Else
            GetInsikaData = False
        End Select

      Else
        GetInsikaData = False
        GoTo _GetInsikaData_Exit
      End If

    Catch ex As Exception
      GetInsikaData = False

    End Try

_GetInsikaData_Exit:

  End Function

  ''' <summary>
  ''' Sends PersID with the command GetEmplAccData. Success is signalled by a TmxBaseData answer,
  ''' the same Type that GetBaseData expects.
  ''' </summary>
  Public Function GetEmplAccData(TimeOut As Integer, PersID As Integer) As Boolean

    Try
      GetEmplAccData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplAccData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Like the other TimeOut-taking calls, it goes through the three-argument SendRqst.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            GetEmplAccData = True
            GoTo _GetEmplAccData_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplAccData = False
            GoTo _GetEmplAccData_Exit
          Case Else
            GetEmplAccData = False
        End Select

      Else
        GetEmplAccData = False
        GoTo _GetEmplAccData_Exit
      End If

    Catch ex As Exception
      GetEmplAccData = False

    End Try


_GetEmplAccData_Exit:

  End Function

  ''' <summary>
  ''' Result receives the TmxEmplGPTList array. A TmxDallavelDbResult answer makes the call return
  ''' False and keeps the details in LastDbResult.
  ''' </summary>
  Public Function GetEmplGptData(TimeOut As Integer, PersID As Integer, ByRef Result As KsJsnArray) As Boolean

    Try
      GetEmplGptData = True
      Me._LastApiError = Nothing
      ' Cleared here so that LastDbResult after this call is either Nothing or the result of this
      ' very request.
      Me._DbResult = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplGPTData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          ' The payload is serialized to text and parsed into a new KsJsnArray, so Result gets its
          ' own array built from the answer.
          Case "TmxEmplGPTList"
            Result = New KsJsnArray
            Dim JsnTxt As String = String.Empty
            ' If serialization itself returns False, the parse is skipped and Result is left as
            ' the new, empty array while the call still returns True.
            If RespObj.RespValue.ToJson(JsnTxt, False) Then
              ' A parse failure sets Result to Nothing, so a caller must check the return value
              ' before using Result.
              If Not Result.FromJson(JsnTxt) Then
                Result = Nothing
                GetEmplGptData = False
                GoTo _GetEmplGptData_Exit
              End If
            End If
            GetEmplGptData = True
            GoTo _GetEmplGptData_Exit


          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplGptData = False
            GoTo _GetEmplGptData_Exit

          ' In this function and in GetEmplGptSelData and GetEmplGptShftList a DbResult answer
          ' means failure, whereas SetEmplGptData, the GrossPym calls and GetEmplGrossPymList
          ' return True for it.
          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            ' The DbResult payload goes through the same cast-and-reparse path as error objects,
            ' so a non-object payload throws and ends in the Catch with LastDbResult holding a
            ' new, unfilled TmxDbAccResult.
            Me._DbResult.FromJson(JstStr)

            GetEmplGptData = False
            GoTo _GetEmplGptData_Exit

          Case Else
            GetEmplGptData = False
        End Select

      Else
        GetEmplGptData = False
        GoTo _GetEmplGptData_Exit
      End If

    Catch ex As Exception
      GetEmplGptData = False

    End Try


_GetEmplGptData_Exit:

  End Function

  ''' <summary>
  ''' Sends PersID, Month and Year with the command GetEmplGPSel. It fills Result from a
  ''' TmxGPEmplSelList answer using the same copy through JSON text as GetEmplGptData.
  ''' </summary>
  Public Function GetEmplGptSelData(TimeOut As Integer, PersID As Integer, Month As Integer, Year As Integer, ByRef Result As KsJsnArray) As Boolean

    Try
      GetEmplGptSelData = True
      Me._LastApiError = Nothing
      ' Clearing here keeps an older DbResult from being mistaken for this call's answer.
      Me._DbResult = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplGPSel"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Month", Month))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Year", Year))

      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          ' An empty serialization leaves Result as an empty array and returns True, while a
          ' failed parse sets it to Nothing and returns False.
          Case "TmxGPEmplSelList"
            Result = New KsJsnArray
            Dim JsnTxt As String = String.Empty
            If RespObj.RespValue.ToJson(JsnTxt, False) Then
              If Not Result.FromJson(JsnTxt) Then
                Result = Nothing
                GetEmplGptSelData = False
                GoTo _GetEmplGptSelData_Exit
              End If
            End If
            GetEmplGptSelData = True
            GoTo _GetEmplGptSelData_Exit


          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplGptSelData = False
            GoTo _GetEmplGptSelData_Exit

          ' Stored, then reported as failure, matching GetEmplGptData.
          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)

            GetEmplGptSelData = False
            GoTo _GetEmplGptSelData_Exit

          Case Else
            GetEmplGptSelData = False
        End Select

      Else
        GetEmplGptSelData = False
        GoTo _GetEmplGptSelData_Exit
      End If

    Catch ex As Exception
      GetEmplGptSelData = False

    End Try


_GetEmplGptSelData_Exit:

  End Function

  ''' <summary>
  ''' Same request as GetEmplGptSelData plus a Shifts parameter listing the chosen shift IDs. It
  ''' expects a TmxGPShftSelList answer.
  ''' </summary>
  Public Function GetEmplGptShftList(TimeOut As Integer, PersID As Integer, Month As Integer, Year As Integer, ShiftIDs As List(Of Integer), ByRef Result As KsJsnArray) As Boolean

    Try
      GetEmplGptShftList = True
      Me._LastApiError = Nothing
      Me._DbResult = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplGPShftSel"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Month", Month))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Year", Year))

        ' Joins the IDs with commas and trims the trailing one: [12, 7, 30] becomes "12,7,30" and
        ' an empty list becomes "". A ShiftIDs of Nothing makes For Each throw, which the Catch
        ' turns into False.
        Dim Sht As New System.Text.StringBuilder
        For Each TS As Integer In ShiftIDs
          Sht.Append(TS.ToString & ",")
        Next
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Shifts", Sht.ToString.Trim(",".ToCharArray)))

      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          ' Result is filled the same way as in the other list calls.
          Case "TmxGPShftSelList"
            Result = New KsJsnArray
            Dim JsnTxt As String = String.Empty
            If RespObj.RespValue.ToJson(JsnTxt, False) Then
              If Not Result.FromJson(JsnTxt) Then
                Result = Nothing
                GetEmplGptShftList = False
                GoTo _GetEmplGptShftList_Exit
              End If
            End If
            GetEmplGptShftList = True
            GoTo _GetEmplGptShftList_Exit


          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplGptShftList = False
            GoTo _GetEmplGptShftList_Exit

          ' Reported as failure like the other GPT list calls, with the details in LastDbResult.
          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)

            GetEmplGptShftList = False
            GoTo _GetEmplGptShftList_Exit

          Case Else
            GetEmplGptShftList = False
        End Select

      Else
        GetEmplGptShftList = False
        GoTo _GetEmplGptShftList_Exit
      End If

    Catch ex As Exception
      GetEmplGptShftList = False

    End Try


_GetEmplGptShftList_Exit:

  End Function

  ''' <summary>
  ''' Sends PersID with the command GetEmplRfidData and returns True on a TmxBaseData answer.
  ''' </summary>
  Public Function GetEmplRfidData(TimeOut As Integer, PersID As Integer) As Boolean

    Try
      GetEmplRfidData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplRfidData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' The per-call TimeOut applies with the 3000 ms floor.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            GetEmplRfidData = True
            GoTo _GetEmplRfidData_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplRfidData = False
            GoTo _GetEmplRfidData_Exit
          Case Else
            GetEmplRfidData = False
        End Select

      Else
        GetEmplRfidData = False
        GoTo _GetEmplRfidData_Exit
      End If

    Catch ex As Exception
      GetEmplRfidData = False

    End Try


_GetEmplRfidData_Exit:

  End Function


#End Region

#Region "Save-Functions"
  ''' <summary>
  ''' Several arguments go out under other names: PersID as EmplNbr, PersNr as EmplID, fkNat as
  ''' Nation, Rufname as FirstName, Vornamen as MiddleName, Nachname as LastName, Eintritt and
  ''' Austritt as BeginOfEmpl and EndOfEmpl, StPflID as TaxID and SvNr as SocialSecNbr. A maintainer
  ''' adding a field must follow the server's names, not the argument names.
  ''' </summary>
  Public Function SetPersonData(TimeOut As Integer, ID As Integer, PersID As Integer, PersNr As String, fkNat As Integer, Sex As Integer, Rufname As String, Nachname As String,
                                Vornamen As String, Titel As String, GebDat As Date, GebOrt As String, GebLand As String, GebName As String, Eintritt As Date,
                                Austritt As Date, StPflID As String, SvNr As String, Bem As String, Locked As Boolean, Deleted As Boolean, IgnoreDates As Boolean,
                                IgnoreChanges As Boolean) As Boolean

    Try
      SetPersonData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "SetEmpl"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        ' Parameters are appended in this order, and the server receives them in the command's
        ' parameter list in the same order.
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("ID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("EmplNbr", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("EmplID", PersNr))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Nation", fkNat))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Sex", Sex))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("FirstName", Rufname))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("MiddleName", Vornamen))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("LastName", Nachname))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Title", Titel))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Birthday", GebDat))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Birthplace", GebOrt))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("CountryOfBirth", GebLand))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("BirthName ", GebName))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("BeginOfEmpl", Eintritt))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("EndOfEmpl", Austritt))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("TaxID", StPflID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("SocialSecNbr", SvNr))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Comment", Bem))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Locked", Locked))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Deleted", Deleted))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnoreDates", IgnoreDates))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnoreChges", IgnoreChanges))

      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Success is signalled by a TmxBaseData answer. A DbResult answer is not handled here and
      ' falls to Case Else.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            SetPersonData = True
            GoTo _SetPerson_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            SetPersonData = False
            GoTo _SetPerson_Exit
          Case Else
            SetPersonData = False
        End Select

      Else
        SetPersonData = False
        GoTo _SetPerson_Exit
      End If

    Catch ex As Exception
      SetPersonData = False

    End Try


_SetPerson_Exit:

  End Function

  ''' <summary>
  ''' Sent as the command SetEmplAccData. PersID goes out as fkPers, whereas SetEmplGptData and
  ''' SetPersRfidData use fkPersID. Von and Bis become From and UpTo, and MinKmSchn becomes MinKm.
  ''' </summary>
  Public Function SetPersAdd01Data(TimeOut As Integer, ID As Integer, PersID As Integer, Von As Date, Bis As Date, AdvPaym As Decimal, APType As Integer, APnetto As Boolean, IsEmployer As Boolean,
                                   MinKmSchn As Decimal, Bem As String, Deleted As Boolean, DataTime As Date, IgnoreDates As Boolean) As Boolean

    Try
      SetPersAdd01Data = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "SetEmplAccData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("ID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("fkPers", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("From", Von))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("UpTo", Bis))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AdvPaym", AdvPaym))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("APType", APType))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("APnetto", APnetto))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IsEmployer", IsEmployer))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("MinKm", MinKmSchn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Comment", Bem))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Deleted", Deleted))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("DataTime", DataTime))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnoreDates", IgnoreDates))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Only TmxBaseData counts as success. Other Types, DbResult included, return False.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            SetPersAdd01Data = True
            GoTo _SetPersAdd01_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            SetPersAdd01Data = False
            GoTo _SetPersAdd01_Exit
          Case Else
            SetPersAdd01Data = False
        End Select

      Else
        SetPersAdd01Data = False
        GoTo _SetPersAdd01_Exit
      End If

    Catch ex As Exception
      SetPersAdd01Data = False

    End Try


_SetPersAdd01_Exit:

  End Function


  ''' <summary>
  ''' Sends the pay settings of one person under English server names, for example StdLohn as
  ''' PaymPerHour, PrzLohn as FeePercent, ZuNacht as AddNight, MhrVer08 as AmountMVA08 and ArbWegSek
  ''' as DutyStrokeSec. GenEmplGrossPym uses the same names for the same arguments.
  ''' </summary>
  Public Function SetEmplGptData(TimeOut As Integer, ID As Integer, PersID As Integer, Von As Date, Bis As Date,
                                 StdLohn As Decimal, PrzLohn As Decimal, IsProvLhn As Boolean, IsLhnNetto As Boolean,
                                 ZuNacht As Decimal, ZuNachtErh As Decimal, ZuSonn As Decimal, ZuFeier As Decimal, ZuWeihn As Decimal,
                                 PrzSum As Decimal, UseMhrVer As Boolean, MhrVer08 As Decimal, MhrVer14 As Decimal,
                                 PrzUse As Boolean, Nacht2306 As Boolean, NachtMin2 As Boolean, CalcArbWeg As Boolean, ArbWegSek As Integer,
                                 PrzAddition As Boolean, KurzePause As Boolean, Deleted As Boolean, DataTime As Date,
                                 IgnoreDates As Boolean, IgnoreChanges As Boolean) As Boolean

    Try
      SetEmplGptData = True
      ' LastDbResult is not cleared here, so after an answer other than DbResult it still holds an
      ' earlier call's result.
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "SetEmplGPTData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("ID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("fkPersID", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("From", Von))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("UpTo", Bis))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("DataTime", DataTime))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PaymPerHour", StdLohn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("FeePercent", PrzLohn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IsFeePaym", IsProvLhn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IsPaymNet", IsLhnNetto))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNight", ZuNacht))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNightPlus", ZuNachtErh))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddSunday", ZuSonn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddHoliday", ZuFeier))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddXmax", ZuWeihn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddPrcSum", PrzSum))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("UseMVA", UseMhrVer))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AmountMVA08", MhrVer08))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AmountMVA14", MhrVer14))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PercentUse", PrzUse))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNight2306", Nacht2306))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNightMin2", NachtMin2))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("CalcDutyStroke", CalcArbWeg))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("DutyStrokeSec", ArbWegSek))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PrcAddition", PrzAddition))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("KurzePause", KurzePause))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Deleted", Deleted))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnoreDates", IgnoreDates))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnoreChges", IgnoreChanges))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            SetEmplGptData = True
            GoTo _SetEmplGptData_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            SetEmplGptData = False
            GoTo _SetEmplGptData_Exit

          ' Here a DbResult answer means success, and its details stay available through
          ' LastDbResult.
          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)
            SetEmplGptData = True
            GoTo _SetEmplGptData_Exit


          Case Else
            SetEmplGptData = False
        End Select

      Else
        SetEmplGptData = False
        GoTo _SetEmplGptData_Exit
      End If

    Catch ex As Exception
      SetEmplGptData = False

    End Try


_SetEmplGptData_Exit:

  End Function


  ''' <summary>
  ''' RowOpID goes out as RawRfID and PersID as fkPersID. IgnorePers is added after IgnoreDates,
  ''' although it comes before it in the argument list.
  ''' </summary>
  Public Function SetPersRfidData(TimeOut As Integer, ID As Integer, PersID As Integer, RowOpID As String, Von As Date, Bis As Date, Deleted As Boolean, DataTime As Date, IgnorePers As Boolean, IgnoreDates As Boolean) As Boolean

    Try
      SetPersRfidData = True
      Me._LastApiError = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "SetEmplRfidData"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("ID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("fkPersID", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("RawRfID", RowOpID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("From", Von))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("UpTo", Bis))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Deleted", Deleted))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("DataTime", DataTime))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnoreDates", IgnoreDates))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IgnorePers", IgnorePers))

      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      ' Success requires TmxBaseData. Any other non-error Type returns False.
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            SetPersRfidData = True
            GoTo _SetPersRfid_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            SetPersRfidData = False
            GoTo _SetPersRfid_Exit
          Case Else
            SetPersRfidData = False
        End Select

      Else
        SetPersRfidData = False
        GoTo _SetPersRfid_Exit
      End If

    Catch ex As Exception
      SetPersRfidData = False

    End Try


_SetPersRfid_Exit:

  End Function


#End Region

#Region "GPT-DeMi"

  ''' <summary>
  ''' Sends the command GetPersBLA with the same pay settings as SetEmplGptData, plus the shift list
  ''' and Mode. Either a TmxBaseData or a DbResult answer counts as success.
  ''' </summary>
  Public Function GenEmplGrossPym(TimeOut As Integer, ID As Integer, PersID As Integer, Von As Date, Bis As Date, StdLohn As Decimal, PrzLohn As Decimal, IsProvLhn As Boolean, IsLhnNetto As Boolean, ZuNacht As Decimal, _
                                  ZuNachtErh As Decimal, ZuSonn As Decimal, ZuFeier As Decimal, ZuWeihn As Decimal, PrzSum As Decimal, UseMhrVer As Boolean, MhrVer08 As Decimal, MhrVer14 As Decimal, PrzUse As Boolean,
                                  Nacht2306 As Boolean, NachtMin2 As Boolean, CalcArbWeg As Boolean, ArbWegSek As Integer, PrzAddition As Boolean, KurzePause As Boolean, ListOfShifts As List(Of Integer), Modus As Integer) As Boolean

    Try
      GenEmplGrossPym = True
      Me._LastApiError = Nothing

      ' Unlike GetEmplGptShftList, the trailing comma is kept: [12, 7] gives "12,7," and an empty
      ' list gives "". A ListOfShifts of Nothing throws here, and the Catch returns False.
      Dim S As String = String.Empty
      For Each xt As Integer In ListOfShifts
        S &= xt.ToString & ","
      Next
      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetPersBLA"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("ID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("fkPersID", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("From", Von))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("UpTo", Bis))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PaymPerHour", StdLohn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("FeePercent", PrzLohn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IsFeePaym", IsProvLhn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("IsPaymNet", IsLhnNetto))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNight", ZuNacht))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNightPlus", ZuNachtErh))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddSunday", ZuSonn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddHoliday", ZuFeier))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddXmax", ZuWeihn))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddPrcSum", PrzSum))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("UseMVA", UseMhrVer))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AmountMVA08", MhrVer08))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AmountMVA14", MhrVer14))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PercentUse", PrzUse))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNight2306", Nacht2306))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("AddNightMin2", NachtMin2))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("CalcDutyStroke", CalcArbWeg))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("DutyStrokeSec", ArbWegSek))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PrcAddition", PrzAddition))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("KurzePause", KurzePause))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Shifts", S))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Mode", Modus))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            GenEmplGrossPym = True
            GoTo _GenEmplGrossPym_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GenEmplGrossPym = False
            GoTo _GenEmplGrossPym_Exit

          ' Stored and reported as success. LastDbResult is not cleared at the start, so only this
          ' branch makes it describe this call.
          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)
            GenEmplGrossPym = True
            GoTo _GenEmplGrossPym_Exit

          Case Else
            GenEmplGrossPym = False
        End Select

      Else
        GenEmplGrossPym = False
        GoTo _GenEmplGrossPym_Exit
      End If

    Catch ex As Exception
      GenEmplGrossPym = False

    End Try


_GenEmplGrossPym_Exit:

  End Function

  ''' <summary>
  ''' Sends ID as BlaID together with Year and Mode using the command ReadBLA. Besides TmxBaseData
  ''' and DbResult, it accepts a TmxGPEmplBLAedt answer, whose payload it keeps in LastRespData.
  ''' </summary>
  Public Function GetEmplGrossPym(TimeOut As Integer, ID As Integer, Jahr As Integer, Modus As Integer) As Boolean

    Try
      GetEmplGrossPym = True
      Me._LastApiError = Nothing
      ' Cleared so that HasRespData is True after this call only for a TmxGPEmplBLAedt answer.
      Me._LastRespData = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "ReadBLA"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("BlaID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Year", Jahr))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Mode", Modus))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            GetEmplGrossPym = True
            GoTo _GetEmplGrossPym_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplGrossPym = False
            GoTo _GetEmplGrossPym_Exit

          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)
            GetEmplGrossPym = True
            GoTo _GetEmplGrossPym_Exit

          ' Leaves the Select without changing the function value, which is still True from the
          ' start, so the call succeeds with the payload in LastRespData.
          Case "TmxGPEmplBLAedt"
            Me._LastRespData = RespObj.RespValue

          Case Else
            GetEmplGrossPym = False
        End Select

      Else
        GetEmplGrossPym = False
        GoTo _GetEmplGrossPym_Exit
      End If

    Catch ex As Exception
      GetEmplGrossPym = False

    End Try


_GetEmplGrossPym_Exit:

  End Function

  ''' <summary>
  ''' Sends the same three parameters as GetEmplGrossPym with the command DelGrossPaym. Either
  ''' TmxBaseData or DbResult counts as success.
  ''' </summary>
  Public Function DelEmplGrossPym(TimeOut As Integer, ID As Integer, Jahr As Integer, Modus As Integer) As Boolean

    Try
      DelEmplGrossPym = True
      Me._LastApiError = Nothing
      ' Nothing in this function sets LastRespData, so after it HasRespData is always False.
      Me._LastRespData = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "DelGrossPaym"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("BlaID", ID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Year", Jahr))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Mode", Modus))
      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          Case "TmxBaseData"
            Dim XtrObj As New KsJsnArray
            DelEmplGrossPym = True
            GoTo _DelEmplGrossPym_Exit

          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            DelEmplGrossPym = False
            GoTo _DelEmplGrossPym_Exit

          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)
            DelEmplGrossPym = True
            GoTo _DelEmplGrossPym_Exit

          Case Else
            DelEmplGrossPym = False
        End Select

      Else
        DelEmplGrossPym = False
        GoTo _DelEmplGrossPym_Exit
      End If

    Catch ex As Exception
      DelEmplGrossPym = False

    End Try


_DelEmplGrossPym_Exit:

  End Function

  ''' <summary>
  ''' Sends PersID and Year with the command GetEmplGPList and copies a TmxGPSelList answer into
  ''' Result. Unlike the GPT list calls, a DbResult answer returns True.
  ''' </summary>
  Public Function GetEmplGrossPymList(TimeOut As Integer, PersID As Integer, Jahr As Integer, ByRef Result As KsJsnArray) As Boolean

    Try
      GetEmplGrossPymList = True
      Me._LastApiError = Nothing
      ' Cleared so a DbResult seen after this call belongs to it.
      Me._DbResult = Nothing

      Dim CmdObj As New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With CmdObj
        .Command = "GetEmplGPList"
        .ClientSoftware = _ExternSw
        .ClientSwVersion = _ExternSwVers
        .SessionID = Me._SessId
        .UserId = Me._UserIdx

        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("PersID", PersID))
        .AddParameter(New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter("Year", Jahr))

      End With

      Dim RespObj As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse = Nothing
      If SendRqst(CmdObj, RespObj, TimeOut) Then
        Select Case RespObj.Type
          ' A DbResult answer also returns True, and Result is then left as the caller passed it.
          ' Callers must check HasDbResult before using Result.
          Case "TmxGPSelList"
            Result = New KsJsnArray
            Dim JsnTxt As String = String.Empty
            If RespObj.RespValue.ToJson(JsnTxt, False) Then
              If Not Result.FromJson(JsnTxt) Then
                Result = Nothing
                GetEmplGrossPymList = False
                GoTo _GetEmplGrossPymList_Exit
              End If
            End If
            GetEmplGrossPymList = True
            GoTo _GetEmplGrossPymList_Exit


          Case "TmxDallavelErrorObj"
            Me._LastApiError = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._LastApiError.FromJson(JstStr)

            If Me._FireEvents Then
              RaiseEvent TmxApiError(Me, New TmxDallavelErrorEventArgs(Me._LastApiError))
            End If
            GetEmplGrossPymList = False
            GoTo _GetEmplGrossPymList_Exit

          Case "TmxDallavelDbResult"
            Me._DbResult = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
            Dim JstStr As String = String.Empty
            With CType(RespObj.RespValue, KsJsnObject)
              .ToJson(JstStr, False)
            End With
            Me._DbResult.FromJson(JstStr)

            GetEmplGrossPymList = True
            GoTo _GetEmplGrossPymList_Exit

          Case Else
            GetEmplGrossPymList = False
        End Select

      Else
        GetEmplGrossPymList = False
        GoTo _GetEmplGrossPymList_Exit
      End If

    Catch ex As Exception
      GetEmplGrossPymList = False

    End Try


_GetEmplGrossPymList_Exit:

  End Function

#End Region

#End Region


#Region "Communication-Part"

  ''' <summary>
  ''' Used by the calls without their own timeout, so the clamped Timeout property applies.
  ''' </summary>
  Private Function SendRqst(DallavelCmd As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand, ByRef DallavelResp As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse) As Boolean
    Return SendRqst(DallavelCmd, DallavelResp, Me._Timeout)
  End Function


  ''' <summary>
  ''' The choice is made per request, so changing UseOldVersion between calls switches transports
  ''' without any other setup.
  ''' </summary>
  Private Function SendRqst(DallavelCmd As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand, ByRef DallavelResp As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse, TimeOut As Integer) As Boolean

    If _UseOldVersion Then
      Return SendRequestOld(DallavelCmd, DallavelResp, TimeOut)
    Else
      Return SendRequestNew(DallavelCmd, DallavelResp, TimeOut)
    End If

  End Function

  ''' <summary>
  ''' Sends the command as a keep-alive POST through the shared KsHttpClient2 and parses the body
  ''' into DallavelResp. Any exception drops and disposes the client, and a clean False from
  ''' SendRequest keeps it for the next call.
  ''' </summary>
  Private Function SendRequestNew(DallavelCmd As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand, ByRef DallavelResp As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse, xTimeOut As Integer) As Boolean

    ' A client dropped for an answer without keep-alive. The answer lives in the client, so it is
    ' disposed only in the Finally below, once the answer is read.
    Dim xDropConn As ObleZa.Net.KsHttpClient2 = Nothing
    Try
      SendRequestNew = True
      ' Floor only: 1500 becomes 3000 and 45000 is kept, since no upper limit applies here.
      If xTimeOut < 3000 Then xTimeOut = 3000
      ' The client and its file logger are built once and then reused across requests. The
      ' Catch below and a response without keep-alive drop them.
      If Me._HttpConn Is Nothing Then
        ' Whichever of this method or IsAvailNew runs first builds the client and its logger. A
        ' client first built by IsAvailNew is then reused here with that setup.
        Me._HttpConn = New ObleZa.Net.KsHttpClient2
        Me._HttpConn.FireEvents = True
        Me._HttpConn.TcpReceiverVers = 1
        Dim xtrLog = New ObleZa.Common20.Logging.KsStandardLogger
        With xtrLog
          .FileExtension = ".TXT"
          .FileChangeInterv = ObleZa.Common20.Logging.KsLogFileChangeInverv.Monthly
          .FileBaseName = "TestDallavelLog"
          .Directory = "C:\Tests\Dallavel\"
          .UseUTC = True
          .StartLogger()
        End With
        Me._HttpConn.Logger = xtrLog
      End If
      ' Set on every call because the client is shared. These values also replace the fixed 2000
      ' ms that IsAvailNew leaves behind.
      Me._HttpConn.ConnTimeOut = xTimeOut
      Me._HttpConn.DataTimeOut = xTimeOut
      Me._HttpConn.RecvTimeOut = xTimeOut
      Me._HttpConn.SendTimeOut = xTimeOut
      Me._HttpConn.TcpLoopOkWaitTime = 1
      Me._HttpConn.TcpLoopWaitTime = 50

      Dim JsnVals As String = String.Empty
      ' A command that cannot be serialized is treated like a transport failure, and the Catch
      ' drops the client too.
      If Not DallavelCmd.ToJsonText(JsnVals, False) Then Throw New ApplicationException("Can not generate JSON-Data")
      Dim ReqContent() As Byte = New System.Text.UTF8Encoding().GetBytes(JsnVals)

      Dim xRequest As New ObleZa.Net.Data.Http.KsHttpRequest
      With xRequest
        .KeepAlive = True
        .Method = ObleZa.Net.Data.Http.KsHttpMethods.Post
        .HeaderValue(ObleZa.Net.Data.Http.KsHttpHeaderFields.UserAgent) = _UsrAgnt
        .AddPayLoadAsUTF8(JsnVals, True)
        .ContentType = cContTypeJsn
        ' The whole request address comes from BaseURI, with no path appended.
        .TotalURI = Me._BaseURI
      End With
      Dim vDstn As String = (xRequest.CtrlServer & ":") & xRequest.CtrlServerPort

      Dim xResponse As New ObleZa.Net.Data.Http.KsHttpResponse
      ' A False from SendRequest returns False with the client kept and no exception raised.
      If Me._HttpConn.SendRequest(xRequest, xResponse) Then
        ' The answer is taken from the client's Response property, not from the object passed in.
        xResponse = Me._HttpConn.Response
        If (Not xResponse Is Nothing) Then
          With CType(xResponse, ObleZa.Net.Data.Http.KsHttpMessageBase)
            ' Without keep-alive the client is detached at once, so the next request builds a
            ' fresh one. The detached client is disposed in the Finally after its answer has been
            ' read.
            If Not .KeepAlive Then
              xDropConn = Me._HttpConn
              Me._HttpConn = Nothing
            End If
          End With

          With xResponse
            If .StatusCode < 200 Or .StatusCode > 299 Then
            End If
            ' Same case-insensitive comparison as the old transport. An answer with a different
            ' Content-Type returns False before its body is read.
            If Not .ContentType.ToLower.Equals(cContTypeJsn.ToLower) Then
              SendRequestNew = False
              GoTo _SendRequestNew_Exit
            End If
            Dim JsnStr As String = String.Empty
            ' The body is decoded as UTF-8 whatever charset the answer declares.
            CType(xResponse, KsHttpMessageBase).GetPayloadAsUTF8(JsnStr)
            If Not _ExternLog Is Nothing Then
              ' Logger failures are swallowed so a faulty ITmxDallavelLog never turns a received
              ' response into a failed request.
              Try
                Dim LogVals As String = JsnVals
                ' For LogIn only the command name is logged, so the user name, password and
                ' company parameters never reach the ITmxDallavelLog. The answer body is logged
                ' unchanged.
                If DallavelCmd.Command = "LogIn" Then LogVals = "{""Command"":""LogIn""}"
                Me._ExternLog.LogRequest(LogVals, JsnStr)
              Catch ex As Exception

              End Try
            End If
            ' A fresh response object is assigned only here. On any earlier exit, DallavelResp keeps
            ' what the caller passed, and every caller in this class passes Nothing.
            DallavelResp = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse
            ' A body that does not parse as a TmxDallavelResponse becomes an exception, so the Catch
            ' handles it like a transport failure.
            If Not DallavelResp.FromJsonText(JsnStr) Then Throw New ApplicationException("Can not parse received JSON-data")

          End With
        Else
          ' No response object means no answer to parse. The client stays in place.
          SendRequestNew = False
          GoTo _SendRequestNew_Exit
        End If


      Else
        SendRequestNew = False
        GoTo _SendRequestNew_Exit
      End If

    Catch ex As Exception
      ' The logger is disposed before the client that owns it. Failures while disposing are
      ' swallowed, so the method still returns False and the field is still cleared for a rebuild.
      Try
        If Not Me._HttpConn Is Nothing Then
          If (Not (Me._HttpConn.Logger Is Nothing)) Then Me._HttpConn.Logger.Dispose()
          Me._HttpConn.Dispose()
        End If
        Me._HttpConn = Nothing
      Catch exx As Exception
      End Try
      SendRequestNew = False
    Finally
      ' Runs on every exit, GoTo jumps out of the Try included, so a detached client is disposed
      ' even when the Content-Type check fails.
      DisposeDroppedConn(xDropConn)
    End Try

' Shared exit target of the GoTo statements. The function value is already set when they jump
' here.
_SendRequestNew_Exit:

  End Function

  ''' <summary>
  ''' Disposes the logger and the client of a connection dropped for an answer without keep-alive,
  ''' once its answer is read.
  ''' </summary>
  Private Shared Sub DisposeDroppedConn(ByVal Conn As KsHttpClient2)
    ' Nothing was detached when the answer kept the connection alive, or when the request failed
    ' before an answer arrived.
    If Conn Is Nothing Then Return
    Try
      ' Each dispose failure is swallowed, so a faulty client cannot turn a completed request into
      ' an exception.
      If (Not (Conn.Logger Is Nothing)) Then Conn.Logger.Dispose()
      Conn.Dispose()
    Catch exx As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Writes the body synchronously, starts BeginGetResponse, and polls every 10 ms until
  ''' RespCallback stores a response, the wait limit passes or Abort is set. It then reads the body
  ''' in 8 KB blocks and parses it as a TmxDallavelResponse.
  ''' </summary>
  Private Function SendRequestOld(DallavelCmd As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand, ByRef DallavelResp As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse, TimeOut As Integer) As Boolean

    Dim RequestStream As Stream = Nothing

    Try
      SendRequestOld = True
      ' This floor applies only to the polling loop below. The request's own Timeout uses the
      ' instance field.
      If TimeOut < 3000 Then TimeOut = 3000
      Dim tmx_HttpRqst As HttpWebRequest = Nothing
      Dim ContentLenght As Long = -1

      Dim JsnVals As String = String.Empty
      If Not DallavelCmd.ToJsonText(JsnVals, False) Then Throw New ApplicationException("Can not generate JSON-Data")
      Dim ReqContent() As Byte = New System.Text.UTF8Encoding().GetBytes(JsnVals)

      tmx_HttpRqst = CType(WebRequest.Create(Me._BaseURI), HttpWebRequest)

      With tmx_HttpRqst
        ' This is the instance Timeout, not the per-call value. With the default 10000 and
        ' GetShiftList(20000, ...), the loop waits up to 20000 ms while the request carries 10000.
        .Timeout = Me._Timeout
        .KeepAlive = True
        .Method = "POST"
        .UserAgent = Me._UsrAgnt
        .ContentType = cContTypeJsn
        ' The byte count of the UTF-8 body, not the character count: a value containing "ü" adds
        ' two bytes for that one character.
        .ContentLength = ReqContent.Length

        ' The body is written and the stream closed before the response is requested, so the
        ' request is complete when BeginGetResponse starts.
        RequestStream = .GetRequestStream()
        RequestStream.Write(ReqContent, 0, ReqContent.Length)
        RequestStream.Flush()
        RequestStream.Close()
        RequestStream.Dispose()

      End With

      ' The state object carries the request to RespCallback and brings the response back. The
      ' loop below only watches its Response field.
      Dim h_State As New TmxHttpState
      h_State.Request = tmx_HttpRqst
      Dim MyTO As Boolean = False

      ' --- Create the request ---
      Dim asynResult As IAsyncResult = tmx_HttpRqst.BeginGetResponse(AddressOf RespCallback, h_State)

      ' Elapsed time is measured against Now. With TimeOut 3000 this is about 300 passes of 10 ms,
      ' and a change of the system clock during the wait changes the measured time.
      Dim StartTime As Date = Now
      Do
        System.Threading.Thread.Sleep(10)
        If Now.Subtract(StartTime).TotalMilliseconds > TimeOut Then
          MyTO = True
        End If
      Loop While ((MyTO = False) And (Me._Abort = False) And (h_State.Response Is Nothing))

      ' A response that arrived together with the timeout or Abort is closed rather than read, and
      ' the call fails.
      If (MyTO = True) Or (Me._Abort = True) Then
        tmx_HttpRqst.Abort()
        If Not h_State.Response Is Nothing Then h_State.Response.Close()
        SendRequestOld = False
        GoTo _SendRequestOld_Exit
      End If

      Dim rcvStream As New MemoryStream
      Dim tmpBuff(8191) As Byte   ' TCP-Buffer 8 kB
      Dim tmpRead As Integer = 0
      Dim tmpNumBytes As Long = 0
      Dim tmpProgress As Long = 0
      Dim ProgressArgs As TmxDallavelProgressEventArgs = Nothing
      ' Reaching this point without timeout or Abort means RespCallback stored a response, either
      ' a regular one or a protocol-error response such as a 404.
      With (h_State.Response)
        If (.StatusCode <> HttpStatusCode.OK) Then
        End If

        ' HttpWebResponse reports -1 when the length is unknown. The main read loop then reads
        ' until a read returns 0 bytes.
        ContentLenght = .ContentLength
        ' A non-JSON answer is drained and closed, and the call returns False. With an unknown
        ' length (-1) this drain loop stops after its first read.
        If Not .ContentType.ToLower.Equals(cContTypeJsn.ToLower) Then
          Dim Typ As String = .ContentType.ToLower
          Dim JsnErrStr As String = String.Empty
          RequestStream = .GetResponseStream
          Do
            tmpRead = RequestStream.Read(tmpBuff, 0, tmpBuff.Length)
            tmpNumBytes += tmpRead
            rcvStream.Write(tmpBuff, 0, tmpRead)
          Loop While ((tmpRead > 0) And (tmpNumBytes < ContentLenght) And (Me._Abort = False))
          JsnErrStr = New System.Text.UTF8Encoding().GetString(rcvStream.ToArray)
          .Close()
          SendRequestOld = False
          GoTo _SendRequestOld_Exit
        End If
        ' The request stream variable is reused for the response stream, which is closed after the
        ' read loop.
        RequestStream = .GetResponseStream
      End With


      ' Stops at a zero-byte read, at the announced length or on Abort. With ContentLength 20000
      ' and full reads, the blocks are 8192, 8192 and 3616 bytes, and no fourth read follows.
      Do
        tmpRead = RequestStream.Read(tmpBuff, 0, tmpBuff.Length)
        tmpNumBytes += tmpRead
        rcvStream.Write(tmpBuff, 0, tmpRead)

        ' tmpProgress runs in step with tmpNumBytes. The total passed to the handler is -1 when
        ' the answer announces no length.
        If Me._FireEvents Then
          tmpProgress += tmpRead
          ProgressArgs = New TmxDallavelProgressEventArgs(tmpProgress, ContentLenght)
          RaiseEvent TmxDownLoad(Me, ProgressArgs)
          ' The guard keeps an Abort already set by the caller from being reset by a handler
          ' that leaves ProgressArgs.Abort False. This class never clears the flag again. Until the caller
          ' resets the Abort property, later calls of SendRequestOld and IsAvailOld leave their
          ' wait loop after the first pass and return False.
          If Not Me._Abort Then Me._Abort = ProgressArgs.Abort
        End If
      Loop While ((tmpRead > 0) And ((ContentLenght < 0) Or (tmpNumBytes < ContentLenght)) And (Me._Abort = False))

      ' Stream and response are closed before the Abort check, so an aborted read leaves nothing
      ' open.
      RequestStream.Close()
      RequestStream.Dispose()

      h_State.Response.Close()

      ' A read stopped by Abort discards the partial body.
      If Me._Abort Then
        SendRequestOld = False
        GoTo _SendRequestOld_Exit
      End If

      Dim JsnStr As String = New System.Text.UTF8Encoding().GetString(rcvStream.ToArray)
      ' Same logging rule as the new transport: credentials are replaced for LogIn and the answer
      ' text is passed on unchanged.
      If Not Me._ExternLog Is Nothing Then
        Try
          Dim LogVals As String = JsnVals
          If DallavelCmd.Command = "LogIn" Then LogVals = "{""Command"":""LogIn""}"
          Me._ExternLog.LogRequest(LogVals, JsnStr)
        Catch ex As Exception

        End Try
      End If
      ' Assigned only after a complete read. Every earlier exit leaves the caller's Nothing in
      ' place.
      DallavelResp = New Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelResponse
      If Not DallavelResp.FromJsonText(JsnStr) Then Throw New ApplicationException("Can not parse received JSON-data")
      SendRequestOld = True

    Catch ex As Exception
      ' Network failures, stream errors and unparsable JSON all end here as False. There is no
      ' shared client to drop on this path.
      SendRequestOld = False

    End Try


_SendRequestOld_Exit:

  End Function

  ''' <summary>
  ''' Sends a GET with a fixed 3000 ms limit to AvailableBaseURI, or to BaseURI plus "IsAvailable".
  ''' Only a 200 answer returns True, with its body in Result.
  ''' </summary>
  Private Function IsAvailOld(ByRef Result As String) As Boolean

    Dim RequestStream As Stream = Nothing

    Try
      IsAvailOld = True

      Dim AvBaseURI As String = String.Empty
      ' With no explicit address, one slash is ensured between BaseURI and "IsAvailable": both
      ' ".../api" and ".../api/" become ".../api/IsAvailable".
      If String.IsNullOrEmpty(Me._AvailURI) Then
        AvBaseURI = Me._BaseURI
        If AvBaseURI.EndsWith("/") Then
          AvBaseURI &= "IsAvailable"
        Else
          AvBaseURI &= "/IsAvailable"
        End If
      Else
        AvBaseURI = Me._AvailURI
      End If

      Dim tmx_HttpRqst As HttpWebRequest = Nothing
      Dim ContentLenght As Long = -1

      tmx_HttpRqst = CType(WebRequest.Create(AvBaseURI), HttpWebRequest)

      With tmx_HttpRqst
        ' Fixed 3000 ms, independent of the Timeout property. The polling loop below uses the same
        ' limit.
        .Timeout = 3000
        .KeepAlive = True
        .Method = "GET"
        .UserAgent = Me._UsrAgnt
      End With

      Dim h_State As New TmxHttpState
      h_State.Request = tmx_HttpRqst
      Dim MyTO As Boolean = False

      ' --- Create the request ---
      Dim asynResult As IAsyncResult = tmx_HttpRqst.BeginGetResponse(AddressOf RespCallback, h_State)

      Dim StartTime As Date = Now
      Do
        System.Threading.Thread.Sleep(10)
        If Now.Subtract(StartTime).TotalMilliseconds > 3000 Then MyTO = True
      Loop While ((MyTO = False) And _
                  (Me._Abort = False) And
                  (h_State.Response Is Nothing))

      ' Abort is read through the property here, which returns the same field that the loop
      ' checked.
      If (MyTO = True) Or (Me.Abort = True) Then
        tmx_HttpRqst.Abort()
        If Not h_State.Response Is Nothing Then h_State.Response.Close()
        IsAvailOld = False
        GoTo _IsAvailOld_Exit
      End If

      Dim rcvStream As New MemoryStream
      Dim tmpBuff(8191) As Byte   '  8 kB
      Dim tmpRead As Integer = 0
      Dim tmpNumBytes As Long = 0
      Dim ProgressArgs As TmxDallavelProgressEventArgs = Nothing
      With (h_State.Response)
        ' Any status other than 200 fails. A 404 gives a Result such as "NotFound -> " followed by
        ' the server's status description.
        If (.StatusCode <> HttpStatusCode.OK) Then
          Result = .StatusCode.ToString & " -> " & .StatusDescription
          .Close()
          IsAvailOld = False
          GoTo _IsAvailOld_Exit
        End If

        ' ContentLength is read but not used as a limit. The loop below reads until a zero-byte
        ' read.
        ContentLenght = .ContentLength
        RequestStream = .GetResponseStream
      End With


      ' Reading stops at the first read that returns no bytes.
      Do
        tmpRead = RequestStream.Read(tmpBuff, 0, tmpBuff.Length)
        rcvStream.Write(tmpBuff, 0, tmpRead)
      Loop While tmpRead > 0

      RequestStream.Close()
      RequestStream.Dispose()
      ' The Content-Type is not checked here, so any 200 body counts as available.
      h_State.Response.Close()

      ' Decoded as UTF-8 without parsing. An empty body still returns True with Result set to "".
      Result = New System.Text.UTF8Encoding().GetString(rcvStream.ToArray)

    Catch ex As Exception
      ' Exceptions return False and leave Result as the caller passed it.
      IsAvailOld = False

    End Try


_IsAvailOld_Exit:

  End Function

  ''' <summary>
  ''' Sends a GET through the shared KsHttpClient2 with fixed 2000 ms timeouts. Any answer below
  ''' status 500 counts as available, with its body in Result.
  ''' </summary>
  Private Function IsAvailNew(ByRef Result As String) As Boolean
    ' As in SendRequestNew, a client dropped for an answer without keep-alive is disposed only in
    ' the Finally below, once the answer is read.
    Dim xDropConn As ObleZa.Net.KsHttpClient2 = Nothing
    Try
      IsAvailNew = True

      If Me._HttpConn Is Nothing Then
        Me._HttpConn = New ObleZa.Net.KsHttpClient2
        Me._HttpConn.FireEvents = True
        Dim xtrLog = New ObleZa.Common20.Logging.KsStandardLogger
        With xtrLog
          .FileExtension = ".TXT"
          .FileChangeInterv = ObleZa.Common20.Logging.KsLogFileChangeInverv.Monthly
          .FileBaseName = "TestDallavelLog"
          .Directory = "C:\Tests\Dallavel\"
          .UseUTC = True
          .StartLogger()
        End With
        Me._HttpConn.Logger = xtrLog
      End If
      ' These fixed values stay on the shared client until the next SendRequestNew sets its own.
      Me._HttpConn.ConnTimeOut = 2000
      Me._HttpConn.DataTimeOut = 2000
      Me._HttpConn.RecvTimeOut = 2000
      Me._HttpConn.SendTimeOut = 2000

      Dim xRequest As New ObleZa.Net.Data.Http.KsHttpRequest
      With xRequest
        .KeepAlive = True
        .Method = ObleZa.Net.Data.Http.KsHttpMethods.Get
        .HeaderValue(ObleZa.Net.Data.Http.KsHttpHeaderFields.UserAgent) = _UsrAgnt
        If String.IsNullOrEmpty(Me._AvailURI) Then
          Dim xTmp As New ObleZa.Net.Data.Http.KsHttpRequest
          xTmp.TotalURI = Me._BaseURI
          Dim xAddr As String = String.Empty
          If _BaseURI.ToLower.StartsWith("http://") Then
            xAddr = "http://" & xTmp.CtrlServer & ":" & xTmp.CtrlServerPort.ToString & "/Api/IsAvailable"
          Else
            xAddr = "https://" & xTmp.CtrlServer & ":" & xTmp.CtrlServerPort.ToString & "/Api/IsAvailable"
          End If
          .TotalURI = xAddr
          ' The temporary request only served to split BaseURI into server and port.
          xTmp.Dispose()
        Else
          .TotalURI = Me._AvailURI
        End If
      End With
      Dim vDstn As String = (xRequest.CtrlServer & ":") & xRequest.CtrlServerPort

      Dim xResponse As New ObleZa.Net.Data.Http.KsHttpResponse

      ' Unlike SendRequestNew, the answer is read from the object passed in, not from the client's
      ' Response property.
      If Me._HttpConn.SendRequest(xRequest, xResponse) Then
        If (Not xResponse Is Nothing) Then
          With CType(xResponse, ObleZa.Net.Data.Http.KsHttpMessageBase)
            ' Same detach rule as in SendRequestNew: without keep-alive the client is handed to
            ' the Finally and rebuilt on the next use.
            If Not .KeepAlive Then
              xDropConn = Me._HttpConn
              Me._HttpConn = Nothing
            End If
          End With
          With xResponse
            ' A 404 counts as available, with its body in Result. A 503 returns False and leaves
            ' Result unchanged.
            If .StatusCode < 500 Then
              CType(xResponse, KsHttpMessageBase).GetPayloadAsUTF8(Result)
              ' Returning inside the Try still runs the Finally, so a detached client is disposed
              ' here as well.
              Return True
            Else
              Return False
            End If
          End With
        Else
          ' No response object means no answer, and the shared client is kept.
          Return False
        End If

      Else
        Return False
      End If

    Catch ex As Exception
      ' Same teardown as in SendRequestNew: logger first, then client, with failures swallowed and
      ' the field cleared.
      Try
        If Not Me._HttpConn Is Nothing Then
          If (Not (Me._HttpConn.Logger Is Nothing)) Then Me._HttpConn.Logger.Dispose()
          Me._HttpConn.Dispose()
        End If
        Me._HttpConn = Nothing
      Catch exx As Exception
      End Try
      Return False
    Finally
      DisposeDroppedConn(xDropConn)
    End Try
  End Function

  ''' <summary>
  ''' Runs on a thread other than the caller's once BeginGetResponse completes. The only link back
  ''' is the Response field of the state object, which the polling loops read.
  ''' </summary>
  Private Sub RespCallback(ByVal AsyncRes As IAsyncResult)

    Dim MyHttpState As TmxHttpState = Nothing

    Try

      '' -- Call EndGetResponse, which produces the HttpWebResponse object that came from the request issued above. --
      MyHttpState = CType(AsyncRes.AsyncState, TmxHttpState)
      Dim MyRequest As HttpWebRequest = MyHttpState.Request
      ' Success path: the completed response is stored, and the waiting loop ends on its next 10
      ' ms pass.
      MyHttpState.Response = CType(MyRequest.EndGetResponse(AsyncRes), HttpWebResponse)

    Catch WbErr As WebException

      ' Error statuses still carry a response, which is stored so that the caller can inspect it.
      ' Other failures, such as an aborted request or a name lookup error, store nothing, and the
      ' loop then ends only by timeout or Abort.
      If WbErr.Status = WebExceptionStatus.ProtocolError Then
        If Not MyHttpState Is Nothing Then
          MyHttpState.Response = CType(WbErr.Response, HttpWebResponse)  ' saving response object
        End If
      End If

    Catch Ex As Exception

    End Try

  End Sub

#End Region

#Region "IDisposable Implementation"

  Public ReadOnly Property IsDisposing() As Boolean
    Get
      Return Me._IsDisposing
    End Get
  End Property

  Public ReadOnly Property IsDisposed() As Boolean
    Get
      Return Me._IsDisposing
    End Get
  End Property

  ''' <summary>
  ''' The disposedValue guard makes a second call skip the teardown. The logger is disposed before
  ''' the client that uses it.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Set before the guard check, so it is True after the first Dispose call and stays True.
    _IsDisposing = True
    If (Not Me.disposedValue) Then
      If disposing Then

      End If

      If (Not Me._HttpConn Is Nothing) Then
        If ((Me._HttpConn.IsDisposed = False) Or (Me._HttpConn.IsDisposing = True)) Then
          If Not (Me._HttpConn.Logger Is Nothing) Then
            Me._HttpConn.Logger.Dispose()
          End If
          Me._HttpConn.Dispose()
        End If
      End If

    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Me.Dispose(True)
    ' Follows the standard IDisposable pattern after the teardown in Dispose(True).
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#Region "events"
  ''' <summary>
  ''' Raised only by SendRequestOld while reading a body, and only with FireEvents set. A handler
  ''' can stop the read by setting Abort on the event args.
  ''' </summary>
  Public Event TmxDownLoad As TmxDallavelProgressEventHandler
  ''' <summary>
  ''' Raised by every API function after an error answer has been stored in LastDallavelError, and
  ''' only with FireEvents set. RaiseEvent runs the handlers on the calling thread before the
  ''' function returns False.
  ''' </summary>
  Public Event TmxApiError As TmxDallavelErrorEventHandler

#End Region

  Private disposedValue As Boolean = False        ' Siehe korrekte Erkennung redundanter Aufrufe
  ''' <summary>
  ''' Set on the first Dispose and never reset.
  ''' </summary>
  Private _IsDisposing As Boolean = False

End Class
