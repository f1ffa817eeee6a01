Imports System.Threading
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.KsStdHelper
Imports ObleZa.Net.Data.KsStdData
Imports ObleZa.Net.Tcp
Imports ObleZa.Net.Data.Http
Imports ObleZa.Net.Security

Public Class KsHttpClient2 : Implements IDisposable

#Const DbgPrint = True

#Region "Class member variables"
    ''' <summary>
    ''' Size of the send and receive buffers. It is also the short-read threshold that ends the send
    ''' loops.
    ''' </summary>
    Private Const cBffSize As Integer = 1024 * 10
    Private _Logger As New KsStandardLogger    ' Works always and enables a instance of logger 
    ''' <summary>
    ''' Set once a progress or connection handler returns Abort, or Dispose runs; the rest of
    ''' that send and receive is then skipped. Each SendRequest clears it unless Dispose set it.
    ''' </summary>
    Private _StopWork As Boolean = False       ' User work break - jump out all loops

    ''' <summary>
    ''' A GUID tag that tells log entries of different instances apart.
    ''' </summary>
    Private _instanceID As String = "[" + System.Guid.NewGuid.ToString + "]"
    Private _InitTime As DateTime = DateTime.UtcNow
    Private _ConnTimeOut As Int32 = 1500
    Private _SendTimeOut As Int32 = 3000
    Private _RecvTimeOut As Int32 = 3000
    Private _DataTimeOut As Int32 = 1500
    Private _LastServer As String = String.Empty
    Private _DataSent As Int64 = 0
    Private _DataRec As Int64 = 0
    Private _ReqCount As Int64 = 0

    Private _MyRqst As KsHttpRequest
    Private _MyResp As KsHttpResponse
    Private _HasResult As Boolean = False
    Private _FireEvents As Boolean = False
    Private _PingInterv As Int32 = 0
    Private _LastPing As DateTime = DateTime.UtcNow
    Private _SendMsg As String = "senden"
    Private _RecvMsg As String = "empfangen"
    Private _ShortUri As Boolean = True
    Private _ServerReachable As Boolean = False

    ' Tcp connection
    Private _XConn As KsTcpConnection
    Private _xConnRecVers As Int32 = 0
    Private _LoopWaitTime As Int32 = 50
    Private _LoopOkWaitTime As Int32 = 2
    Private _IsReconnect As Boolean
    Private _SendinProgress As Boolean = False

    ' Last raised exception 
    Private _LastExcpt As Exception

#End Region ' Class member variables

#Region "Class events"
    ' Events which reporting the results of any actions (search, connect, send, receive, ...)
    Public Event Connection As KsTcpClientConnectEvent        ' parsing arg for connect event / login stage
    Public Event Progress As KsHttpChnkPrgsEventHandler       ' Progressbar events
#End Region ' Class events

#Region "CTor's and properties"
    ' define standard constructor
    Public Sub New()
        MyBase.New()
    End Sub

    ' define CTor with instance of a standard logger 
    Public Sub New(LogEng As KsStandardLogger)
        MyBase.New()
        If Not LogEng Is Nothing Then
            _Logger = LogEng
        End If
    End Sub

    Public Property TcpReceiverVers() As Int32
        Get
            Return (_xConnRecVers)
        End Get
        Set(ByVal value As Int32)
            _xConnRecVers = value
        End Set
    End Property

    Public Property TcpLoopWaitTime() As Int32
        Get
            Return (_LoopWaitTime)
        End Get
        Set(ByVal value As Int32)
            ' At least 1 ms, so the idle receive loop always sleeps between polls.
            If value < 1 Then value = 1
            _LoopWaitTime = value
        End Set
    End Property
    Public Property TcpLoopOkWaitTime() As Int32
        Get
            Return (_LoopOkWaitTime)
        End Get
        Set(ByVal value As Int32)
            If value < 0 Then value = 0
            _LoopOkWaitTime = value
        End Set
    End Property

    ' Property for exchange of the logger
    Public Property Logger() As KsStandardLogger
        Get
            Return _Logger
        End Get
        Set(ByVal value As KsStandardLogger)
            If Not value Is Nothing Then
                _Logger = value
            Else
                _Logger = New KsStandardLogger()
            End If
        End Set
    End Property

#If DbgPrint Then
    Public ReadOnly Property DbgEPLoc() As String
        Get
            Try
                If _XConn IsNot Nothing Then Return (_XConn.DbgEPLoc)
                Return ("""ncc""")
            Catch ex As Exception
                Return ("""./.c""")
            End Try
        End Get
    End Property
    Public ReadOnly Property DbgEPRem() As String
        Get
            Try
                If _XConn IsNot Nothing Then Return (_XConn.DbgEPRem)
                Return ("""ncc""")
            Catch ex As Exception
                Return ("""./.c""")
            End Try
        End Get
    End Property
#End If

    Public ReadOnly Property IsReady() As Boolean
        Get
        End Get
    End Property

    Public ReadOnly Property HasResult() As Boolean
        Get
            Return (_HasResult)
        End Get
    End Property

    Public ReadOnly Property IsTransmitting() As Boolean
        Get
            If _XConn IsNot Nothing Then
                Return (_XConn.IsTransmitting)
            End If
            Return (False)
        End Get
    End Property

    Public ReadOnly Property Response() As KsHttpResponse
        Get
            Return (_MyResp)
        End Get
    End Property

    Public ReadOnly Property SendInProgress() As Boolean
        Get
            Return (_SendinProgress)
        End Get
    End Property

    ' Bytes sent by this instance (when connected only) 
    Public ReadOnly Property DataTotalSent() As Int64
        Get
            ' The counters live in the connection and read 0 before the first request.
            If _XConn IsNot Nothing Then Return (_XConn.TotalBytesSent)
            Return (0)
        End Get
    End Property
    ' Bytes received by this instance (when connected only) 
    Public ReadOnly Property DataTotalReceive() As Int64
        Get
            If _XConn IsNot Nothing Then Return (_XConn.TotalBytesReceived)
            Return (0)
        End Get
    End Property

    Public ReadOnly Property RequestCounter() As Int64
        Get
            Return (_ReqCount)
        End Get
    End Property

    Public ReadOnly Property LastTransmit() As DateTime
        Get
            If _XConn IsNot Nothing Then Return (_XConn.LastTransmission)
            ' Before any connection exists, the creation time of this client (UTC) is returned.
            Return (_InitTime)
        End Get
    End Property

    Public Property ShortURIatRequests() As Boolean
        Get
            Return (_ShortUri)
        End Get
        Set(ByVal value As Boolean)
            _ShortUri = value
        End Set
    End Property

    Public Property SendTimeOut() As Int32
        Get
            Return (_SendTimeOut)
        End Get
        Set(ByVal value As Int32)
            ' Clamped to 0..60000 ms. Copied into the connection only when the connection object
            ' is first created; later changes do not reach it.
            If (value < 0) Then
                value = 0
            ElseIf (value > 60000) Then
                value = 60000
            End If
            _SendTimeOut = value
        End Set
    End Property

    Public Property RecvTimeOut() As Int32
        Get
            Return (_RecvTimeOut)
        End Get
        Set(ByVal value As Int32)
            ' Also used directly as the idle limit between received packets, so a change applies
            ' to the next response even on an existing connection.
            If (value < 0) Then
                value = 0
            ElseIf (value > 60000) Then
                value = 60000
            End If
            _RecvTimeOut = value
        End Set
    End Property
    Public Property ConnTimeOut() As Int32
        Get
            Return (_ConnTimeOut)
        End Get
        Set(ByVal value As Int32)
            If (value < 0) Then
                value = 0
            ElseIf (value > 60000) Then
                value = 60000
            End If
            _ConnTimeOut = value
        End Set
    End Property
    ' Set or read timeout (in ms) for complete data
    Public Property DataTimeOut() As Int32
        Get
            Return (_DataTimeOut)
        End Get
        Set(ByVal value As Int32)
            ' Caps the wait for the first byte of a response, at most 2 minutes.
            If (value < 0) Then
                value = 0
            ElseIf (value > 120000) Then
                value = 120000
            End If
            _DataTimeOut = value
        End Set
    End Property

    ' Set or read switch to control event flowbehaviour
    Public Property FireEvents() As Boolean
        Get
            Return (_FireEvents)
        End Get
        Set(ByVal value As Boolean)
            _FireEvents = value
        End Set
    End Property

    ' Set or read the progress messages for send and receive
    Public Property MsgSendEvt() As String
        Get
            Return (_SendMsg)
        End Get
        Set(ByVal value As String)
            ' Concatenation turns Nothing into an empty string. An empty send message falls back
            ' to the built-in text.
            _SendMsg = "" + value
        End Set
    End Property
    Public Property MsgRecvEvt() As String
        Get
            Return (_RecvMsg)
        End Get
        Set(ByVal value As String)
            _RecvMsg = "" + value
        End Set
    End Property

    Public ReadOnly Property IsReconnect() As Boolean
        Get
            Return (_IsReconnect)
        End Get
    End Property

    Public ReadOnly Property LastException() As Exception
        Get
            Return (_LastExcpt)
        End Get
    End Property
    Public ReadOnly Property HasException() As Boolean
        Get
            ' True once a failure of the current or last SendRequest was recorded. Cleared at the
            ' start of each call.
            Return (_LastExcpt Is Nothing = False)
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Try
                If _XConn Is Nothing Then Return (False)
                Return (_XConn.IsConnected)
            Catch ex As Exception
                Return (False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsServerReachable() As Boolean
        Get
            Return (_ServerReachable)
        End Get
    End Property
#End Region ' CTor's and properties

#Region "Send and receive a request"
    ''' <summary>
    ''' Never throws: every failure returns False, with the cause in LastException and the log.
    ''' Response is set only on full success.
    ''' </summary>
    Public Function SendRequest(ByVal Request As KsHttpRequest, ByRef Response As KsHttpResponse) As Boolean
        Dim myID As String = GetSourceName(_instanceID)
        Dim WcsServer As String
        Dim WciSPort As Int32
        Dim UseSsl As Boolean
        Try
            ' Set result
            SendRequest = True
            _LastExcpt = Nothing
            _StopWork = _Disposing
            _SendinProgress = True
            ' SSL is chosen from the URI scheme, case-insensitive. Host and port come from the
            ' request's control fields, not from the URI.
            UseSsl = Request.TotalURI.ToUpper.StartsWith("HTTPS://")
            WcsServer = Request.CtrlServer
            WciSPort = Request.CtrlServerPort
            _ServerReachable = False
            ' An existing connection is reused only if it is still connected and host
            ' (case-insensitive), port and SSL all match. Otherwise it reconnects and IsReconnect
            ' is True.
            If _XConn Is Nothing Then
                ' New connection
                _XConn = New KsTcpConnection
                _IsReconnect = True
                With _XConn
                    .ReceiveTimeOut = _RecvTimeOut
                    .ReceiveWaitTime = 250
                    .SendTimeOut = _SendTimeOut
                    .ConnectingTimeOut = _ConnTimeOut
                    If Not .Connect(WcsServer, WciSPort, UseSsl) Then
                        _LastExcpt = .LastException
                        _ServerReachable = False
                        Throw New ApplicationException("Connect with """ + WcsServer + ":" + WciSPort.ToString + """ failed!")
                    End If
                    _ServerReachable = True
                End With
            Else
                With _XConn
                    If Not .IsConnected Then
                        ' Connection lost - reconnect
                        _IsReconnect = True
                        If Not .Connect(WcsServer, WciSPort, UseSsl) Then
                            _LastExcpt = .LastException
                            Throw New ApplicationException("Connect with """ + WcsServer + ":" + WciSPort.ToString + """ failed!")
                        End If
                    ElseIf Not (.Host.ToUpper = WcsServer.ToUpper) Or Not (.SSL = UseSsl) Or Not (.Port = WciSPort) Then
                        ' Other server - disconnect and connect again
                        _IsReconnect = True
                        .Disconnect()
                        _LastExcpt = .LastException
                        If Not .Connect(WcsServer, WciSPort, UseSsl) Then
                            _LastExcpt = .LastException
                            Throw New ApplicationException("Connect with """ + WcsServer + ":" + WciSPort.ToString + """ failed!")
                        End If
                        _ServerReachable = True
                    Else
                        _IsReconnect = False
                        _ServerReachable = True
                    End If
                End With
            End If
            ' From here on the client owns the request. The previous one, unless it is this same
            ' object, is disposed now, and this one is disposed at the next call or at Dispose, so
            ' a caller must not reuse a request after a later call.
            If _MyRqst IsNot Nothing AndAlso _MyRqst IsNot Request Then _MyRqst.Dispose()
            _MyRqst = Request
            If SendRequest() Then
                _ServerReachable = True
                If ReceiveResponse() And Not _StopWork Then
                    _HasResult = True
                    ' This is the internal object, not a copy. It is disposed by the next
                    ' SendRequest or by Dispose.
                    Response = _MyResp
                    Return (True)
                End If
                ' On a failed or aborted receive, Response keeps whatever the caller passed in.
                _HasResult = False
                Return (False)
            End If
            _ServerReachable = False
            Return (False)
        Catch ex As Exception
            ' Keeps the connection's own exception recorded above instead of the generic
            ' ApplicationException thrown after it.
            If _LastExcpt Is Nothing Then _LastExcpt = ex
            _Logger.AddException(myID, ex)
            _ServerReachable = False
            Return (False)
        Finally
            ' Cleared even when an exception left the try block.
            _SendinProgress = False
        End Try
    End Function

#End Region ' Send and receive a request

#Region "Dispose control"
    ' To detect redundant calls
    Private disposedValue As Boolean = False
    Private _Disposing As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Set before the check so that loops running on other threads see it at once. Turning
        ' events off and setting _StopWork also blocks any further events.
        _Disposing = True
        If Not Me.disposedValue Then
            Dim myID As String = "KsHttpClient.Dispose" + _instanceID
            _Disposing = True
            _FireEvents = False
            _StopWork = True
            If disposing Then
            End If
            ' Own clean up
            If _XConn IsNot Nothing Then _XConn.Dispose()
            If _MyResp IsNot Nothing Then _MyResp.Dispose()
            If _MyRqst IsNot Nothing Then _MyRqst.Dispose()
        End If
        ' Repeated calls only set the flags again; the connection, request and response are
        ' disposed once.
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Setzen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return (disposedValue)
        End Get
    End Property
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return (_Disposing)
        End Get
    End Property
#End Region ' Dispose control

#Region "Send and receive functions"

    ' Send request  - result TRUE if all data is transfered to gateway / false otherwise
    '
    Private Function SendRequest() As Boolean
        Dim myID As String = GetSourceName(_instanceID)
        Dim SendErr As Boolean = False
        Dim IsChunked As Boolean

        Try
            ' Set result
            SendRequest = True

            ' Test for end of service/task 
            If (_StopWork = True) Or IsDisposed Or IsDisposing Then
                ' When stopped or disposing, nothing is sent and the result stays True, so a stop
                ' is not reported as a send error.
                SendRequest = True
                Exit Function
            End If
            ' Chunked if the request is flagged so or its Transfer-Encoding header says chunked,
            ' in any letter case.
            IsChunked = _MyRqst.CtrlChunked _
                    Or _MyRqst.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower.Equals("chunked")

            Dim DataBuff(cBffSize - 1) As Byte
            Dim DataBtsRcvd As Int32 = 0
            Dim ChnkPrgr As New KsHttpChnkPrgr

            ' Set SendProgressMsg
            If String.IsNullOrEmpty(_SendMsg) Then
                ChnkPrgr.Message = "senden ..."
            Else
                ChnkPrgr.Message = _SendMsg.Trim
            End If
            _MyRqst.DontSaveData = False
            If IsChunked = True Then
                ' ##############################################################################################
                ' Request is to be sent " chunked " ##########################################################
                ' ##############################################################################################

                ' Send Header 
                Dim DataPacket() As Byte = _MyRqst.GetHeaderData(_ShortUri)
                ' Progress covers header plus body, e.g. a 300-byte header and a 25000-byte body
                ' give a maximum of 25300.
                ChnkPrgr.MaxI64 = _MyRqst.ContentLenI64 + DataPacket.Length
                ChnkPrgr.MinI64 = 0

                If _XConn.SendData(DataPacket) = False Then
                    SendErr = True
                Else
                    ' When header send - kick of on events with first "value"
                    ChnkPrgr.ValI64 += DataPacket.Length

                    Dim Ofset As Int64 = 0
                    Dim ChnkLength As String = String.Empty
                    Dim ASC2Byte As New System.Text.ASCIIEncoding
                    ' Each chunk takes three sends: size line, data, CrLf. Any failed send, or a
                    ' failed payload read, sets SendErr and ends the loop.
                    Do
                        ' Send starts with length (of chunk) in Hex-Ascii plus CrLf 
                        ' stream end with a chunk of length 0 
                        If _MyRqst.GetPayLoad(DataBuff, Ofset, cBffSize, DataBtsRcvd) = True Then
                            Ofset += DataBtsRcvd
                            ' Make ChunkLength string
                            ChnkLength = DataBtsRcvd.ToString("X") + vbCrLf
                            If _XConn.SendData(ASC2Byte.GetBytes(ChnkLength)) Then
                                If _XConn.SendData(DataBuff, 0, DataBtsRcvd) Then
                                    ChnkPrgr.ValI64 += DataBtsRcvd
                                    If _XConn.SendData(New Byte() {13, 10}) Then
                                        Dim EvtArg As New KsHttpChnkPrgsEventArgs(2, ChnkPrgr)
                                        EventControlProgress(EvtArg)
                                    Else
                                        _LastExcpt = _XConn.LastException
                                        SendErr = True
                                    End If
                                Else
                                    SendErr = True
                                End If
                            Else
                                _LastExcpt = _XConn.LastException
                                SendErr = True
                            End If
                        Else
                            _LastExcpt = _XConn.LastException
                            SendErr = True
                        End If
                    Loop Until (DataBtsRcvd < cBffSize) Or _StopWork Or IsDisposed Or IsDisposing Or SendErr

                    ' A payload that is an exact multiple of cBffSize ends with a read of 0 bytes.
                    ' The loop already sent that read as "0" CrLf plus the closing CrLf, which is
                    ' the terminating chunk, so this guard prevents a second terminator. Example:
                    ' 20480 bytes go out as chunks 2800, 2800, 0; 25000 bytes go out as 2800,
                    ' 2800, 11A8 and then the terminator below.
                    If (DataBtsRcvd > 0) And Not (_StopWork Or IsDisposed Or IsDisposing Or SendErr) Then
                        ' When last bytes sending ok, send terminator with "0 CrLf CrLf" 
                        If _XConn.SendData(New Byte() {48, 13, 10, 13, 10}) = False Then
                            _LastExcpt = _XConn.LastException
                            SendErr = True
                        End If
                    End If
                End If
            Else
                ' ##############################################################################################
                ' Request is to be sending RAW mode ##########################################################
                ' ##############################################################################################
                _MyRqst.GenerateRawData(False, _ShortUri)
                ChnkPrgr.MaxI64 = _MyRqst.CtrlRawLength
                ChnkPrgr.MinI64 = 0
                Do
                    ' Get complete stream 
                    If _MyRqst.GetData(DataBuff, 0, cBffSize, DataBtsRcvd) = True Then
                        If _XConn.SendData(DataBuff, 0, DataBtsRcvd) = True Then
                            ChnkPrgr.ValI64 += DataBtsRcvd
                            Dim EvtArg As New KsHttpChnkPrgsEventArgs(2, ChnkPrgr)
                            EventControlProgress(EvtArg)
                        Else
                            _LastExcpt = _XConn.LastException
                            SendErr = True
                        End If
                    Else
                        _LastExcpt = _XConn.LastException
                        SendErr = True
                    End If
                Loop Until (DataBtsRcvd < cBffSize) Or _StopWork Or IsDisposed Or IsDisposing Or SendErr

            End If
            ' Report transmission error
            If SendErr Then
                SendRequest = False
                _Logger.AddException(myID, "Can not send data. Connection maybe broken ...", "Transmission-Error")
            End If
        Catch ex As Exception
            If _LastExcpt Is Nothing Then
                _LastExcpt = ex
            End If
            _Logger.AddException(myID, ex)
            SendRequest = False
        End Try
        ' After a stop or a failed send the stream may hold part of a request, so the connection
        ' is dropped rather than kept for the next request.
        If _StopWork Or SendErr Then _XConn.Disconnect()
    End Function

    ' Receive a respone data package
    Private Function ReceiveResponse() As Boolean
        Dim myID As String = GetSourceName(_instanceID)
        Dim RetryConnErr As Boolean = False
        Try
            ' Set result
            ReceiveResponse = True

            ' Test for end of service/task
            If (_StopWork = True) Or IsDisposed Or IsDisposing Then
                ReceiveResponse = True
                Exit Function
            End If

            ' Clear previous ResultSet
            If _MyResp IsNot Nothing Then _MyResp.Dispose()
            ' A new response object for each call. The previous one is disposed, so a Response
            ' handed out by an earlier SendRequest is invalid from here on.
            _MyResp = New KsHttpResponse
            _MyResp.RequestMethod = _MyRqst.Method
            _MyResp.DelegateProgressData64 = AddressOf EventControlRespInp
            _MyResp.DontSaveData = False
            ' Receive data gateway ##########################################################
            Dim DataBuff(cBffSize - 1) As Byte
            Dim DataBtsRcvd As Int32 = 0
            Dim ValI64 As Int64 = 0
            Dim ChnkPrgrStr As String = _RecvMsg
            If String.IsNullOrEmpty(ChnkPrgrStr) Then ChnkPrgrStr = "empfangen ..."
            Dim ProcessStart As DateTime = DateTime.UtcNow
            Dim DataRcvd As Boolean = False
            Dim DataTotRcvd As Int64 = 0
            Dim DataChnkSize As New List(Of Int64)
            Dim IsTimeOut As Boolean

            ' TcpReceiverVers takes effect here, once for each response.
            _XConn.RecFunctionVers = _xConnRecVers

            ' Read all data packages to completion 
            Do
                ' Read one response package
                If _XConn.ReceiveData(DataBuff, 0, DataBtsRcvd) Then
                    If (DataBtsRcvd > 0) Then
                        ' Receive data > 0
                        DataRcvd = True
                        ' Resetting here turns the receive limit into an idle limit rather than a
                        ' total limit.
                        ProcessStart = DateTime.UtcNow
                        DataTotRcvd += DataBtsRcvd
                        DataChnkSize.Add(DataBtsRcvd)
                        ' If the response container rejects data, the loop ends and the connection
                        ' is dropped.
                        If _MyResp.AddData(DataBuff, DataBtsRcvd) = True Then
                            ' Succes written data to result container
                            ValI64 += DataBtsRcvd
                            ' Run progress events (ony if not chunked transmission)
                            If _MyResp.CtrlHeaderReceived Then
                                ' Header complete - handle chunk data events and increment counter
                                If Not _MyResp.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower.Equals("chunked") Then
                                    ' Direct increment only on length transmissions
                                    Dim tgAbort As Boolean = False
                                    EventControlRespInp(Me, 2, 0, _MyResp.ContentLenI64, ValI64, ChnkPrgrStr, tgAbort)
                                    _StopWork = _StopWork Or tgAbort
                                End If
                            End If
                            ' Short pause after each good packet. The setter keeps the value at 0
                            ' or more, and Sleep(0) only gives up the rest of the time slice.
                            If _LoopOkWaitTime > -1 Then Thread.Sleep(_LoopOkWaitTime)
                        Else
                            ' Error write to result container
                            RetryConnErr = True
                        End If
                    Else
                        ' Read loop overrun - make a small break before next receive action 
                        Thread.Sleep(_LoopWaitTime)
                    End If
                Else
                    ' Next receive-timeout or receive error
                    If _XConn.LastException Is Nothing = False Then
                        ' A exception is raised - may be by SocketError
                        If (_XConn.LastException.InnerException IsNot Nothing) AndAlso TypeOf _XConn.LastException.InnerException Is System.Net.Sockets.SocketException Then
                            ' SocketErrorCodes 
                            Dim SErr As System.Net.Sockets.SocketException = DirectCast(_XConn.LastException.InnerException, System.Net.Sockets.SocketException)
                            ' Windows Sockets codes. 10053 (connection aborted on this host)
                            ' disposes the connection and ends the loop. 10060 (timed out) and
                            ' 10035 (would block) count as "no data yet" and keep polling, bounded
                            ' only by the timeouts checked below. Any other code ends the loop as
                            ' a receive error.
                            Select Case SErr.ErrorCode
                                Case System.Net.Sockets.SocketError.ConnectionAborted   ' An established connection was aborted by the software in your host machine.
                                    ' Client side breaks down communication by an self-initiated disconnect (via Logout) or by running shutdown procedures.
                                    _ServerReachable = False
                                    _XConn.Dispose()
                                    _XConn = Nothing
                                    RetryConnErr = True
                                Case System.Net.Sockets.SocketError.TimedOut   '  A connection attempt failed because the connected party did not properly respond after a period of time, or established connection failed because connected host has failed to respond
                                    ' Server side stopped (gracefully) by an controlled shutdown or otherwise more TimeConnectPrblm 
                                    ' .. too much load or server has gone off, restart server on other machine ...
                                    Thread.Sleep(50)
                                    RetryConnErr = False
                                Case System.Net.Sockets.SocketError.WouldBlock   ' A non-blocking socket operation could not be completed immediately.
                                    ' Server currently not response because no data is available for now, retry ...
                                    _Logger.AddTrace("Socketerror ""10035"" - NO ERROR, no further action", myID)
                                    Thread.Sleep(50)
                                    RetryConnErr = False
                                Case Else
                                    _LastExcpt = _XConn.LastException
                                    RetryConnErr = True
                            End Select
                            SErr = Nothing
                        Else
                            _LastExcpt = _XConn.LastException
                            RetryConnErr = True
                        End If
                    Else
                        _LastExcpt = _XConn.LastException
                        RetryConnErr = True
                    End If
                    If (RetryConnErr = False) Then
                        Thread.Sleep(_LoopWaitTime)
                    End If
                End If
                ' Check timeouts: no data at all or no further data
                IsTimeOut = (CInt(DateTime.UtcNow.Subtract(ProcessStart).TotalMilliseconds) > _DataTimeOut And Not DataRcvd) _
                        Or (DateTime.UtcNow.Subtract(ProcessStart).TotalMilliseconds > _RecvTimeOut And DataRcvd)
            Loop Until _MyResp.DataComplete Or _StopWork Or RetryConnErr Or IsDisposed Or IsDisposing Or IsTimeOut Or _MyResp.CtrlAbortRequest
            ' Raised as an exception so the catch below records it and the connection is dropped.
            If IsTimeOut Then
                Throw New ApplicationException("Data-timeout (after " + _DataTimeOut.ToString("#,##0") + " ms). Connection maybe broken ...")
            End If
            If RetryConnErr Then
                ReceiveResponse = False
                _Logger.AddException(myID, "Can not receive data. Connection maybe broken ...", "Transmission-Error")
            End If
            ' A user abort makes the receive fail and closes the connection even if data arrived.
            If _MyResp.CtrlAbortRequest Then
                ' Abort requested by user 
                ReceiveResponse = False
                _Logger.AddTrace(myID, "Abort requested by user. Will close connection!")
                _XConn.Disconnect()
            End If

            ' Return - done 
        Catch ex As Exception
            ' Log
            If _LastExcpt Is Nothing Then _LastExcpt = ex
            _Logger.AddException(myID, ex)
            RetryConnErr = True
            ReceiveResponse = False
        End Try
        ' Same on the receive side: after an error or a stop, bytes left from this response must
        ' not be read as part of a later one.
        If (_StopWork Or RetryConnErr) AndAlso _XConn IsNot Nothing Then _XConn.Disconnect()
    End Function

#End Region ' Send and receive functions

#Region "Event-wrapper"
    ' Wrapper for event progress report / test threadsafe condition, don't fire if in process of dispose or self-dispose
    Private Sub EventControlProgress(ByRef EvtArg As KsHttpChnkPrgsEventArgs)
        Dim myID As String = GetSourceName(_instanceID)
        ' An Abort set by a handler is added to _StopWork, which ends the running send or receive
        ' loop.
        Try
            ' Don't raise events if either 
            If (_FireEvents = False Or IsDisposed Or IsDisposing Or _StopWork) And (Not _XConn Is Nothing) Then Exit Sub
            ' No progress is raised once the connection reports itself disconnected.
            If _XConn.IsConnected = False Then Exit Sub
            ' Do the event
            RaiseEvent Progress(Me, EvtArg)
            ' In any case 
            _StopWork = _StopWork Or EvtArg.Abort
        Catch ex As Exception
            _Logger.AddException(myID, ex)
        End Try
    End Sub
    ' Wrapper for event connect report / test threadsave condition, don't if self-initiate shutdown
    Private Sub EventControlIsConn()
        Dim myID As String = GetSourceName(_instanceID)
        Try
            ' Don't raise events if either 
            If _FireEvents = False Or (IsDisposed Or IsDisposing Or _StopWork) Then Exit Sub
            ' Do the event
            Dim tArg As KsTcpConnectEventArgs = Nothing
            If _XConn Is Nothing Then
                tArg = New KsTcpConnectEventArgs(False)
            Else
                tArg = New KsTcpConnectEventArgs(_XConn.IsConnected)
            End If
            RaiseEvent Connection(Me, tArg)
            _StopWork = _StopWork Or tArg.Abort
        Catch ex As Exception
            _Logger.AddException(myID, ex)
        End Try
    End Sub
    ' Wrapper for receive chunk progress report 
    Private Sub EventControlRespInp(ByVal Sender As Object, Index As Int32, Min As Int64, Max As Int64, Value As Int64, Message As String, ByRef Abort As Boolean)
        Dim myID As String = GetSourceName(_instanceID)
        Try
            ' Raise event returns abort (true / false)
            Dim EvtArgs As KsHttpChnkPrgsEventArgs
            Dim ChnkPrgr As New KsHttpChnkPrgr
            ChnkPrgr.MinI64 = Min
            ChnkPrgr.MaxI64 = Max
            ChnkPrgr.ValI64 = Value
            ChnkPrgr.Message = Message
            EvtArgs = New KsHttpChnkPrgsEventArgs(Index, ChnkPrgr)
            EventControlProgress(EvtArgs)
            ' Hands the handler's Abort back to the caller through the ByRef parameter.
            Abort = EvtArgs.Abort
        Catch ex As Exception
            _Logger.AddException(myID, ex)
        End Try
    End Sub

#End Region ' Event-wrapper

End Class
