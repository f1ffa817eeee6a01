' Sends one block of data to an HTTP URL as a POST on a background thread, then polls the same URL
' with progress requests until the server reports the task as finished, failed or trashed,
' collecting the data packages it returns. SendDataAsync resets the per-job state and starts
' HandleHttpRequest. HandleHttpRequest calls SendRequest once and then SendPrgrReq in a loop,
' pacing the calls by one of two wait times. Both kinds of request go through a shared
' KsHttpTcpClient that can stay open between jobs. Callers poll IsReady, the return codes and
' GetReceivedData from their own thread, and can end the loop with AbortRequest, SoftAbort or
' StopThread.
Imports System.Threading
Imports System.Net.Sockets
Imports ObleZa.Common.Server.TCP

Namespace Http

    ''' <summary>
    ''' One instance runs one job at a time: _MyThread is set while a job runs and is cleared by the
    ''' worker when it ends, and SendDataAsync refuses to start while it is set.
    ''' </summary>
    Public Class KsHttpPrgrClient

#Region "   Privatevariables for Properties"
        ''' <summary>
        ''' Default user agent sent with the first request, built from the four-part version of the
        ''' assembly holding this class; the UserAgent setter restores it whenever an empty value is
        ''' assigned.
        ''' </summary>
        Private _MyUserAgent As String = "OBLEZA HTTP-Client Progresshandling, Vers.: " & _
            System.Reflection.Assembly.GetAssembly(Me.GetType()).GetName().Version().ToString(4)
        ''' <summary>
        ''' Seconds, kept within 5 to 120 by HttpTimeOut and multiplied by 1000 when the TCP client
        ''' is created.
        ''' </summary>
        Private _TimeOut As Integer = 5
        ''' <summary>
        ''' Pause in milliseconds before the next progress request after a new package arrived.
        ''' </summary>
        Private _WaitTimePrgr1 As Integer = 500
        ''' <summary>
        ''' Longer pause in milliseconds, used after the server repeated the last package number.
        ''' </summary>
        Private _WaitTimePrgr2 As Integer = 2000
        ''' <summary>
        ''' Pause in force for the next wait; SendPrgrReq switches it between the two values above,
        ''' and it keeps its last value into the next job.
        ''' </summary>
        Private _WaitTimeCrnt As Integer = _WaitTimePrgr1
        Private _UserName As String = String.Empty
        Private _UserPwd As String = String.Empty
        Private _HttpReturnCode As Integer = 0
        Private _HttpReturnMsg As String = String.Empty
        Private _ReturnCode As Integer = 0
        Private _ReturnMsg As String = String.Empty
        ''' <summary>
        ''' Holds the exception that ended the worker thread; cleared at the start of each job.
        ''' </summary>
        Private _SndExcept As System.Exception = Nothing
        Private _MyThread As Thread = Nothing
        Private _ReturnedData As String = String.Empty
        Private _ReturnedType As String = String.Empty
        ''' <summary>
        ''' Set by AbortRequest; it ends the polling loop, and when it is already set as a progress
        ''' request is built, it goes to the server as AbortTask.
        ''' </summary>
        Private _Abort As Boolean = False
        ''' <summary>
        ''' Set by SoftAbort; it ends the polling loop without a return code of its own and
        ''' suppresses the -9998 code when an abort is also pending.
        ''' </summary>
        Private _SoftAbort As Boolean = False
        ''' <summary>
        ''' One GUID per instance, independent of the task ID of each job.
        ''' </summary>
        Private _InstanceID As String = System.Guid.NewGuid().ToString()
        Private _ExternalKey As String = String.Empty
        Private _StartDate As Date = Now
        Private _SendTimeSpan As TimeSpan
        ''' <summary>
        ''' Set by StopThread and never cleared in this class, so after a stop this instance refuses
        ''' new jobs, aborts and soft aborts.
        ''' </summary>
        Private _StopWork As Boolean = False
        Private _Caller As String = String.Empty
        ''' <summary>
        ''' Stays -1 until the first job starts; SendDataAsync sets both progress values to 0, and
        ''' accepted packages copy the server's current and maximum values.
        ''' </summary>
        Private _ProgressCrnt As Integer = -1
        Private _ProgressTotal As Integer = -1
        ''' <summary>
        ''' TCP connection shared by the initial request and all progress requests; created by the
        ''' worker when none exists and disposed at job end unless KeepAlive is on and
        ''' ConnectionHoldTime is above 0.
        ''' </summary>
        Private _tcpSender As KsHttpTcpClient
        Private _LingerTime As Integer = 2000
        Private _KeepAlive As Boolean = True
        Private _ConnectionHoldTime As Integer = 0
#End Region
#Region "   Privatevariables for Progress-Request"
        Private _URL As String
        Private _TaskID As String = String.Empty
        ''' <summary>
        ''' Last progress state reported by the server for an accepted or repeated package.
        ''' </summary>
        Private _TaskState As KsPrgrStates = 0
        Private _TaskDate As DateTime
        ''' <summary>
        ''' Time of the last initial send attempt or of the last accepted or repeated package.
        ''' </summary>
        Private _LastRecDate As DateTime
        ''' <summary>
        ''' Outgoing payload of the current job, copied into the body of the initial request.
        ''' </summary>
        Private _sData As IO.MemoryStream = Nothing
        Private _sDataType As String = String.Empty
        ''' <summary>
        ''' Collects the data of every accepted package in arrival order; created on the first data
        ''' and released only when the next job starts.
        ''' </summary>
        Private _rData As IO.MemoryStream = Nothing
        ''' <summary>
        ''' Set only when the server reports an error state and no error object exists;
        ''' ReceivedErrorData prefers it.
        ''' </summary>
        Private _ErrData As String = String.Empty
        Private _PrgErrObj As KsHttpErrObject = Nothing
        ''' <summary>
        ''' Read by callers on other threads; GetReceivedData hands out data only after it turns
        ''' True.
        ''' </summary>
        Private _IsReady As Boolean = False
        ''' <summary>
        ''' Number of the last accepted package; 0 at job start, so the server's first package must
        ''' carry number 1, or 0 to count as a repeat.
        ''' </summary>
        Private _LastPackage As Integer = 0
        Private _User As KsHttpUser = Nothing
#End Region

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Keeps the user whose CryptData flag decides whether request bodies are encrypted and
        ''' progress responses decrypted.
        ''' </summary>
        Public Sub New(ByVal xUsr As KsHttpUser)
            _User = xUsr
        End Sub


#Region "   Properties"
        Public ReadOnly Property InstanceID() As String
            Get
                Return _InstanceID
            End Get
        End Property

        Public Property UserName() As String
            Get
                Return _UserName
            End Get
            Set(ByVal value As String)
                ' Concatenating with an empty string turns Nothing into an empty string; unlike
                ' the other text setters this one does not trim.
                _UserName = (String.Empty & value)
            End Set
        End Property

        Public Property UserPwd() As String
            Get
                Return _UserPwd
            End Get
            Set(ByVal value As String)
                ' Nothing becomes an empty string and surrounding blanks are removed.
                _UserPwd = (String.Empty & value).Trim()
            End Set
        End Property

        Public ReadOnly Property HasException() As Boolean
            Get
                Return _SndExcept IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SendException() As System.Exception
            Get
                Return _SndExcept
            End Get
        End Property

        Public ReadOnly Property HttpReturnCode() As Integer
            Get
                Return _HttpReturnCode
            End Get
        End Property

        Public ReadOnly Property HttpReturnMessage() As String
            Get
                Return _HttpReturnMsg
            End Get
        End Property

        Public ReadOnly Property ReturnCode() As Integer
            Get
                Return _ReturnCode
            End Get
        End Property

        Public ReadOnly Property ReturnMessage() As String
            Get
                Return _ReturnMsg
            End Get
        End Property

        Public ReadOnly Property ReturnedData() As String
            Get
                Return _ReturnedData
            End Get
        End Property

        Public ReadOnly Property ReturnedDataType() As String
            Get
                Return _ReturnedType
            End Get
        End Property

        ''' <summary>
        ''' Time from the worker's start to its end, written in the worker's Finally block whether
        ''' the job finished, failed or was aborted.
        ''' </summary>
        Public ReadOnly Property SendTimeSpan() As System.TimeSpan
            Get
                Return _SendTimeSpan
            End Get
        End Property

        Public Property UserAgent() As String
            Get
                Return _MyUserAgent
            End Get
            Set(ByVal value As String)
                _MyUserAgent = (String.Empty & value).Trim()
                If String.IsNullOrEmpty(_MyUserAgent) Then
                    _MyUserAgent = "OBLEZA HTTP-Client Progresshandling, Vers.: " & _
                        System.Reflection.Assembly.GetAssembly(Me.GetType()).GetName().Version().ToString(4)
                End If
            End Set
        End Property

        Public ReadOnly Property ProgressCurrent() As Integer
            Get
                Return _ProgressCrnt
            End Get
        End Property

        Public ReadOnly Property ProgressTotal() As Integer
            Get
                Return _ProgressTotal
            End Get
        End Property

        ''' <summary>
        ''' During polling this drops to False at the start of each progress request, because
        ''' SendPrgrReq writes its ByRef flag straight into this field.
        ''' </summary>
        Public ReadOnly Property IsReady() As Boolean
            Get
                Return _IsReady
            End Get
        End Property

        ''' <summary>
        ''' Prefers the plain text in _ErrData, then the text of the decoded error object, else an
        ''' empty string.
        ''' </summary>
        Public ReadOnly Property ReceivedErrorData() As String
            Get
                If String.IsNullOrEmpty(_ErrData) Then
                    If _PrgErrObj IsNot Nothing Then
                        Return _PrgErrObj.ToString()
                    Else
                        Return String.Empty
                    End If
                Else
                    Return _ErrData
                End If
            End Get
        End Property

        Public Property User() As KsHttpUser
            Get
                Return _User
            End Get
            Set(ByVal value As KsHttpUser)
                _User = value
            End Set
        End Property

#End Region

        Public Property ExternalKey() As String
            Get
                Return _ExternalKey
            End Get
            Set(ByVal value As String)
                _ExternalKey = (String.Empty & value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 0..60000, so 90000 becomes 60000. Read only when a new TCP client is created,
        ''' so a change affects the next connection, not an open one.
        ''' </summary>
        Public Property LingerTime() As Integer
            Get
                Return _LingerTime
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 0
                        _LingerTime = 0
                    Case Is > 60000
                        _LingerTime = 60000
                    Case Else
                        _LingerTime = value
                End Select
            End Set
        End Property

        Public ReadOnly Property StartDate() As Date
            Get
                Return _StartDate
            End Get
        End Property

        Public Property Caller() As String
            Get
                Return _Caller
            End Get
            Set(ByVal value As String)
                _Caller = (String.Empty & value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 0..7200 and handed to a newly created TCP client; 0 also makes the worker
        ''' dispose the client at the end of every job.
        ''' </summary>
        Public Property ConnectionHoldTime() As Integer
            Get
                Return _ConnectionHoldTime
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 0
                        _ConnectionHoldTime = 0
                    Case Is > 7200
                        _ConnectionHoldTime = 7200
                    Case Else
                        _ConnectionHoldTime = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' When False the TCP client is disposed at the end of each job whatever ConnectionHoldTime
        ''' says; the requests themselves are always sent with KeepAlive set.
        ''' </summary>
        Public Property KeepAlive() As Boolean
            Get
                Return _KeepAlive
            End Get
            Set(ByVal value As Boolean)
                _KeepAlive = value
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 0..20000 ms; it takes effect the next time SendPrgrReq accepts a new package,
        ''' because the current pause is copied from it then.
        ''' </summary>
        Public Property WaitTimeProgressReq() As Integer
            Get
                Return _WaitTimePrgr1
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 0
                        _WaitTimePrgr1 = 0
                    Case Is > 20000
                        _WaitTimePrgr1 = 20000
                    Case Else
                        _WaitTimePrgr1 = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 0..20000 ms; it takes effect the next time the server repeats a package
        ''' number.
        ''' </summary>
        Public Property WaitTimeProgressReqNeg() As Integer
            Get
                Return _WaitTimePrgr2
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 0
                        _WaitTimePrgr2 = 0
                    Case Is > 20000
                        _WaitTimePrgr2 = 20000
                    Case Else
                        _WaitTimePrgr2 = value
                End Select
            End Set
        End Property
#Region "   Threadfunctions"

        '' Stops working thread if it's still running
        Public Sub StopThread()
            ' Waits up to two seconds for the worker to end.
            StopThread(2)
        End Sub

        Public Sub StopThread(ByVal WaitTime As Integer)
            Try
                ' Raised first so the polling loop, the pause loop and later calls to
                ' SendDataAsync, AbortRequest and SoftAbort all see the stop.
                _StopWork = True
                Try
                Catch tcpex As Exception
                End Try
                Try
                    ' Asks the TCP client to stop and then disposes it, so a send or receive
                    ' blocking the worker can return; errors here are ignored.
                    If _tcpSender IsNot Nothing Then
                        If Not _tcpSender.IsStopped Then
                            _tcpSender.StopWork = True
                        End If
                    End If
                    _tcpSender.Dispose()
                Catch ex As Exception
                End Try

                Dim WaitStart, WaitEnd As DateTime
                Dim Span1 As TimeSpan
                If _MyThread IsNot Nothing Then
                    ' WaitTime counts seconds; values below 1 become 5.
                    If WaitTime < 1 Then WaitTime = 5
                    ' Interrupt is issued only while the worker is blocked in Sleep, Wait or Join;
                    ' it raises ThreadInterruptedException in the worker, which ends the job
                    ' through its Catch block.
                    If (_MyThread.ThreadState And ThreadState.WaitSleepJoin) = ThreadState.WaitSleepJoin Then
                        _MyThread.Interrupt()
                    End If
                    ' Abort is requested only when the thread has neither ended nor already
                    ' received a stop or abort request.
                    If Not ((_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or _
                        (_MyThread.ThreadState And ThreadState.Aborted) = ThreadState.Aborted) Then
                        If Not ((_MyThread.ThreadState And ThreadState.StopRequested) = ThreadState.StopRequested Or _
                            (_MyThread.ThreadState And ThreadState.AbortRequested) = ThreadState.AbortRequested) Then
                            _MyThread.Abort()
                        End If
                    End If
                    ' Polls every 10 ms until the thread reports Stopped or Aborted or WaitTime
                    ' seconds pass; with WaitTime 2 the loop gives up after just over two seconds.
                    WaitStart = Now
                    Do
                        WaitEnd = Now
                        Span1 = WaitEnd.Subtract(WaitStart)
                        If Span1.TotalSeconds() > WaitTime Then
                            Exit Do
                        End If
                        Thread.Sleep(10)
                    Loop Until (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or _
                        (_MyThread.ThreadState And ThreadState.Aborted) = ThreadState.Aborted
                    If (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or _
                        (_MyThread.ThreadState And ThreadState.Aborted) = ThreadState.Aborted Then
                        ' The reference is dropped here only when the thread really ended; the
                        ' worker also clears it in its own Finally block.
                        _MyThread = Nothing
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        ' Aborts working thread
        Public Function AbortRequest() As Boolean
            Try
                ' Returns False after a stop or when no job runs; True only means the flag was
                ' set, and the worker notices it at its next loop check or during its pause.
                If _StopWork Then Return False
                If _MyThread Is Nothing Then Return False
                _Abort = True
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function SoftAbort() As Boolean
            Try
                ' Refused when no job runs or an abort or stop is pending; the worker leaves the
                ' polling loop after its current request and full pause, without sending an abort
                ' to the server.
                If _MyThread Is Nothing Then Return False
                If _Abort Or _StopWork Then Return False
                _SoftAbort = True
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public ReadOnly Property StateOfThread() As System.Threading.ThreadState
            Get
                ' Returns Unstarted both before the first job and after any job, since the worker
                ' clears _MyThread when it ends.
                If _MyThread Is Nothing Then Return ThreadState.Unstarted
                Return _MyThread.ThreadState
            End Get
        End Property

#End Region

#Region "   Progressrequest-Property"

        ''' <summary>
        ''' Returns the Error-Object in the progress-response, or Nothing
        ''' </summary>
        ''' <value>Read only.</value>
        ''' <returns>The Error-Object in the progress-response.</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ProgressErrorObject() As KsHttpErrObject
            Get
                Return _PrgErrObj
            End Get
        End Property
#End Region

        Public Function Reset() As Boolean
            Exit Function
        End Function

        '' Starts sending on a separated thread
        Public Function SendDataAsync(ByVal Data() As Byte, ByVal DataType As String, ByVal URL As String, _
            ByVal TaskID As String) As Boolean
            Try
                ' Refused after StopThread or while a previous job is still running.
                If _StopWork Then Return False
                If _MyThread IsNot Nothing Then Return False
                ' Everything from the previous job is reset before the thread starts, so results
                ' read afterwards belong to this job.
                _StartDate = Now()
                ' Both streams are released here rather than at job end, so the previous job's
                ' received data stay readable until the next job starts.
                If _sData IsNot Nothing Then
                    _sData.Close()
                    _sData.Dispose()
                    _sData = Nothing
                End If
                If _rData IsNot Nothing Then
                    _rData.Close()
                    _rData.Dispose()
                    _rData = Nothing
                End If
                _ErrData = String.Empty
                _PrgErrObj = Nothing
                _SndExcept = Nothing
                _HttpReturnCode = 0
                _HttpReturnMsg = String.Empty
                _ReturnCode = 0
                _ReturnMsg = String.Empty
                _LastPackage = 0
                _ProgressCrnt = 0
                _ProgressTotal = 0
                _IsReady = False
                _Abort = False
                _SoftAbort = False
                _URL = (String.Empty & URL).Trim
                _TaskID = (String.Empty & TaskID).Trim
                ' An empty task ID is replaced with a new GUID; the same ID goes into the TaskID
                ' header of the first request and into every progress request.
                If String.IsNullOrEmpty(_TaskID) Then _TaskID = System.Guid.NewGuid.ToString
                _sDataType = (String.Empty & DataType).Trim
                ' The stream wraps the caller's array; a Nothing array makes the constructor
                ' throw, and the call returns False with the state already reset.
                _sData = New IO.MemoryStream(Data)
                _MyThread = New Thread(AddressOf HandleHttpRequest)
                ' As a background thread the worker does not keep the process alive, so a running
                ' job ends with the application.
                _MyThread.IsBackground = True
                _MyThread.Start()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the last received data-Package to the Client.
        ''' </summary>
        ''' <returns>Received data or and empty byte-array.</returns>
        ''' <remarks></remarks>
        Public Function GetReceivedData() As Byte()
            Try
                ' Data are returned only once the job is ready; while polling the result is an
                ' empty array even if packages already arrived. ToArray hands out a copy of the
                ' collected bytes.
                If _IsReady Then
                    If _rData Is Nothing Then
                        Return New Byte() {}
                    Else
                        Return _rData.ToArray()
                    End If
                Else
                    Return New Byte() {}
                End If
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

#Region "   New Properties and Functions"

        ''' <summary>
        ''' Seconds, clamped to 5..120, so 3 becomes 5. Read only when a new TCP client is created.
        ''' </summary>
        Public Property HttpTimeOut() As Integer
            Get
                Return _TimeOut
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 5
                        _TimeOut = 5
                    Case Is > 120
                        _TimeOut = 120
                    Case Else
                        _TimeOut = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' False without a user, otherwise the user's CryptData flag.
        ''' </summary>
        Private ReadOnly Property UserCrypt() As Boolean
            Get
                If _User Is Nothing Then Return False
                Return _User.CryptData
            End Get
        End Property

        ''' <summary>
        ''' Worker thread body: one initial POST through SendRequest, then progress requests through
        ''' SendPrgrReq until ready, stopped, aborted or soft-aborted. Every outcome is written to
        ''' the return code and message fields that callers read.
        ''' </summary>
        Private Sub HandleHttpRequest()
            _StartDate = Now()
            Dim ret As Integer
            Dim isSSL As Boolean
            Try
                isSSL = _URL.ToLower.StartsWith("https:")
                ret = 1
                If _tcpSender Is Nothing Then
                    ' Created only when none exists, so the timeout, linger time and hold time of
                    ' the first job stay in force for later jobs. HttpTimeOut (seconds) is passed
                    ' in milliseconds for both timeout arguments.
                    _tcpSender = New KsHttpTcpClient(HttpTimeOut * 1000, HttpTimeOut * 1000, LingerTime)
                    _tcpSender.ConnectionHoldTime = ConnectionHoldTime
                End If

                Dim RespTemp As KsHttpResponse = Nothing
                ' SendRequest returns True only for status 200 or 201, so polling starts only
                ' after the server accepted the job.
                If SendRequest(RespTemp) Then
                    _HttpReturnCode = RespTemp.StatusCode
                    _HttpReturnMsg = RespTemp.StatusMsg
                    If _HttpReturnCode = 200 Or _HttpReturnCode = 201 Then
                        Dim LastReq, dt As DateTime
                        Dim diff1 As TimeSpan
                        Dim interval As Integer
                        ' Loop until progress is ready or stopped
                        LastReq = Now()
                        Do
                            RespTemp = Nothing
                            LastReq = Now()
                            ' Send progressrequest.
                            If Not SendPrgrReq(_IsReady, RespTemp) Then
                                ' SendPrgrReq's own return code, such as -1003 for a package out
                                ' of order, is replaced by -1100 here, while _PrgErrObj and
                                ' _ErrData keep their details; the connection is then closed
                                ' through TcpDisConn and the job marked ready.
                                _HttpReturnCode = RespTemp.StatusCode
                                _HttpReturnMsg = RespTemp.StatusMsg
                                _ReturnCode = -1100
                                _ReturnMsg = "Progressrequest failed! - Will disconnect"
                                _tcpSender.TcpDisConn(False)
                                _IsReady = True
                            Else
                                _HttpReturnCode = RespTemp.StatusCode
                                _HttpReturnMsg = RespTemp.StatusMsg
                                ' A successful transport with any status other than 200 or 201
                                ' also ends the job, keeping that status as the result.
                                If _HttpReturnCode <> 200 And _HttpReturnCode <> 201 Then
                                    _HttpReturnCode = RespTemp.StatusCode
                                    _HttpReturnMsg = RespTemp.StatusMsg
                                    _tcpSender.TcpDisConn(False)
                                    _IsReady = True
                                End If
                            End If
                            ' Interval to next progressrequest
                            interval = CInt(_WaitTimeCrnt - (Now.Subtract(LastReq).TotalMilliseconds))
                            If interval > 0 Then
                                dt = Now()
                                ' Sleeps in 2 ms steps so an abort or stop ends the pause early; a
                                ' soft abort waits out the full pause.
                                Do
                                    Thread.Sleep(2)
                                    diff1 = Now.Subtract(dt)
                                Loop Until diff1.TotalMilliseconds > interval Or _Abort Or _StopWork
                            End If
                        Loop While Not _IsReady And Not _StopWork And Not _Abort And Not _SoftAbort
                        ' If ready remember needet timespan for sending and receiving 
                        If _IsReady Then
                            ' The Finally block sets _SendTimeSpan again, so the final value
                            ' covers the whole worker run.
                            _SendTimeSpan = Now.Subtract(_StartDate)
                        End If

                        ' An abort yields -9998 unless a soft abort was also requested; then the
                        ' code left by SendPrgrReq stays.
                        If _Abort Then
                            If Not _SoftAbort Then
                                _ReturnCode = -9998
                                _ReturnMsg = "Request aborted by clientprogramm"
                                _IsReady = True
                            End If
                        End If

                        ' A stop replaces any earlier code with -10000, since this check runs
                        ' last.
                        If _StopWork Then
                            _ReturnCode = -10000
                            _ReturnMsg = "Threadstop!"
                            _IsReady = True
                        End If
                    Else
                        ' End work here
                    End If
                Else
                    ' Covers both a failed transport and a status other than 200 or 201; in the
                    ' latter case SendRequest has already stored that status in _HttpReturnCode.
                    _ReturnCode = -9999
                    _ReturnMsg = "Internal Error Sending Request"
                    _IsReady = True
                End If

            Catch ex As Exception
                ' Any exception, including those caused by StopThread's Interrupt or Abort, ends
                ' the job with code -1 and the full exception tree in the message.
                _SndExcept = ex
                _ReturnCode = -1
                _ReturnMsg = "ksHttpPrgrClient.HandleHttpRequest: Unexpected exception -> " & KsSvrHelpers.MakeExceptTree(ex)
            Finally
                Try
                    ' The TCP client outlives the job only when KeepAlive is on and
                    ' ConnectionHoldTime is above 0; otherwise the next job builds a new one with
                    ' the settings current then.
                    If Not KeepAlive Or ConnectionHoldTime = 0 Then
                        If _tcpSender IsNot Nothing Then _tcpSender.Dispose()
                        _tcpSender = Nothing
                    End If
                Catch ex As Exception
                End Try
                _SendTimeSpan = Now.Subtract(_StartDate)
                ' Clearing the thread reference is what lets SendDataAsync accept the next job.
                _MyThread = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Builds and sends the initial POST carrying the payload, task ID and user agent. Returns
        ''' True only when the transport succeeded and the status is 200 or 201; Response is never
        ''' Nothing on return.
        ''' </summary>
        Private Function SendRequest(ByRef Response As KsHttpResponse) As Boolean
            Try
                SendRequest = True
                Dim Req1 As New KsHttpRequest()
                With Req1
                    .Method = KsHttpMethods.POST
                    .KeepAlive = True
                    .Headers(KsHttpHeaderFields.kshfUserAgent) = UserAgent
                    .Headers(KsHttpHeaderFields.kshfT_TASKID) = _TaskID
                    .TotalRequestURL = _URL
                    ' URI and Host are both taken from the full URL held in TotalRequestURL.
                    .URI = .GetUriOfTotReqStr()
                    .Host = .GetServerOfTotReqStr()
                    If _sData IsNot Nothing Then
                        ' With encryption the body is encrypted, the content type is set and an
                        ' auth header for this task ID is added; without it the raw bytes go out
                        ' and no content type is set in this method.
                        If UserCrypt Then
                            .ContentBinary = _User.EncryptDataA(_sData.ToArray())
                            .ContentType = _sDataType
                            .Headers(KsHttpHeaderFields.kshfT_USERINFO) = _User.MakeAuthHeader(_TaskID)
                        Else
                            .ContentBinary = _sData.ToArray()
                        End If
                    End If
                End With
                If _tcpSender.SendRequest(Req1, Response) Then
                    If Response.StatusCode = 200 Or Response.StatusCode = 201 Then
                        'Bearbeiten
                        If Response.ContentType.ToLower().Equals("xKsErrMsg".ToLower()) Then
                            _ReturnCode = -2
                            _ReturnMsg = "Error-Object received"
                            _PrgErrObj = New KsHttpErrObject()
                            If Not _PrgErrObj.FromHttpData(Response) Then
                                _ReturnCode = -3
                                _ReturnMsg = "Can't decode received Error-Object"
                            End If
                        End If
                    Else
                        _HttpReturnCode = Response.StatusCode
                        _HttpReturnMsg = Response.StatusMsg
                        SendRequest = False
                    End If
                Else
                    _ReturnCode = -500
                    _ReturnMsg = "Sending Request failed"
                    SendRequest = False
                End If

                ' Updated after every attempt, successful or not.
                _LastRecDate = Now()
            Catch ex As Exception
                SendRequest = False
                ' On an exception a response with status 0 is returned, so the caller can read
                ' StatusCode without a null check.
                Response = New KsHttpResponse()
                With Response
                    .StatusCode = 0
                    .StatusMsg = "New Data"
                End With
                _ReturnCode = -1
                _ReturnMsg = "ksHttpPrgrClient.SendRequest: Unexpected exception -> " & KsSvrHelpers.MakeExceptTree(ex)
            Finally
                ' Guarantees a Response for HandleHttpRequest, which reads its status right away.
                If Response Is Nothing Then
                    Response = New KsHttpResponse()
                    With Response
                        .StatusCode = 0
                        .StatusMsg = "New Response - unknown reason"
                    End With
                End If
            End Try
        End Function

        ''' <summary>
        ''' Sends one progress request for the package after _LastPackage and handles the reply. The
        ''' caller passes the _IsReady field as xIsReady by reference, so it turns False at once and
        ''' True when the server reports a final state. Returns False on any failure, which makes
        ''' HandleHttpRequest end the job.
        ''' </summary>
        Private Function SendPrgrReq(ByRef xIsReady As Boolean, ByRef Response As KsHttpResponse) As Boolean
            Try
                SendPrgrReq = True
                xIsReady = False
                ' Progress-Request vorbereiten
                Dim ReqSend As New KsPrgrRequest()
                With ReqSend
                    ' Both package numbers carry the last accepted number; the reply must carry
                    ' that number or the next one.
                    .DataPackageNr = _LastPackage
                    .IsDataSending = False
                    .LastPackageNr = _LastPackage
                    .TaskID = _TaskID
                    ' Carries a pending AbortRequest to the server.
                    .AbortTask = _Abort
                End With
                Dim Req1 As KsHttpRequest = Nothing
                If ReqSend.ToRequest(Req1) Then
                    With Req1
                        .Method = KsHttpMethods.POST
                        .KeepAlive = True
                        .TotalRequestURL = _URL
                        .URI = .GetUriOfTotReqStr()
                        .Host = .GetServerOfTotReqStr()
                    End With
                    ' Ggf. verschlüsseln
                    If UserCrypt Then
                        ' The whole encoded progress request body is encrypted, and an auth header
                        ' for the task ID is added.
                        Req1.ContentBinary = _User.EncryptDataA(Req1.ContentBinary)
                        Req1.Headers(KsHttpHeaderFields.kshfT_USERINFO) = _User.MakeAuthHeader(_TaskID)
                    End If
                    ' Progress-Request senden
                    SendPrgrReq = _tcpSender.SendRequest(Req1, Response)
                    ' Status fields reflect this reply, replacing those of the previous one.
                    _HttpReturnCode = Response.StatusCode
                    _HttpReturnMsg = Response.StatusMsg

                    If _HttpReturnCode = 200 Or _HttpReturnCode = 201 Then
                        If Response.ContentType.ToLower().Equals("xKsErrMsg".ToLower()) Then
                            _ReturnCode = -2
                            _ReturnMsg = "Error-Object received"
                            _PrgErrObj = New KsHttpErrObject()
                            If Not _PrgErrObj.FromHttpData(Response) Then
                                _ReturnCode = -3
                                _ReturnMsg = "Can't decode received Error-Object"
                            End If
                            Return False
                        End If
                        ' When the server answers a request that carried the abort flag, the job
                        ' ends as ready with -9997 and the reply body is not decoded.
                        If ReqSend.AbortTask Then
                            _IsReady = True
                            _ReturnCode = -9997
                            _ReturnMsg = "Request softabort by clientprogramm"
                            Return True
                        End If
                        ' Any content type other than the progress response type fails with -1001.
                        If Response.ContentType.ToUpper.Equals(KsPrgrResponse.ContentType.ToUpper) Then
                            ' Response decodieren
                            Dim PrgrData As New KsPrgrResponse()
                            ' Decryption happens before decoding, matching the encryption of the
                            ' request.
                            If UserCrypt Then Response.ContentBinary = User.DecryptDataA(Response.ContentBinary)
                            If PrgrData.DecodeFromResponse(Response) Then
                                With PrgrData
                                    ' Ready for four states: error, finished, auto-trash and
                                    ' finished-and-trash; any other state keeps polling.
                                    xIsReady = (.ProgressState = KsPrgrStates.KsPrgrErr Or .ProgressState = KsPrgrStates.KsFinished Or _
                                        .ProgressState = KsPrgrStates.KsAutoTrash Or .ProgressState = KsPrgrStates.KsFinAndTrash)
                                End With

                                ' An error object announced in the progress data is decoded from
                                ' the whole response; codes -4 and -5 match -2 and -3 of the
                                ' earlier check.
                                If PrgrData.DataType.ToLower().Equals("xKsErrMsg".ToLower()) Then
                                    _ReturnCode = -4
                                    _ReturnMsg = "Error-Object received"
                                    _PrgErrObj = New KsHttpErrObject()
                                    If Not _PrgErrObj.FromHttpData(Response) Then
                                        _ReturnCode = -5
                                        _ReturnMsg = "Can't decode received Error-Object"
                                    End If
                                    Return False
                                End If
                                ' An error state without an error object still leaves a text for
                                ' ReceivedErrorData.
                                If PrgrData.ProgressState = KsPrgrStates.KsPrgrErr And _PrgErrObj Is Nothing Then
                                    _ErrData = "No Errordiscription transmitted"
                                End If

                                ' Package folgerichtig
                                Dim tret As Integer = PrgrData.DataPackageNr
                                ' With _LastPackage 3, package 4 is accepted and its data
                                ' appended, package 3 counts as a repeat, and package 5 fails with
                                ' -1003 naming 3 or 4.
                                If tret = _LastPackage + 1 Then
                                    ' Ok, next package
                                    _ProgressCrnt = PrgrData.ProgressCurrent
                                    _ProgressTotal = PrgrData.ProgressMax
                                    _TaskState = PrgrData.ProgressState
                                    _TaskDate = PrgrData.StateDate
                                    _LastRecDate = Now()
                                    If PrgrData.HasData() Then
                                        Dim sd1() As Byte = PrgrData.ReadData()
                                        If _rData Is Nothing Then
                                            _rData = New IO.MemoryStream()
                                        End If
                                        ' Appends at the stream's position, which stays at the end
                                        ' because nothing here reads or seeks.
                                        _rData.Write(sd1, 0, sd1.Length)
                                    End If
                                    _LastPackage = PrgrData.DataPackageNr
                                    ' A new package resets the pause to the short wait.
                                    _WaitTimeCrnt = _WaitTimePrgr1
                                Else
                                    If tret = _LastPackage Then
                                        ' Vielleicht kam die Antwort erneut. solange wir noch "nicht ready sind
                                        ' Package immer mit Fehler abarbeiten
                                        _ProgressCrnt = PrgrData.ProgressCurrent
                                        _ProgressTotal = PrgrData.ProgressMax
                                        _TaskState = PrgrData.ProgressState
                                        _TaskDate = PrgrData.StateDate
                                        _LastRecDate = Now()
                                        _LastPackage = PrgrData.DataPackageNr
                                        _WaitTimeCrnt = _WaitTimePrgr2
                                    Else
                                        ' Paket nicht folgerichtig!
                                        SendPrgrReq = False
                                        _ReturnCode = -1003
                                        _ReturnMsg = "Wrong package. Expected: " & _LastPackage.ToString() & " or " & (_LastPackage + 1).ToString() & ", received: " & PrgrData.DataPackageNr.ToString()
                                    End If
                                End If
                            Else
                                ' Decodieren nicht erfolgreich
                                SendPrgrReq = False
                                _ReturnCode = -1002
                                _ReturnMsg = "Internal client decodingerror!"
                            End If
                        Else
                            ' Decodieren nicht erfolgreich
                            SendPrgrReq = False
                            _ReturnCode = -1001
                            _ReturnMsg = "Internal client decodingerror!"
                        End If
                    Else
                        'End progress-request and return false here
                        SendPrgrReq = False
                        _ReturnCode = -100
                        _ReturnMsg = "Server delivers HTTP-error-code!"
                    End If
                Else
                    SendPrgrReq = False
                    ' Encoding the progress request failed; the code here is 1004, a positive
                    ' value.
                    _ReturnCode = 1004
                    _ReturnMsg = "Progress-request encodingerror!"
                End If
            Catch ex As Exception
                SendPrgrReq = False
                ' Any exception during the progress exchange ends here with -1000 and the
                ' exception tree.
                _ReturnCode = -1000
                _ReturnMsg = "ksHttpPrgrClient.SendPrgrRequest: Unexpected exception -> " & KsSvrHelpers.MakeExceptTree(ex)
            Finally
                ' Like SendRequest, guarantees a Response for the caller.
                If Response Is Nothing Then
                    Response = New KsHttpResponse()
                    With Response
                        .StatusCode = 0
                        .StatusMsg = "New data for unknown reasons"
                    End With
                End If
            End Try
        End Function

#End Region

        Private Function GetMethEnumOfString(ByVal MethStr As String) As KsHttpMethods
            ' Case does not matter, surrounding blanks are removed and Nothing becomes an empty
            ' string; any text not listed maps to Unknown.
            Dim tstr As String = (String.Empty & MethStr).Trim().ToUpper()

            If tstr = "Connect".ToUpper() Then Return KsHttpMethods.CONNECT
            If tstr = "Delete".ToUpper() Then Return KsHttpMethods.DELETE
            If tstr = "Get".ToUpper() Then Return KsHttpMethods.GET
            If tstr = "Head".ToUpper() Then Return KsHttpMethods.HEAD
            If tstr = "Options".ToUpper() Then Return KsHttpMethods.OPTIONS
            If tstr = "Post".ToUpper() Then Return KsHttpMethods.POST
            If tstr = "Put".ToUpper() Then Return KsHttpMethods.PUT
            If tstr = "Trace".ToUpper() Then Return KsHttpMethods.TRACE
            If tstr = "Unknown".ToUpper() Then Return KsHttpMethods.Unknown

            Return KsHttpMethods.Unknown
        End Function

        Private Function GetMethStringOfEnum(ByVal MethEnum As KsHttpMethods) As String
            Dim tstr As String = String.Empty
            ' Maps each method to its upper-case name; Unknown and any value not listed give an
            ' empty string.
            Select Case MethEnum
                Case KsHttpMethods.CONNECT
                    tstr = "CONNECT"
                Case KsHttpMethods.DELETE
                    tstr = "DELETE"
                Case KsHttpMethods.GET
                    tstr = "GET"
                Case KsHttpMethods.HEAD
                    tstr = "HEAD"
                Case KsHttpMethods.OPTIONS
                    tstr = "OPTIONS"
                Case KsHttpMethods.POST
                    tstr = "POST"
                Case KsHttpMethods.PUT
                    tstr = "PUT"
                Case KsHttpMethods.TRACE
                    tstr = "TRACE"
                Case KsHttpMethods.Unknown
                    tstr = String.Empty
            End Select
            Return tstr
        End Function

    End Class

End Namespace
