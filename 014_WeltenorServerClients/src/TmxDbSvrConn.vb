' Wraps a synchronous client connection to a data server and adds user login, encrypted command
' exchange and result storage on top of it, running on a background thread. Start launches DoWork,
' which connects once and then idles until _StopWork is set, while Connect, CheckConn, ReConnect
' and Disconnect create, test and tear down the single _DexClient instance. UserLogIn can store a
' password hash in _UsrPwd, and Connect refuses to run while it is empty; every later
' EncryptRequest, DecryptResponse, EncryptData, DecryptData and DecodeProgressData call derives
' its key from that hash, so it must be set first. SendCommand and the DecodeProgressData
' overloads leave their outcome in _ResObjType, _ResData and the range fields, which callers read
' afterwards through ResultDataType, ResultData and RangeFrom/RangeTo/RangeTotal. Large binary
' results are appended chunk by chunk to files in a TmxCltBlobs folder under the temp path, which
' ClearBlobFolder empties.
Imports System.IO

Imports Weltenor.Common.Tools.Security
Imports Weltenor.Common.FktHdl.TmxProgressHdlr
Imports Weltenor.Common.Threading
Imports ObleZa.Common.Server.Security
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.DEX
Imports Weltenor.Common
Imports Weltenor.Common.FktHdl


''' <summary>
''' Class to communicate with the DATA-server
''' 
''' SendCommand ist ein SYNCRONER Aufruf! Hier wird solange gewartet bis ein Ergebnis vorliegt!
''' </summary>
Public Class TmxDbSvrConn
    Inherits TmxThreadWrapperBase
    Implements IDisposable

    ''' <summary>
    ''' Counter shared by all instances; each constructor advances it to build the instance prefix
    ''' in _IdStr.
    ''' </summary>
    Private Shared shdInstCount As UInt32


#Region "Eigene interne Laufzeit-Properties"

    ''' <summary>
    ''' Six-digit instance prefix such as "000042_", placed in front of every log line so entries
    ''' from several connections can be told apart in one log file.
    ''' </summary>
    Private _IdStr As String = String.Empty

    ''' <summary>
    ''' Set by Stop and Dispose; it ends the DoWork loop and makes both ready checks report False.
    ''' </summary>
    Private _StopWork As Boolean
    ''' <summary>
    ''' _Connecting, _HandleRequest and _Checking are busy flags; while any of them is True, both
    ''' ready properties report not ready, and DoWork skips its check step.
    ''' </summary>
    Private _Connecting As Boolean
    Private _HandleRequest As Boolean
    Private _Checking As Boolean

    ''' <summary>
    ''' Defaults, with units taken from their setters: _StopTime and _LoopSleepTime in milliseconds,
    ''' the two wait times and _ConnTimeOut in seconds.
    ''' </summary>
    Private _StopTime As Integer = 10000
    Private _LoopSleepTime As Integer = 10
    Private _Wait4ReadyTime As Integer = 10
    Private _Wait4RespTime As Integer = 10
    Private _ConnTimeOut As Integer = 3

    Private _Logger As New KsTcpSvrCommLogWrapper

#Region "Daten zum aufbau einer Client-Verbindung"

    ''' <summary>
    ''' The one live client; Connect, ReConnect, Disconnect, DropClient and Dispose replace or clear
    ''' it, and every send goes through it.
    ''' </summary>
    Protected WithEvents _DexClient As KsDexClientSync

    ''' <summary>
    ''' Connect attempts a client-level login, and Disconnect a client-level logout, only when both
    ''' of these are non-empty.
    ''' </summary>
    Protected _ConnNme As String = String.Empty
    Protected _ConnPwd As String = String.Empty

    ''' <summary>
    ''' Credentials for the server-side login; _UsrPwd holds the Base64 hash set by UserLogIn, not
    ''' the plain password.
    ''' </summary>
    Private _UsrNme As String = String.Empty
    Private _UsrPwd As String = String.Empty
    Private _UsrCmp As String = String.Empty
    ''' <summary>
    ''' Zero means no valid work year; the setter only keeps years from 2010 to 2050.
    ''' </summary>
    Private _UsrWrkYr As Integer = 0
    Private _UsrLogIn As Boolean = False
    Private _ConnEstablished As Boolean = False
    Private _RemIP As String = String.Empty
    Private _RemPort As Integer = 0
    ''' <summary>
    ''' Minimum number of seconds between two Connect attempts, compared against _LastConnRetry.
    ''' </summary>
    Private _ConnRetry As Integer = 15
    Private _LastConnRetry As DateTime = Now().Subtract(New TimeSpan(0, 0, 50))
    'now.subtract(new TimeSpan(0,0,50)) is used to initialize the last connection retry time, so a connect started right after creation is not held back...
    Private _LastNegCheck As DateTime = New DateTime(2100, 1, 1)

#End Region

    Private _DataRequest As KsDexRequest = Nothing          'DataRequest and DataResponse is for internal use only  - to send and confirm data
    Private _DataResponse As KsDexResponse = Nothing

    ''' <summary>
    ''' The three range values are -1 while no response range is known; SendCommand resets them
    ''' before each send and fills them from the response.
    ''' </summary>
    Private _RangeFrom As Long = -1
    Private _RangeTo As Long = -1
    Private _RangeTotal As Long = -1

    Private _DataReady As Boolean = False

    Private _ResetRequest As Boolean = False

    Private _ResObjType As String = String.Empty        'Results of a "SendCommand"
    Private _ResData As String = String.Empty

    ''' <summary>
    ''' Local end point of the last successful connection, recorded for diagnostics only.
    ''' </summary>
    Private _DebugLocalEP As String = String.Empty
    Private _LogFileName As String = String.Empty
    ''' <summary>
    ''' Path of the blob file that the chunked DecodeProgressData overload is currently appending
    ''' to; it stays empty until the first chunk arrives.
    ''' </summary>
    Private _BlobFileName As String = String.Empty

    Private _ShowMsgBoxes As Boolean = False

#End Region


#Region "Eigene Konstrukor/Destruktor"
    ''' <summary>
    ''' Each new instance takes the next counter value; after 999999 the counter wraps back to 1, so
    ''' IDs stay six digits (1 becomes "000001_").
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The base constructor runs first, so this check only matters if the base class has
        ' already marked the object as disposed.
        If Me.IsDisposed Then Throw New System.ObjectDisposedException(Me.GetType.Name, "This object is allready disposed!")

        shdInstCount += 1UI
        If shdInstCount > 999999 Then shdInstCount = 1

        _IdStr = shdInstCount.ToString("000000") & "_"
    End Sub
#End Region

#Region "Thread Main Loop"


    ''' <summary>
    ''' Main loop: 
    ''' - try to connect to host
    ''' - check connection for it's state
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub DoWork()

        ' Running in the background, DoWork connects once and then loops until Stop or Dispose
        ' sets _StopWork. On normal exit it disconnects. A thread abort skips Disconnect, because
        ' the client may be in an undefined state at that point.
        Dim cSource = _IdStr & "TmxDbSvrConn.DoWork: "
        Dim tmpReq As KsDexRequest = Nothing

        Dim ThrdAborted As Boolean = False

        Try

            ' Subject to the retry interval in Connect; at start-up this is not a problem because
            ' _LastConnRetry is initialised 50 seconds in the past.
            Connect(_ConnTimeOut)

            Do While _StopWork = False
                'Perform connection check if not already connecting or handling a request
                If _Connecting = False And _HandleRequest = False Then
                    Try
                        ' While raised, _Checking blocks IsReadyForData and InternalReadyForData,
                        ' so callers wait until the loop pass ends.
                        _Checking = True

                    Catch thrdex As System.Threading.ThreadAbortException
                        ' Records the abort so that the outer Finally does not call Disconnect on
                        ' an aborting thread; rethrowing lets the outer handler see it.
                        ThrdAborted = True

                        Throw thrdex

                    Catch ex As Exception

                    Finally
                        _Checking = False
                    End Try
                End If

                ' With the default of 10 ms the loop runs about 100 passes per second; a value of
                ' 0 (allowed by the setter) skips the sleep entirely.
                If _LoopSleepTime > 0 Then Me.ThreadSleep(_LoopSleepTime)

            Loop


        Catch thrdex As System.Threading.ThreadAbortException
            ThrdAborted = True
        Catch ex As Exception
            'Catch nothing or previous processing error here
        Finally
            If ThrdAborted = False Then Disconnect()

        End Try

    End Sub

    ''' <summary>
    ''' Cooperative stop: sets _StopWork, then polls every 20 ms until the worker finishes or
    ''' _StopTime milliseconds pass, and only then forces the base Stop. With the default 10000 ms
    ''' this is at most about 500 polls.
    ''' </summary>
    Public Overrides Sub [Stop]()
        If IsDisposed Then Return

        Dim StartTime As DateTime = Now()
        _StopWork = True

        ' An unstarted thread has nothing to wait for, so only the flag is set.
        If Not (MyBase.ThreadState = System.Threading.ThreadState.Unstarted) Then
            Do
                System.Threading.Thread.Sleep(20)
            Loop Until Now().Subtract(StartTime).TotalMilliseconds > _StopTime Or MyBase.IsCompleted

            If Not MyBase.IsCompleted Then MyBase.Stop()
        End If
    End Sub

    ''' <summary>
    ''' The worker always runs as a background thread, so it does not keep the process alive.
    ''' </summary>
    Public Overrides Sub Start()
        If IsDisposed Then Return

        MyBase.Start(True)
    End Sub

    ''' <summary>
    ''' The argument is not used; this overload also starts a background thread.
    ''' </summary>
    Public Overrides Sub Start(ByVal AsBackgroundThread As Boolean)
        MyBase.Start(True)
    End Sub

#End Region


#Region "Eigene Öffentliche Properties"

    Public WriteOnly Property Logger() As KsTcpSvrCommonLogger
        Set(ByVal value As KsTcpSvrCommonLogger)
            _Logger.Logger = value
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0 through 10000 milliseconds; for example, -5 becomes 0 and 20000 becomes 10000.
    ''' </summary>
    Public WriteOnly Property LoopSleepTime() As Integer
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            ElseIf value > 10000 Then
                value = 10000
            End If

            _LoopSleepTime = value

        End Set
    End Property

    ''' <summary>
    ''' Clamped to 500 through 10000 milliseconds; this is the longest time Stop waits before it
    ''' forces the thread down.
    ''' </summary>
    Public WriteOnly Property StopTime() As Integer
        Set(ByVal value As Integer)

            If value < 500 Then
                value = 500

            ElseIf value > 10000 Then
                value = 10000
            End If

            _StopTime = value
        End Set
    End Property


    Public ReadOnly Property StopRequested() As Boolean
        Get
            Return _StopWork
        End Get
    End Property

#Region "User-Properties"

    Public Property ShowMessageBoxes As Boolean
        Get
            Return _ShowMsgBoxes
        End Get
        Set(value As Boolean)
            _ShowMsgBoxes = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UsrNme
        End Get
        Set(ByVal value As String)
            _UsrNme = value
        End Set
    End Property


    Private Property UserPwd() As String
        Get
            Return _UsrPwd
        End Get
        Set(ByVal value As String)

            ' Concatenating with String.Empty turns Nothing into an empty string; the same idiom
            ' keeps RemoteIP and LogFileName non-null.
            _UsrPwd = String.Empty & value

        End Set
    End Property

    Public Property UserCompany As String
        Get
            Return _UsrCmp
        End Get
        Set(value As String)

            ' Trimmed so that "cmp " and "cmp" produce the same "user@cmp" user ID.
            _UsrCmp = (String.Empty & value).Trim()

        End Set
    End Property

    Public Property UserWorkYear() As Integer
        Get
            Return _UsrWrkYr
        End Get
        Set(ByVal value As Integer)
            ' Years outside 2010 to 2050 are stored as 0; for example, 2009 gives 0 and 2030 is
            ' kept.
            Select Case value

                Case Is < 2010
                    _UsrWrkYr = 0
                Case Is > 2050
                    _UsrWrkYr = 0
                Case Else
                    _UsrWrkYr = value

            End Select

        End Set
    End Property

    Public ReadOnly Property UserLogedIn() As Boolean
        Get
            Return _UsrLogIn
        End Get
    End Property


    Public ReadOnly Property ConnectionEstablished() As Boolean
        Get
            Return _ConnEstablished
        End Get
    End Property


    ''' <summary>
    ''' These range properties copy the range reported by the last SendCommand response, or hold -1
    ''' if none was received.
    ''' </summary>
    Public ReadOnly Property RangeFrom() As Long
        Get
            Return _RangeFrom
        End Get
    End Property

    Public ReadOnly Property RangeTo() As Long

        Get
            Return _RangeTo
        End Get
    End Property

    Public ReadOnly Property RangeTotal() As Long


        Get
            Return _RangeTotal
        End Get
    End Property



#End Region

    Public Property RemoteIP() As String
        Get
            Return _RemIP
        End Get
        Set(ByVal value As String)
            _RemIP = String.Empty & value
        End Set
    End Property


    ''' <summary>
    ''' Values below 1 are stored as 0, which makes Connect and ReConnect refuse to connect; values
    ''' above 65535 are capped at 65535.
    ''' </summary>
    Public Property RemPort() As Integer
        Get
            Return _RemPort
        End Get
        Set(ByVal value As Integer)
            Select Case value

                Case Is < 1
                    _RemPort = 0
                Case Is > 65535
                    _RemPort = 65535
                Case Else
                    _RemPort = value

            End Select

        End Set
    End Property


    ''' <summary>
    ''' Retry interval in seconds, clamped to 5 through 120; for example, 3 becomes 5.
    ''' </summary>
    Public Property ConnectionRetryIntervall() As Integer
        Get
            Return _ConnRetry
        End Get
        Set(ByVal value As Integer)

            Select Case value

                Case Is < 5
                    _ConnRetry = 5
                Case Is > 120
                    _ConnRetry = 120
                Case Else
                    _ConnRetry = value

            End Select

        End Set
    End Property

    Public ReadOnly Property LastConnRetry() As DateTime
        Get
            Return _LastConnRetry
        End Get
    End Property

    Public Property LogFileName As String
        Get
            Return _LogFileName
        End Get
        Set(value As String)
            _LogFileName = String.Empty & value
        End Set
    End Property

    Public ReadOnly Property IdString As String
        Get
            Return _IdStr
        End Get
    End Property

    ''' <summary>
    ''' Unlike InternalReadyForData, this also requires an existing client that reports ReadyToSend,
    ''' so it is False before the first connect.
    ''' </summary>
    Public ReadOnly Property IsReadyForData As Boolean
        Get
            If _DexClient Is Nothing Then Return False

            Return (Not _StopWork) And (Not _HandleRequest) And (Not _Connecting) And (Not _Checking) And _DexClient.ReadyToSend
        End Get
    End Property


    ''' <summary>
    ''' Covers only the local busy and stop flags, so UserLogIn and SendCommand can still go ahead
    ''' while no client exists and connect on demand.
    ''' </summary>
    Private ReadOnly Property InternalReadyForData As Boolean
        Get
            Return (Not _StopWork) And (Not _HandleRequest) And (Not _Connecting) And (Not _Checking)
        End Get
    End Property

#Region "Results"

    Public ReadOnly Property ResultDataType As String
        Get
            Return _ResObjType
        End Get
    End Property

    Public ReadOnly Property ResultData As String
        Get
            Return _ResData
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Clamped to 5 through 120 seconds and pushed straight into a live client; later clients
    ''' created by Connect pick up the stored value.
    ''' </summary>
    Public Property WaitForReadyTime() As Integer
        Get
            Return _Wait4ReadyTime
        End Get
        Set(ByVal value As Integer)

            Select Case value
                Case Is < 5
                    _Wait4ReadyTime = 5
                Case Is > 120
                    _Wait4ReadyTime = 120
                Case Else
                    _Wait4ReadyTime = value
            End Select
            If _DexClient IsNot Nothing Then _DexClient.MaxWait4ReadyTime = _Wait4ReadyTime
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 3 through 30 seconds and applied to a live client as well as to later ones.
    ''' </summary>
    Public Property WaitForRespTime() As Integer
        Get
            Return _Wait4RespTime
        End Get
        Set(ByVal value As Integer)

            Select Case value
                Case Is < 3
                    _Wait4RespTime = 3
                Case Is > 30
                    _Wait4RespTime = 30
                Case Else
                    _Wait4RespTime = value
            End Select
            If _DexClient IsNot Nothing Then _DexClient.MaxWait4RespTime = _Wait4RespTime
        End Set
    End Property


    ''' <summary>
    ''' Seconds passed to ConnectToServer, clamped to 2 through 120.
    ''' </summary>
    Public Property OpenConnectionTimeOut() As Integer
        Get
            Return _ConnTimeOut
        End Get
        Set(ByVal value As Integer)

            Select Case value
                Case Is < 2
                    _ConnTimeOut = 2
                Case Is > 120
                    _ConnTimeOut = 120
                Case Else
                    _ConnTimeOut = value
            End Select

        End Set
    End Property


#End Region

#Region "Eigene Öffentliche Funktionen"

    ''' <summary>
    ''' UserLogIn hashes and stores new credentials, builds an encrypted login command and sends it,
    ''' connecting on demand. It returns True only when the server answers with return code 1. The
    ''' response payload, or a client-side error object, ends up in the result fields.
    ''' </summary>
    Public Function UserLogIn(ByVal UserName As String, ByVal Company As String, ByVal UserPwd As String) As Boolean

        Dim cSource As String = _IdStr & "TmxDbSvrConn.UserLogIn: "

        Try

            WriteLog(cSource & "Start login")

            ' Refuses while a stop, connect, check or request is in progress; the login state is
            ' then reset.
            If InternalReadyForData = False Then
                WriteLog(cSource & "Connection not ready")
                _UsrLogIn = False
                Return False
            End If


            ' New credentials are taken unless all three arguments are empty; passing three empty
            ' values reuses the name, company and hash already stored.
            If Not (String.IsNullOrEmpty(UserName) And String.IsNullOrEmpty(Company) And String.IsNullOrEmpty(UserPwd)) Then
                Dim hshcls As New TmxHashCodes
                With hshcls
                    .DataToHashUCString = UserPwd
                    If .ComputeSHA1 = True Then
                        ' Only the Base64 hash is kept; it later serves as the key source for
                        ' EncryptRequest and DecryptResponse.
                        _UsrPwd = .HashAsBase64
                        Me.UserName = UserName
                        UserCompany = Company
                    Else
                        WriteLog(cSource & "Hash-Gen Error")

                        If ShowMessageBoxes Then
                            MsgBox("Paßwort-Hashcode kann nicht erstellt werden", MsgBoxStyle.Critical, "Fehler bei der Paßwortverarbeitung!")
                        End If

                        Return False
                    End If
                End With
            Else

            End If

            Dim DexCmd As New KsDexRequest
            With DexCmd
                .Command = "TmxFClt/1.0/User/?/LogIn"

                ' A name without "@" gets the company appended, so "user" with company "cmp"
                ' becomes "user@cmp"; a name that already contains "@" is sent unchanged.
                If _UsrNme.IndexOf("@") < 0 Then
                    .UserID = _UsrNme & "@" & _UsrCmp
                Else
                    .UserID = _UsrNme
                End If

                WriteLog(cSource & "logIn-Data: " & .UserID)

                ' The payload is 128 random bytes in Base64 (172 characters), giving the server
                ' encrypted content to check the key against.
                .DataUTF8 = Convert.ToBase64String(TmxCrytography.GetRndByteArray(128))

            End With

            ' If the hash is blank, EncryptRequest leaves the request unencrypted and still
            ' reports success.
            If EncryptRequest(DexCmd, _UsrPwd) Then
                WriteLog(cSource & "Start transmit")

                If _DexClient Is Nothing Then
                    WriteLog(cSource & "Start connect")
                    ' Connect can return without connecting, for example inside the retry
                    ' interval, so readiness is checked again right after it.
                    Connect(_ConnTimeOut)

                    If IsReadyForData = False Then
                        _UsrLogIn = False
                        _ConnEstablished = False
                        Return False
                    End If

                End If

                ' If the client exists but is not connected or not ready, nothing is sent and the
                ' function returns its default value, False.
                If _DexClient.Connected And _DexClient.ReadyToSend Then
                    WriteLog(cSource & "Connected - sending DEX data")

                    _UsrLogIn = False

                    ' These short 5-second limits stay on the client until another call such as
                    ' SendCommand or the wait-time setters changes them.
                    _DexClient.MaxWait4ReadyTime = 5
                    _DexClient.MaxWait4RespTime = 5

                    _DexClient.SendData(DexCmd)

                    ' A negative LastRetCode means the exchange itself failed; then no response is
                    ' read and error code 900 is stored instead.
                    If _DexClient.LastRetCode >= 0 Then

                        _DataResponse = _DexClient.LastResponse.MyClone

                        Select Case _DataResponse.ReturnCode
                            Case 1
                                ' Assigning to the function name sets the return value without
                                ' leaving, so the response is still decrypted and stored below.
                                UserLogIn = True
                                _UsrLogIn = True

                            Case Else
                                UserLogIn = False
                                _UsrLogIn = False


                        End Select

                        If DecryptResponse(_DataResponse, _UsrPwd) Then

                            _ResObjType = _DataResponse.DataType

                            ' An error payload of type "gwerror" is kept as UTF-8 text; any other
                            ' payload is kept in its Base64 raw form.
                            If _DataResponse.DataType.ToLower = "gwerror" Then
                                _ResData = _DataResponse.DataUTF8
                            Else
                                _ResData = _DataResponse.RawDataB64

                            End If

                        Else
                            Dim msg As String = "Die empfangenen Daten konnten nicht entschlüsselt werden"
                            WriteLog(cSource & "Datadecryption-ERROR")
                            ' Code 901 marks a response that arrived but could not be decrypted;
                            ' the serialized error object takes the place of the result data.
                            Dim ClientError = New TmxCommonRetCode(901, "Clientseitiger Verbinungsfehler", msg, True, "Fehler bei der Datenabfrage", MsgBoxStyle.Exclamation)

                            _ResObjType = ClientError.DexDataType
                            _ResData = ClientError.ToString(3)

                        End If

                    Else

                        Dim msg = "[" & _DexClient.LastRetCode.ToString & "] -> " & _DexClient.LastRetMessage

                        WriteLog(cSource & "Client-Connection-ERROR: """ & msg & """")
                        Dim ClientError = New TmxCommonRetCode(900, "Clientseitiger Verbinungsfehler", msg, True, "Fehler bei der Datenabfrage", MsgBoxStyle.Exclamation)

                        _ResObjType = ClientError.DexDataType
                        _ResData = ClientError.ToString(3)

                        Return False

                    End If

                End If
            End If

        Catch ex As Exception

            WriteLog(cSource & "EXCEPTION: [" & ex.GetType.Name & "] --  " & ex.Message)


            ' Any exception resets the login state and makes the call return False without
            ' touching the result fields.
            _UsrLogIn = False
            Return False

        End Try


    End Function


    ''' <summary>
    ''' Sends an encrypted logout for the current user, connecting first if needed, and returns True
    ''' only when the server answers with code 1. The stored credentials and login flag are left
    ''' unchanged.
    ''' </summary>
    Public Function UserLogOut() As Boolean

        Dim cSource As String = _IdStr & "TmxDbSvrConn.UserLogOut: "

        Try

            WriteLog(cSource & "Start logout")

            Dim DexCmd As New KsDexRequest
            With DexCmd
                .Command = "TmxFClt/1.0/User/?/LogOut"

                If UserName.IndexOf("@") < 0 Then
                    .UserID = UserName & "@" & UserCompany
                Else
                    .UserID = UserName
                End If

                .DataUTF8 = Convert.ToBase64String(TmxCrytography.GetRndByteArray(128))
            End With

            If EncryptRequest(DexCmd, _UsrPwd) Then
                ' OrElse avoids reading Connected on a null client; Connect may still leave
                ' _DexClient empty, which the next line checks.
                If _DexClient Is Nothing OrElse _DexClient.Connected = False Then Connect(_ConnTimeOut)

                If _DexClient IsNot Nothing AndAlso (_DexClient.Connected And _DexClient.ReadyToSend) Then
                    If _DexClient.SendData(DexCmd) Then
                        _DataResponse = _DexClient.LastResponse.MyClone

                        Select Case _DataResponse.ReturnCode
                            Case 1
                                Return True
                            Case Else
                                Return False
                        End Select

                    End If
                End If
            End If

            Return False

        Catch ex As Exception
            WriteLog(cSource & "EXCEPTION: [" & ex.GetType.Name & "] --  " & ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Passing an empty string means the request carries no extra data when Params is Nothing.
    ''' </summary>
    Public Function SendCommand(ByVal Command As String, ByVal Params As TmxParameters) As Boolean
        Return SendCommand(Command, Params, "")


    End Function


    ''' <summary>
    ''' Synchronized locks on this instance, so concurrent SendCommand calls from different threads
    ''' run one after another and do not overwrite each other's results.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function SendCommand(ByVal Command As String, ByVal Params As TmxParameters, ByVal DataStringUTF8 As String) As Boolean

        Dim cSource As String = _IdStr & "TmxDbSvrConn.SendCommand: "

        Try

            ' Results and ranges are cleared first, so after a failed call the caller sees empty
            ' strings and -1 rather than data from an earlier command.
            _ResObjType = String.Empty
            _ResData = String.Empty

            WriteLog(cSource & "Start send data- procedure")

            _RangeFrom = -1
            _RangeTo = -1
            _RangeTotal = -1

            If InternalReadyForData = False Then
                WriteLog(cSource & "Connection not ready")
                Return False
            End If

            Dim Lci As Integer        'Loop iteration counter

            ' The return value starts as True and is later replaced by the server's return code
            ' check.
            SendCommand = True

            Dim DexCmd As New KsDexRequest
            With DexCmd
                .Command = Command

                If UserName.IndexOf("@") < 0 Then
                    .UserID = UserName & "@" & UserCompany
                Else
                    .UserID = UserName
                End If

                WriteLog(cSource & "Userdata: """ & .UserID & """ --- """ & .Command & """")

                ' Params takes precedence; DataStringUTF8 is only used when Params is Nothing, and
                ' then no DataType is set.
                If Params IsNot Nothing Then

                    .DataUTF8 = Params.ToString()

                    .DataType = Params.TmxDexDataType

                Else
                    .DataUTF8 = String.Empty & DataStringUTF8
                End If

            End With

            If EncryptRequest(DexCmd, _UsrPwd) Then

                If _DexClient Is Nothing Then
                    WriteLog(cSource & "Connect to Server")
                    Connect(_ConnTimeOut)

                    If IsReadyForData = False Then
                        Return False
                    End If

                End If

                ' Up to four attempts: Lci runs 1, 2, 3, 4 before the condition Lci <= 3 fails.
                Lci = 0                 'protect against endless loops

                ' Every command gets 10-second ready and response limits, which replace whatever a
                ' previous login set.
                _DexClient.MaxWait4ReadyTime = 10
                _DexClient.MaxWait4RespTime = 10

                If _DexClient.Connected And _DexClient.ReadyToSend Then
                    WriteLog(cSource & "Start send data")

                    Do While Lci <= 3

                        Lci = Lci + 1

                        ' Each attempt first runs CheckConn, which may drop and rebuild the
                        ' client. Connect enforces the retry interval, so within one call a
                        ' rebuild normally reaches the server at most once.
                        If CheckConn(cSource, Lci) Then
                            WriteLog(cSource & "CHECKCONN OK, trying " & Lci.ToString)

                            If _DexClient.SendData(DexCmd) Then
                                WriteLog(cSource & "Senddata OK, trying " & Lci.ToString)
                                ' A successful send resets _LastNegCheck to the far-future date,
                                ' which CheckConn treats as "no failed check pending".
                                _LastNegCheck = New DateTime(2100, 1, 1)

                                Exit Do
                            End If

                            WriteLog(cSource & "Senddata FAILED, trying " & Lci.ToString)
                            ' Records the failure time; CheckConn forces a reconnect once this is
                            ' more than 120 seconds old.
                            _LastNegCheck = Now()
                        Else
                            WriteLog(cSource & "CHECKCONN FAILED, trying " & Lci.ToString)
                            _LastNegCheck = Now()
                        End If

                    Loop


                    ' The result is read from the client's last exchange, whether or not one of
                    ' the attempts above reported success.
                    If _DexClient.LastRetCode >= 0 Then
                        Dim msg As String = _DexClient.LastRetMessage

                        _DataResponse = _DexClient.LastResponse.MyClone

                        _RangeFrom = _DataResponse.RangeFrom
                        _RangeTo = _DataResponse.RangeTo
                        _RangeTotal = _DataResponse.RangeTotal

                        Select Case _DataResponse.ReturnCode
                            Case 1
                                SendCommand = True
                            Case Else
                                SendCommand = False

                        End Select

                        If DecryptResponse(_DataResponse, _UsrPwd) Then

                            _ResObjType = _DataResponse.DataType
                            ' Unlike UserLogIn, every payload type, including error payloads, is
                            ' stored in Base64 raw form.
                            _ResData = _DataResponse.RawDataB64

                        Else
                            msg = "Die empfangenen Daten konnten nicht entschlüsselt werden"

                            WriteLog(cSource & "Client-Decryption ERROR!")

                            Dim ClientError As New TmxCommonRetCode(901, "Clientseitiger Verbinungsfehler", msg, True, "Fehler bei der Datenabfrage", MsgBoxStyle.Exclamation)

                            _ResObjType = ClientError.DexDataType
                            _ResData = ClientError.ToString(3)
                        End If

                    Else
                        Dim msg = "[" & _DexClient.LastRetCode.ToString & "] -> " & _DexClient.LastRetMessage

                        WriteLog(cSource & "Client Connection ERROR: """ & msg & """")
                        Dim ClientError As New TmxCommonRetCode(900, "Clientseitiger Verbinungsfehler", msg, True, "Fehler bei der Datenabfrage", MsgBoxStyle.Exclamation)

                        _ResObjType = ClientError.DexDataType
                        _ResData = ClientError.ToString(3)

                    End If

                Else
                    WriteLog(cSource & "Connection not ready")
                    Return False
                End If

            End If

        Catch ex As Exception

            WriteLog(cSource & "EXCEPTION: [" & ex.GetType.Name & "] --  " & ex.Message)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Decrypts a response that reached the caller outside this connection, given as a transfer
    ''' string. It uses the stored password hash and returns False if parsing, decryption or
    ''' anything else fails.
    ''' </summary>
    Public Function DecryptExternalResponse(ByVal DataString As String, ByRef ObjType As String, ByRef ResltData As String) As Boolean
        Try
            Dim exresp As New KsDexResponse
            If exresp.FromTransferString(DataString) = False Then
                Return False
            End If

            If DecryptResponse(exresp, _UsrPwd) = False Then Return False

            ObjType = exresp.DataType
            ResltData = exresp.RawDataB64

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same as the three-argument form, but on success stores the type and data in the result
    ''' fields; on failure the fields are left as they were.
    ''' </summary>
    Public Function DecryptExternalResponse(ByVal DataString As String) As Boolean
        Dim ObjType As String = String.Empty
        Dim ResltData As String = String.Empty
        If DecryptExternalResponse(DataString, ObjType, ResltData) Then
            _ResObjType = ObjType
            _ResData = ResltData
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Hashes the given password the same way UserLogIn prepares _UsrPwd, but with KsSvrHashCodes;
    ''' the ComputeSHA1 result is not checked, and an exception returns an empty string.
    ''' </summary>
    Public Function GenPwdHsh(ByVal Pwd As String) As String
        Try
            Dim shc As New KsSvrHashCodes
            shc.DataToHashUCString = Pwd
            shc.ComputeSHA1()

            Return shc.HashAsBase64

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Decrypts the whole stream content with a key made from _UsrPwd; any failure returns an empty
    ''' array rather than throwing.
    ''' </summary>
    Public Function DecryptData(ByVal MemStrm As IO.MemoryStream) As Byte()
        Dim Decrypted As IO.MemoryStream = Nothing
        Try
            Decrypted = New IO.MemoryStream(KsSvrCrypt.DecryptData(MemStrm.ToArray, KsSvrCrypt.KsSvrMakeKeyS(_UsrPwd)))

            Return Decrypted.ToArray

        Catch ex As Exception
            Return New Byte() {}
        Finally
            If Decrypted IsNot Nothing Then
                Try
                    Decrypted.Close()
                Catch ex As Exception

                End Try
                Try
                    Decrypted.Dispose()
                Catch ex As Exception

                End Try
                Decrypted = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Encrypts the whole stream content with a key made from _UsrPwd; any failure returns an empty
    ''' array rather than throwing.
    ''' </summary>
    Public Function EncryptData(ByVal MemStrm As IO.MemoryStream) As Byte()
        Dim Encrypted As IO.MemoryStream = Nothing
        Try
            Encrypted = New IO.MemoryStream(KsSvrCrypt.EncryptData(MemStrm.ToArray, KsSvrCrypt.KsSvrMakeKeyS(_UsrPwd)))

            Return Encrypted.ToArray

        Catch ex As Exception
            Return New Byte() {}
        Finally
            If Encrypted IsNot Nothing Then
                Try
                    Encrypted.Close()
                Catch ex As Exception

                End Try

                Try
                    Encrypted.Dispose()
                Catch ex As Exception

                End Try

                Encrypted = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Checks and decodes one in-memory progress result into the result fields. Encrypted data
    ''' needs two matching hashes: one over the encrypted bytes (CryptHash) and one over the
    ''' decrypted bytes (DataHash). Because Data is ByRef, the caller's stream is replaced by the
    ''' decrypted one.
    ''' </summary>
    Public Function DecodeProgressData(ByRef Data As IO.MemoryStream, ByVal ResInf As TmxProgressResultInfoSet) As Boolean
        Try
            ' If hashing fails, GenHashCode returns an empty string, which then fails any
            ' non-empty expected hash.
            Dim DatHash As String = GenHashCode(Data)

            If ResInf.IsCrypted Then
                'Hashcode überprüfen
                If ResInf.CryptHash <> DatHash Then Return False

                ' An empty array from DecryptData yields an empty stream whose hash normally fails
                ' the DataHash test below.
                Data = New IO.MemoryStream(DecryptData(Data))
                DatHash = GenHashCode(Data)

                If DatHash <> ResInf.DataHash Then Return False

                ' Text types are decoded with their encoding (ASCII, UTF-16, UTF-8); blob and
                ' untyped data become Base64. Any other native type leaves _ResData as it was but
                ' still sets the type and returns True.
                Select Case ResInf.NativeDataType

                    Case TmxPrgHdrNativeType.dtnTextA
                        _ResData = New System.Text.ASCIIEncoding().GetString(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnBlob
                        _ResData = Convert.ToBase64String(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnNone
                        _ResData = Convert.ToBase64String(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnTextU16
                        _ResData = New System.Text.UnicodeEncoding().GetString(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnTextU8
                        _ResData = New System.Text.UTF8Encoding().GetString(Data.ToArray)

                End Select
                _ResObjType = ResInf.DataType
                Return True

            Else
                ' Unencrypted data is only hash-checked when the header carries a DataHash; an
                ' empty DataHash accepts the data as it is.
                If String.IsNullOrEmpty(ResInf.DataHash) = False Then

                    If ResInf.DataHash <> DatHash Then Return False
                End If

                Select Case ResInf.NativeDataType

                    Case TmxPrgHdrNativeType.dtnTextA
                        _ResData = New System.Text.ASCIIEncoding().GetString(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnBlob
                        _ResData = Convert.ToBase64String(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnNone
                        _ResData = Convert.ToBase64String(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnTextU16
                        _ResData = New System.Text.UnicodeEncoding().GetString(Data.ToArray)
                    Case TmxPrgHdrNativeType.dtnTextU8
                        _ResData = New System.Text.UTF8Encoding().GetString(Data.ToArray)

                End Select
                _ResObjType = ResInf.DataType
                Return True

            End If


        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Handles blob-file results that arrive in chunks: each call decrypts its chunk if needed and
    ''' appends it to the current blob file. With ObjIsReady set, the call publishes the finished
    ''' file and starts a new file name for the next blob.
    ''' </summary>
    Public Function DecodeProgressData(ByVal Data As Byte(), ByVal ResInf As TmxProgressResultInfoSet, ByVal ObjIsReady As Boolean) As Boolean
        Try
            ' Only dtnBlobFile is accepted; the stream overload handles every other native type.
            If ResInf.NativeDataType <> TmxPrgHdrNativeType.dtnBlobFile Then Return False

            If ResInf.IsCrypted Then
                Data = KsSvrCrypt.DecryptData(Data, KsSvrCrypt.KsSvrMakeKeyS(_UsrPwd))
            End If

            'always write data into "blob"-file, to allow to serialize them, if necessary

            If ObjIsReady Then       'NO additional call for serialisation by host application necessary

                ' A final call without data still publishes whatever earlier chunks wrote; if no
                ' chunk was ever written, the reported file may not exist.
                If Data IsNot Nothing Then
                    If String.IsNullOrEmpty(_BlobFileName) Then _BlobFileName = GetNewFileName()

                    If WriteBlobData(Data, _BlobFileName) = False Then
                        Return False
                    End If
                End If

                ' The "BLOB!" prefix tells callers that _ResData holds a file path, not the data
                ' itself.
                _ResObjType = "BLOB!" & ResInf.DataType
                _ResData = _BlobFileName
                ' A fresh name is drawn at once, so the next blob never appends to a file already
                ' handed to the caller.
                _BlobFileName = GetNewFileName()

                Return True

            Else
                If String.IsNullOrEmpty(_BlobFileName) Then _BlobFileName = GetNewFileName()

                Return WriteBlobData(Data, _BlobFileName)
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes blob files from the TmxCltBlobs folder under the temp path; by default only the
    ''' ".BLOB" files named by GetNewFileName, with AllFiles every file. A missing folder counts as
    ''' success.
    ''' </summary>
    Public Function ClearBlobFolder(ByVal AllFiles As Boolean) As Boolean
        Try
            'Löschen der Temp-Datei-Folder
            Dim BlobFld As String = Path.GetTempPath & "TmxCltBlobs\"

            Dim DrBlbFl As New DirectoryInfo(BlobFld)
            If Not DrBlbFl.Exists Then Return True

            Dim SchFltr As String = "*.BLOB"      'Default is fileExtension 
            If AllFiles Then SchFltr = "*.*"


            Dim delFlArr As FileInfo() = DrBlbFl.GetFiles(SchFltr)

            ' An exception on one file, such as one still in use, ends the loop and returns False;
            ' files deleted before it stay deleted.
            For Each DlFile As FileInfo In delFlArr
                DlFile.Delete()
            Next

            DrBlbFl = Nothing

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ClearBlobFolder() As Boolean
        Return ClearBlobFolder(False)
    End Function


    ''' <summary>
    ''' Deletes whatever _BlobFileName currently names; after a finished blob this is the new,
    ''' unwritten name, so the call then returns False unless chunks have already been appended to
    ''' it.
    ''' </summary>
    Public Function DeleteActualBlob() As Boolean
        Try
            Dim ActBlob As New FileInfo(_BlobFileName)
            If Not ActBlob.Exists Then Return False

            ActBlob.Delete()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region


#Region "Eigene private Funktionen"

    ''' <summary>
    ''' The random name from Path.GetRandomFileName gets the ".BLOB" extension, which matches the
    ''' default filter of ClearBlobFolder.
    ''' </summary>
    Private Function GetNewFileName() As String
        Try
            Return Path.GetTempPath & "TmxCltBlobs\" & Path.GetFileNameWithoutExtension(Path.GetRandomFileName) & ".BLOB"
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Reads up to Count bytes from offset Start of the current blob file and sets Read to the
    ''' number actually read, or -1 on error. The returned array always has Count bytes; for
    ''' example, Count 4096 with 1000 bytes left gives Read = 1000 and zeros after the data.
    ''' </summary>
    Private Function ReadBlobData(ByVal Start As Integer, ByVal Count As Integer, ByRef Read As Integer) As Byte()
        Dim blbstrm As FileStream = Nothing
        Dim BufferStream As MemoryStream = Nothing

        Try
            Dim FlInf As New FileInfo(_BlobFileName)
            If Not FlInf.Exists() Then
                Throw New ApplicationException("BLOB-file don't exists (anymore?)")
            End If

            blbstrm = New FileStream(_BlobFileName, FileMode.Open, FileAccess.Read)

            blbstrm.Position = Start

            ' Count 0 gives an array with upper bound -1, which is an empty array.
            Dim buffer(Count - 1) As Byte

            Read = blbstrm.Read(buffer, 0, Count)


            BufferStream = New MemoryStream(buffer)

            Return BufferStream.ToArray
        Catch ex As Exception
            Read = -1
            Return New Byte() {}
        Finally
            If blbstrm IsNot Nothing Then
                Try
                    blbstrm.Close()
                Catch ex As Exception
                End Try

                Try
                    blbstrm.Dispose()
                Catch ex As Exception
                End Try
                blbstrm = Nothing
            End If
            If BufferStream IsNot Nothing Then
                Try
                    BufferStream.Close()
                Catch ex As Exception
                End Try
                Try
                    BufferStream.Dispose()
                Catch ex As Exception
                End Try
                BufferStream = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates the folder if needed and opens the file in Append mode, so repeated calls with the
    ''' same name add chunk after chunk; an empty Data array only creates the file.
    ''' </summary>
    Private Function WriteBlobData(ByVal Data As Byte(), ByVal FileName As String) As Boolean
        Dim blbstrm As FileStream = Nothing

        Try
            Dim Fi As New FileInfo(FileName)
            If Not Fi.Directory.Exists Then Fi.Directory.Create()

            blbstrm = New FileStream(FileName, FileMode.Append, FileAccess.Write)
            Fi = Nothing

            blbstrm.Write(Data, 0, Data.Length)
            blbstrm.Flush()

            Return True

        Catch ex As Exception
            Return False
        Finally
            If blbstrm IsNot Nothing Then
                Try
                    blbstrm.Close()
                Catch ex As Exception
                End Try
                Try
                    blbstrm.Dispose()
                Catch ex As Exception
                End Try
                blbstrm = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Connect creates and connects a new client unless the retry interval, invalid address or
    ''' credentials, or an already connected client stop it. A client found disconnected is dropped
    ''' and replaced. Every attempt that passes the retry check refreshes _LastConnRetry, including
    ''' ones rejected for bad address or credentials.
    ''' </summary>
    Private Sub Connect(ByVal CnnTmeOut As Integer)

        Dim cSource = _IdStr & "TmxDbSvrConn.Connect: "

        If IsDisposed Then Return

        WriteLog(cSource & "Start Connect")

        ' Example: with an interval of 15 seconds and a last attempt 10 seconds ago, the call
        ' returns at once without touching the client or _LastConnRetry.
        If _ConnRetry > 0 Then
            'Do not retry connecting before the retry interval has elapsed

            Dim ReCntTmeSpn As TimeSpan = Now().Subtract(_LastConnRetry)
            If ReCntTmeSpn.TotalSeconds < _ConnRetry Then
                WriteLog(cSource & "Reconnect timespan")
                Return
            End If
        End If

        Try
            If _RemIP.Length < 7 Or _RemPort < 1 Then
                WriteLog(cSource & "Connect data error: """ & _RemIP & ":" & _RemPort.ToString)
                _ConnEstablished = False
                Return
            End If


            ' Both the user name and the password hash must be set; UserLogIn is the usual way to
            ' fill them.
            If _UsrNme.Length = 0 Or _UsrPwd.Length = 0 Then
                WriteLog(cSource & "Username error: """ & _UsrNme & ", pwd-len: " & _UsrPwd.Length.ToString)
                _ConnEstablished = False
                Return
            End If


            If _DexClient IsNot Nothing Then
                If _DexClient.Connected Then
                    WriteLog(cSource & "Connection allready exists")
                    ' A log file name set after connecting only reaches an existing client here.
                    _DexClient.LogFileName = LogFileName

                    _ConnEstablished = True
                    Return

                Else
                    _ConnEstablished = False
                    DropClient()
                End If
            End If

            If _DexClient Is Nothing Then
                ' A failed ConnectToServer leaves this unconnected client in _DexClient; the next
                ' Connect drops it through the branch above and builds a new one.
                _DexClient = New KsDexClientSync(_Wait4ReadyTime, _Wait4RespTime, False, LogFileName)

                ' Locking the new client keeps Disconnect, which locks the same object, from
                ' tearing it down while it is still being set up.
                SyncLock _DexClient

                    _DexClient.MaxWait4RespTime = _Wait4RespTime        'Max. time (sec) to wait after sending data for a response
                    _DexClient.MaxWait4ReadyTime = _Wait4ReadyTime      'Max. time (sec) to take after connection is established until the client is really communicating

                    If _DexClient.ConnectToServer(_RemIP, _RemPort, False, CnnTmeOut) Then

                        _ConnEstablished = True

                        _DebugLocalEP = _DexClient.LocalEndPoint

                        ' The client-level login uses the user name and password hash, although it
                        ' is gated on the connection name and password; its result is only
                        ' reported, not stored in _UsrLogIn.
                        If _ConnNme.Length > 0 And _ConnPwd.Length > 0 Then
                            If _DexClient.UserLogIn(_UsrNme, _UsrPwd) Then
                                If _DexClient.LastRetCode = 1 Then
                                    'Eingeloggt - richtiger Pwd

                                Else
                                    If ShowMessageBoxes Then
                                        MsgBox(cSource & "Not logged in. UserID: """ & _ConnNme & """, Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage, MsgBoxStyle.Critical, cSource)
                                    Else
                                        _Logger.AddTraceEntry(cSource & "Not logged in. UserID: """ & _ConnNme & """, Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage)
                                    End If

                                End If
                            Else
                                If ShowMessageBoxes Then
                                    MsgBox(cSource & "Not logged in. UserID: """ & _ConnNme & """, Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage, MsgBoxStyle.Critical, cSource)
                                Else
                                    _Logger.AddTraceEntry(cSource & "Not logged in. UserID: """ & _ConnNme & """, Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage)
                                End If

                            End If
                        End If
                    Else
                        If ShowMessageBoxes Then
                            MsgBox("Couldn't connect to " & _RemIP & ":" & _RemPort.ToString & ", Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage, MsgBoxStyle.Critical, cSource)
                        Else
                            _Logger.AddTraceEntry(cSource & "Couldn't connect to " & _RemIP & ":" & _RemPort.ToString & ", Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage)
                        End If

                    End If

                End SyncLock
            End If
        Catch ex As Exception
            WriteLog(cSource & "ERROR: [" & ex.GetType.Name & "] --> " & ex.Message)

            ' After an exception the client reference is cleared without disposing it, so the next
            ' Connect builds a new one.
            _DexClient = Nothing

        Finally
            ' Stamped in Finally, so the early returns and exceptions inside this Try also start a
            ' new retry interval.
            _LastConnRetry = Now()
        End Try

    End Sub

    ''' <summary>
    ''' Disposes the client that is dropped and clears it; a failing Dispose is ignored
    ''' </summary>
    Private Sub DropClient()
        Try
            _DexClient.Dispose()
        Catch ex As Exception
        End Try
        _DexClient = Nothing
    End Sub

    ''' <summary>
    ''' Check if connection is ok, try to reconnect if not
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckConn(ByVal cSource As String, Trying As Integer) As Boolean

        ' CheckConn decides from the last failure time, the control connection's close time, the
        ' last return code and the control channel state whether the client is usable. If it is
        ' not, it disconnects and connects again. The result is True only when the control channel
        ' ends up connected or the client was judged usable without a reconnect.
        Dim ConnOk As Boolean = True
        Dim DoReconnect As Boolean

        Try
            If IsDisposed Then Return False


            If Trying > 0 Then
                cSource = cSource & "[CheckConn, trying: " & Trying.ToString & "]: "
            Else
                cSource = cSource & "[CheckConn]: "
            End If

            WriteLog(cSource & """CheckConn"" started")

            ' _LastNegCheck holds a far-future date while no failed check is pending, so the
            ' 120-second test below only fires once a failure is more than two minutes old.
            DoReconnect = False

            'Will be checked if previous processing checked the connection with an non OK status

            If (Now().Subtract(_LastNegCheck).TotalSeconds > 120) Then

                WriteLog(cSource & "Reconn (not pos. action)")

                DoReconnect = True

            End If

            If _DexClient IsNot Nothing Then
                ' Example: if the control connection is due to close in 8 seconds, a reconnect is
                ' forced now instead of letting the next send run into the closing connection.
                If _DexClient.CtrlConnCloseTime.Subtract(Now()).TotalSeconds < 10 Then
                    WriteLog(cSource & "Reconn (Ctrl-Close-Time)")

                    DoReconnect = True

                End If
            End If

            If Not DoReconnect Then
                If _DexClient IsNot Nothing Then        'Only if client allready exists...
                    ' A non-negative return code with a connected control channel counts as
                    ' healthy and ends the check at once.
                    If _DexClient.LastRetCode >= 0 And _DexClient.ControlChannelState = KsDexClntChannelStates.Connected Then
                        _LastNegCheck = New DateTime(2100, 1, 1)
                        _ConnEstablished = True
                        ConnOk = True
                        WriteLog(cSource & "Connection OK (1)")
                        Return ConnOk
                    Else
                        Select Case _DexClient.LastRetCode

                            ' These return codes drop the client at once; the reconnect below then
                            ' starts from an empty client.
                            Case -10000, -9999, -3, -13, -23, -33, -43
                                WriteLog(cSource & "Connection NOT ok (Ret.: " & _DexClient.LastRetCode.ToString & ")")

                                DoReconnect = True              'Reconnectversuch
                                _ConnEstablished = False

                                DropClient()


                            ' Positive codes keep the client and skip the reconnect, but mark the
                            ' connection as not established, so the channel-state check below
                            ' decides the result.
                            Case Is > 0
                                WriteLog(cSource & "Connection OK, soft failures (Ret.: " & _DexClient.LastRetCode.ToString & ")")
                                _ConnEstablished = False
                                DoReconnect = False

                            Case Is < 0
                                WriteLog(cSource & "Connection OK, others (Ret.: " & _DexClient.LastRetCode.ToString & ")")

                                DoReconnect = True
                                _ConnEstablished = True

                        End Select


                        If Not DoReconnect Then
                            Select Case _DexClient.ControlChannelState
                                ' Error or closing states report failure without a reconnect and
                                ' record the failure time, but only if no earlier failure is
                                ' already pending.
                                Case KsDexClntChannelStates.ConnectionError, KsDexClntChannelStates.Disconnecting, KsDexClntChannelStates.DisconnectNow, KsDexClntChannelStates.DisconnectError
                                    DoReconnect = False
                                    ConnOk = False
                                    _ConnEstablished = False
                                    WriteLog(cSource & "Connection OK but check-ERRORS (" & _DexClient.ControlChannelState.ToString & ")")
                                    If _LastNegCheck > Now() Then _LastNegCheck = Now()

                                ' Idle or closed states need a fresh connection.
                                Case KsDexClntChannelStates.NoConnection, KsDexClntChannelStates.Disconnected, KsDexClntChannelStates.ReadyToConnect, KsDexClntChannelStates.Disposed
                                    WriteLog(cSource & "Connection OK no check-ERRORS")
                                    DoReconnect = True
                                    _ConnEstablished = False

                                Case Else
                                    'Do nothing, assume processing ok

                            End Select


                        End If


                    End If

                Else
                    WriteLog(cSource & "Start try reconnect")

                    ' Without a client, Connect alone is tried here; it may return early inside
                    ' the retry interval, and then the check fails.
                    Connect(_ConnTimeOut)


                    If _DexClient IsNot Nothing Then
                        If _DexClient.ControlChannelState <> KsDexClntChannelStates.Connected Then
                            WriteLog(cSource & "Reconnect FAILED")
                            _ConnEstablished = False
                            ConnOk = False

                        End If
                    Else
                        WriteLog(cSource & "Reconnect OK")
                        _ConnEstablished = False
                        ConnOk = False

                    End If

                End If
            End If


            If DoReconnect Then
                WriteLog(cSource & "Try to reconnect")

                If _DexClient IsNot Nothing Then
                    WriteLog(cSource & "Try to reconnect - start disconnect-routine")

                    ' Disconnect clears _DexClient, so the following Connect always builds a new
                    ' client.
                    Disconnect()


                    WriteLog(cSource & "Try to reconnect - disconnect-routine finished")

                End If

                WriteLog(cSource & "Try to reconnect - start to connect")

                Connect(_ConnTimeOut)

                WriteLog(cSource & "Try to reconnect - CONNECT-routine finished")

                If _DexClient IsNot Nothing Then
                    ' After a rebuild, only a connected control channel counts as success.
                    ConnOk = (_DexClient.ControlChannelState = KsDexClntChannelStates.Connected)

                    _ConnEstablished = ConnOk

                Else
                    _ConnEstablished = False
                    ConnOk = False

                End If
            Else
                If ConnOk Then
                    _ConnEstablished = True
                End If
            End If


        Catch ex As Exception
            WriteLog(cSource & "ERROR [" & ex.GetType.ToString & "] " & ex.Message)
            ConnOk = False
        Finally
            If ConnOk Then
                ' Any successful check clears the pending failure time, so the 120-second rule
                ' starts again from the next failure.
                _LastNegCheck = New DateTime(2100, 1, 1)

                WriteLog(cSource & "Conn.-check successfull")
            End If

            CheckConn = ConnOk
        End Try

    End Function

    ''' <summary>
    ''' A simple reconnect, that does not initiate a disconnect/connect process of the underlaying 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReConnect(ByVal WithMsgBox As Boolean) As Boolean
        If IsDisposed Then Return False
        Return ReConnect(WithMsgBox, _ConnTimeOut)
    End Function

    ''' <summary>
    ''' A simple reconnect, that does not initiate a disconnect/connect process of the underlaying 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReConnect(ByVal WithMsgBox As Boolean, ByVal CnnTmeOut As Integer) As Boolean

        Dim cSource = _IdStr & "TmxDbSvrConn.ReConnect: "

        Try
            If IsDisposed Then Return False
            ' Set early so that paths ending without an explicit value report success; the login
            ' result below overrides it.
            ReConnect = True

            If _RemIP.Length < 7 Or _RemPort < 1 Then
                _UsrLogIn = False
                _ConnEstablished = False
                Return False
            End If


            If _UsrNme.Length = 0 Or _UsrPwd.Length = 0 Then
                _UsrLogIn = False
                _ConnEstablished = False
                Return False
            End If

            Try


                If _DexClient IsNot Nothing Then
                    If _DexClient.Connected Then
                        _DexClient.DisconnectFromServer()
                        _DexClient = Nothing
                    Else

                        DropClient()

                    End If
                End If
            Catch ex As Exception
                ' If tearing down the old client throws, the call gives up and leaves _DexClient
                ' as it was.
                Return False
            End Try


            _UsrLogIn = False
            _ConnEstablished = False

            If _DexClient Is Nothing Then
                ' This client is created without a log file name, unlike the one created by
                ' Connect.
                _DexClient = New KsDexClientSync(_Wait4ReadyTime, _Wait4RespTime, False)
                SyncLock _DexClient

                    If _DexClient.ConnectToServer(_RemIP, _RemPort, False, CnnTmeOut) Then
                        _ConnEstablished = True


                        Dim LgnCmd As New KsDexRequest
                        With LgnCmd
                            .Command = "TmxFClt/1.0/User/?/LogIn"

                            If UserName.IndexOf("@") < 0 Then
                                .UserID = UserName & "@" & UserCompany
                            Else
                                .UserID = UserName
                            End If

                            .DataUTF8 = Convert.ToBase64String(TmxCrytography.GetRndByteArray(128))
                        End With

                        If EncryptRequest(LgnCmd, _UsrPwd) Then

                            If _DexClient.Connected And _DexClient.ReadyToSend Then
                                _UsrLogIn = False

                                ' Short limits keep the login quick; the configured wait times are
                                ' restored right after the send.
                                _DexClient.MaxWait4ReadyTime = 3
                                _DexClient.MaxWait4RespTime = 3

                                _DexClient.SendData(LgnCmd)

                                _DexClient.MaxWait4ReadyTime = _Wait4ReadyTime
                                _DexClient.MaxWait4RespTime = _Wait4RespTime

                                If _DexClient.LastRetCode >= 0 Then
                                    _DataResponse = _DexClient.LastResponse.MyClone
                                    Select Case _DataResponse.ReturnCode
                                        Case 1
                                            ReConnect = True
                                            _UsrLogIn = True
                                        Case Else
                                            ReConnect = False
                                            _UsrLogIn = False
                                    End Select

                                    If DecryptResponse(_DataResponse, _UsrPwd) Then
                                        _ResObjType = _DataResponse.DataType
                                        If _DataResponse.DataType.ToLower = "gwerror" Then
                                            _ResData = _DataResponse.DataUTF8
                                        Else
                                            _ResData = _DataResponse.RawDataB64

                                        End If
                                    Else
                                        Dim msg As String = "Die empfangenen Daten konnten nicht entschlüsselt werden"
                                        Dim ClientError = New TmxCommonRetCode(901, "Clientseitiger Verbinungsfehler", msg, True, "Fehler bei der Datenabfrage", MsgBoxStyle.Exclamation)

                                        _ResObjType = ClientError.DexDataType
                                        _ResData = ClientError.ToString(3)

                                    End If

                                Else
                                    ' A failed exchange is stored as error code 900 and counts as
                                    ' neither connected nor logged in, even though the socket
                                    ' connect itself succeeded.
                                    Dim msg = "[" & _DexClient.LastRetCode.ToString & "] -> " & _DexClient.LastRetMessage

                                    Dim ClientError = New TmxCommonRetCode(900, "Clientseitiger Verbinungsfehler", msg, True, "Fehler bei der Datenabfrage", MsgBoxStyle.Exclamation)

                                    _ResObjType = ClientError.DexDataType
                                    _ResData = ClientError.ToString(3)

                                    _UsrLogIn = False
                                    _ConnEstablished = False
                                    ReConnect = False

                                End If

                            Else
                                ReConnect = False
                            End If

                        Else
                            ' Encryption failure leaves the new client connected but not logged
                            ' in.
                            _UsrLogIn = False
                            Return False
                        End If

                    Else
                        _ConnEstablished = False
                        _UsrLogIn = False
                        If ShowMessageBoxes Then
                            MsgBox("Couldn't connect to " & _RemIP & ":" & _RemPort.ToString & ", Ret.-Code: " & _DexClient.LastRetCode.ToString & ", message: " & _DexClient.LastRetMessage, MsgBoxStyle.Critical, cSource)
                        End If


                        Return False
                    End If

                End SyncLock
            End If
        Catch ex As Exception
            ' An exception drops the client reference without disposing it.
            _DexClient = Nothing

            Return False
        Finally
            _LastConnRetry = Now()
        End Try
    End Function


    ''' <summary>
    ''' Logs out at client level when a connection name and password are set, disconnects and clears
    ''' the client. _ConnEstablished is always False afterwards, even after an exception.
    ''' </summary>
    Public Sub Disconnect()

        Dim cSource = _IdStr & "TmxDbSvrConn.Disconnect: "

        Try
            If IsDisposed Then Return

            If _DexClient IsNot Nothing Then

                SyncLock _DexClient

                    Select Case _DexClient.LastRetCode
                        ' For these return codes no logout is sent; the client is only
                        ' disconnected.
                        Case -23, -33, -43

                        Case Else

                            If _ConnNme.Length > 0 And _ConnPwd.Length > 0 Then
                                _DexClient.UserLogOut(_UsrNme, _UsrPwd)

                            End If


                    End Select

                    _DexClient.DisconnectFromServer()
                End SyncLock

                _DexClient = Nothing
            End If

        Catch ex As Exception
            _DexClient = Nothing

            _ConnEstablished = False
        Finally
            _ConnEstablished = False
        End Try

    End Sub

    ''' <summary>
    ''' EncryptRequest turns the Base64 password hash into a 32-byte key, re-encodes it as Base64
    ''' and encrypts the request in place. A blank hash leaves the request unencrypted and returns
    ''' True; an invalid Base64 hash throws inside and returns False.
    ''' </summary>
    Private Function EncryptRequest(ByRef Request As KsDexRequest, ByVal PwdHash As String) As Boolean
        Try
            EncryptRequest = True

            If (String.Empty & PwdHash).Trim.Length > 0 Then

                Dim hshkey As String = Convert.ToBase64String(KsSvrCrypt.KsSvrMakeKeyOfData(Convert.FromBase64String(PwdHash), 32))
                EncryptRequest = KsDexHelpers.EncryptData(hshkey, Request)

            End If

        Catch ex As Exception
            WriteLog("ENCRYPT-ERROR: [" & ex.GetType.Name & "] --> " & ex.Message)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Only responses marked with the exact cipher name "DexStandardCrpyt_01" are decrypted, using
    ''' the same key derivation as EncryptRequest; any other value leaves the response unchanged and
    ''' returns True.
    ''' </summary>
    Private Function DecryptResponse(ByRef Response As KsDexResponse, ByVal PwdHash As String) As Boolean
        Dim hshKey As String

        Try
            DecryptResponse = True
            If Response.DataCryption = "DexStandardCrpyt_01" Then

                hshKey = Convert.ToBase64String(KsSvrCrypt.KsSvrMakeKeyOfData(Convert.FromBase64String(PwdHash), 32))

                DecryptResponse = KsDexHelpers.DecryptData(hshKey, Response)

            End If

        Catch ex As Exception
            WriteLog("DECRYPT-ERROR: [" & ex.GetType.Name & "] --> " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Liest den Inhalt eines Stream und bildet dessen SHA1- hashkode
    ''' </summary>
    ''' <param name="MemStrm">Der Stream</param>
    ''' <returns>Der SHA1-Hash-Kode als String (base64-codiert)</returns>
    ''' <remarks></remarks>
    Private Function GenHashCode(ByRef MemStrm As IO.MemoryStream) As String
        ' An empty result signals failure and never matches a real hash, so callers comparing
        ' hashes reject the data.
        Try
            Dim hshcls As New KsSvrHashCodes
            hshcls.DataToHashByteA = MemStrm.ToArray

            If hshcls.ComputeSHA1 = True Then
                Return hshcls.HashAsBase64
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            Return String.Empty

        End Try

    End Function

    ''' <summary>
    ''' Appends one timestamped UTF-8 line to _LogFileName, creating the file and its folder if
    ''' missing. Without a file name it does nothing, and every error is swallowed so logging never
    ''' breaks the caller.
    ''' </summary>
    Private Sub WriteLog(ByVal Text As String)
        Dim MyStream As FileStream = Nothing
        Dim winStream As StreamWriter = Nothing

        Try
            If String.IsNullOrEmpty(_LogFileName) Then Return

            Dim loFileInf As New System.IO.FileInfo(_LogFileName)

            If Not loFileInf.Exists Then
                If Not loFileInf.Directory.Exists Then
                    loFileInf.Directory.Create()
                End If

                MyStream = New FileStream(_LogFileName, IO.FileMode.Create)
            Else
                MyStream = New FileStream(_LogFileName, IO.FileMode.Append)
            End If

            winStream = New StreamWriter(MyStream, New System.Text.UTF8Encoding())

            loFileInf = Nothing

            ' The escaped pattern appends a literal " -> " after the time, giving lines of the
            ' form "dd/MM/yy HH:mm:ss.fff -> text".
            Text = Now().ToString("dd/MM/yy HH:mm:ss.fff\ \-\>\ ") & Text

            winStream.WriteLine(Text)


        Catch ex As Exception

        Finally

            ' The nested Try/Finally blocks make each close step run even if the one before
            ' throws.
            If winStream IsNot Nothing Then

                Try

                    winStream.Flush()

                Finally
                    Try

                        winStream.Close()

                    Finally
                        Try

                            winStream.Dispose()

                        Finally


                            winStream = Nothing

                        End Try

                    End Try

                End Try

            End If
            If MyStream IsNot Nothing Then

                Try


                    If MyStream.CanWrite Then

                        Try

                            MyStream.Flush()

                        Finally
                            Try

                                MyStream.Close()

                            Catch ex As Exception
                            End Try

                        End Try

                    End If

                Finally
                    Try

                        MyStream.Dispose()

                    Finally

                        MyStream = Nothing

                    End Try

                End Try

            End If

        End Try

    End Sub

#End Region

#Region " Dispose Protector without Finalize "

    ' IDisposable Pattern Implementation (The Dispose method will provide deterministic dispose of unmanaged resources)

    ' To detect redundant calls
    Private _disposedValue As Boolean = False
    ''' <summary>
    ''' Read by nearly every public method, which then does nothing or returns False once the object
    ''' is disposed.
    ''' </summary>
    Public Property IsDisposed() As Boolean
        Get
            Return _disposedValue
        End Get
        Private Set(ByVal value As Boolean)
            _disposedValue = value
        End Set
    End Property

    'Dispose(false)    by Finalize
    'Dispose(true)     by Dispose
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Stopping happens only on the first call; later calls just set the flag again.
        If Not _disposedValue Then
            If disposing Then
                'Stops the current thread
                If _DexClient IsNot Nothing Then
                    ' The stop flag is only raised here when a client exists; in either case a
                    ' running worker is forced down through the base Stop below.
                    _StopWork = True
                    _DexClient.Dispose()
                End If

                If Not MyBase.IsCompleted Then
                    MyBase.Stop()
                End If
            End If
        End If
        ' Note that this is not thread safe.
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        'Call the Dispose Overload with a "TRUE" parameter
        Dispose(True)
        ' No finalizer is declared here, so this only removes whatever finalization the base class
        ' may register.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
