Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security

Namespace Http
''' <summary>
''' Holds at most one TCP connection, optionally wrapped in SSL, and reuses it across SendRequest
''' calls while endpoint and SSL flag stay the same.
''' </summary>
<Global.System.CLSCompliant(True)> _
Public Class KsHttpTcpClient
    Implements IDisposable

#Region "internal class fields"
    ''' <summary>
    ''' A per-instance GUID prefix written into ReturnMessage, so messages from several clients can
    ''' be told apart.
    ''' </summary>
    Private _instanceID As String = "[" & System.Guid.NewGuid.ToString & "] "
    Private _LingerTime As Integer = 1000
    Private _ReceiveTimeOut As Integer = 30000
    Private _SendTimeOut As Integer = 30000
    Private _ConnTimeOut As Integer = 10000
    Private _EndPointString As String = String.Empty
    Private _EndPointPort As Integer = 0
    Private _UsedSSL As Boolean = False
    Private _ReturnCode As Integer
    Private _ConnectionHoldTime As Integer = 0
    Private _ConnStartTime As DateTime
    Private _ReturnMsg As String = String.Empty
    Private _StopWork As Boolean = False
    Private _Stopped As Boolean = False
    Private _TcpConn As TcpClient = Nothing
    Private _NwStream As NetworkStream = Nothing
    Private _SslStream As SslStream = Nothing
    Private _disposedValue As Boolean = False
#End Region

#Region "constructors"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Values go through the property setters, so they are clamped the same way.
    ''' </summary>
    Public Sub New(ByVal xRecTimeOut As Integer, ByVal xSndTimeOut As Integer)
        MyBase.New()
        Me.ReceiveTimeOut = xRecTimeOut
        Me.SendTimeOut = xSndTimeOut
    End Sub

    Public Sub New(ByVal xRecTimeOut As Integer, ByVal xSndTimeOut As Integer, ByVal xLingerTime As Integer)
        MyBase.New()
        Me.ReceiveTimeOut = xRecTimeOut
        Me.SendTimeOut = xSndTimeOut
        Me.LingerTime = xLingerTime
    End Sub
#End Region

#Region "class properties"

    ''' <summary>
    ''' Milliseconds, clamped to 0..60000. It serves both as the wait before shutdown and as the
    ''' socket close timeout.
    ''' </summary>
    Public Property LingerTime() As Integer
        Get
            Return _LingerTime
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 60000
                    value = 60000
            End Select
            _LingerTime = value
        End Set
    End Property

    ''' <summary>
    ''' Seconds, clamped to 0..7200. With 0, a connection is never kept between requests.
    ''' </summary>
    Public Property ConnectionHoldTime() As Integer
        Get
            Return Me._ConnectionHoldTime
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 0
                    Me._ConnectionHoldTime = 0
                Case Is > 7200
                    Me._ConnectionHoldTime = 7200
                Case Else
                    Me._ConnectionHoldTime = value
            End Select

        End Set
    End Property

    Public ReadOnly Property InstanceID() As String
        Get
            Return _instanceID
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds, clamped to 0..300000, and applied only when a new connection is opened. 0
    ''' means reads wait without limit.
    ''' </summary>
    Public Property ReceiveTimeOut() As Integer
        Get
            Return _ReceiveTimeOut
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 300000
                    value = 300000
            End Select
            _ReceiveTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Milliseconds, clamped to 0..300000, and applied only when a new connection is opened. 0
    ''' means writes wait without limit.
    ''' </summary>
    Public Property SendTimeOut() As Integer
        Get
            Return _SendTimeOut
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 300000
                    value = 300000
            End Select
            _SendTimeOut = value
        End Set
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


    Public ReadOnly Property IsStopped() As Boolean
        Get
            Return _Stopped
        End Get
    End Property

    Public Property StopWork() As Boolean
        Get
            Return _StopWork
        End Get
        Set(ByVal value As Boolean)
            ' Once StopWork is True it can never be set back to False on this instance. Every
            ' later SendRequest then returns False at once, with IsStopped True.
            If _StopWork = False Then
                _StopWork = value
            End If
        End Set
    End Property
#End Region

#Region "public classmethods"
    ''' <summary>
    ''' Sendet by properties exactly definied request to exactly defined server
    ''' Possibles ReturnCodes (&lt;0):
    ''' <para>
    ''' -10: Cache entry not found
    ''' -11: Can't connect to remote endpoint via transportlayer
    ''' -12: Connection closed unexpected
    ''' -13: Connection closed even "keep alive" says in protocol
    ''' -14: Request data exceeded maximum size
    ''' -15: Can't resolve remote server name
    ''' -16: An internal asynchronus process is pending
    ''' -17: Can't resolve proxy server name
    ''' -18: Server answer isn't completely
    ''' -19: Request canceled, normally by "request.abort()"
    ''' -20: Request prohibited by cachepolicy (to hard)
    ''' -21: Request prohibited by proxy
    ''' -22: Can't connect via SSL
    ''' -23: Can't send the request completly to server
    ''' -24: The request timed out
    ''' -25: Check of servercertificate failed
    ''' -26: Other errors (see exception details in msg)
    ''' </para>
    ''' </summary>
    ''' <param name="Request">Requestobject filled with data (by calling routine)</param>
    ''' <param name="Resp">Responseobject filled with data (by this routine)</param>
    ''' <returns>True if OK, else False</returns>
    ''' <remarks>Notice: no (automatic) try on DNS-error!</remarks>
    Public Function SendRequest(ByVal Request As KsHttpRequest, ByRef Resp As KsHttpResponse) As Boolean
        ' Status marks the step reached and is written into every exception message, so keep the
        ' numbers unique when adding steps.
        Dim Status As Integer = 0
        Dim RetVal As Boolean = True
        Dim HttpResult As ObleZa.Common.Server.KsMsgReceiveState
        Try
            Status = 1
            If Me._StopWork Then
                Me._Stopped = True
                Return False
            Else
                Me._Stopped = False
            End If
            Me._ReturnCode = 0
            Me._ReturnMsg = String.Empty

            Status = 2
            ' Any response object passed in is replaced; the caller's own instance is never
            ' filled.
            Resp = New KsHttpResponse
            If Request Is Nothing Then
                ' Besides the listed codes, this method also sets -100, -101, -102 and -1 to -6.
                Me._ReturnCode = -100
                Me._ReturnMsg = "No request data!"
                Return False
            End If

            Status = 3
            ' An empty URI is derived from the full URL before server, port and endpoint are taken
            ' from the request.
            If String.IsNullOrEmpty(Request.URI) Then
                Request.URI = Request.GetUriOfTotReqStr()
            End If
            ' SSL is chosen by the URL scheme alone, compared case-insensitively.
            Dim xUsedSsl As Boolean = Request.TotalRequestURL.ToLower.StartsWith("https://")

            ' The open connection is reused only if it is still alive, targets the same endpoint
            ' string and uses the same SSL flag. Otherwise it is closed and a new one is made.
            If Me._TcpConn Is Nothing Then
                'There is no Objekt...
                Status = 4
                Me._TcpConn = Me.TcpConn(Request.GetServerOfTotReqStr, Request.GetPortOfTotReqStr)
                If Me._StopWork Then
                    Return False
                End If
            ElseIf Me.IsConnected And Me._EndPointString.Equals(Request.GetEndPointOfTotReqStr) And Me._UsedSSL = xUsedSsl Then
                'Connection exists and is needed endpoint

                'Check if conntime exceeded to start new session
                Dim NowTime As DateTime = Now
                Dim xHoldTime As TimeSpan = NowTime.Subtract(Me._ConnStartTime)
                ' ConnectionHoldTime is in seconds and is compared with fractional elapsed
                ' seconds. With 30, a connection opened 30.4 s ago is closed and reopened. With 0,
                ' any reused connection is reopened.
                If xHoldTime.TotalSeconds > Me._ConnectionHoldTime Then
                    Status = 5
                    Me.TcpDisConn(False)
                    ' TcpDisConn waits LingerTime, so a stop request may arrive in the meantime;
                    ' it is checked before reconnecting.
                    If Me._StopWork Then
                        Return False
                    End If
                    Me._TcpConn = Me.TcpConn(Request.GetServerOfTotReqStr, Request.GetPortOfTotReqStr)
                End If
            Else
                'Connection exists, but no needed endpoint or dead
                Status = 6

                Me.TcpDisConn(False)
                If Me._StopWork Then
                    Return False
                End If
                Me._TcpConn = Me.TcpConn(Request.GetServerOfTotReqStr, Request.GetPortOfTotReqStr)
            End If

            Status = 7
            ' A failed connect can leave no client object or a dead one; both cases report -101.
            If Me._TcpConn Is Nothing Then
                Me._ReturnCode = -101
                Me._ReturnMsg = Me.InstanceID & "Connection not established (no TCP-Socketobject)!"
                Return False
            ElseIf Not (Me.IsConnected) Then
                Me._ReturnCode = -101
                Me._ReturnMsg = Me.InstanceID & "Connection not established (conn-check FAILED!)!"
                Return False
            End If
            ' Endpoint and SSL flag are recorded only after the connection check passed, so the
            ' next call compares against a connection that really exists.
            Me._EndPointString = Request.GetEndPointOfTotReqStr
            Me._UsedSSL = xUsedSsl

            '---------------------------------
            'TransportData to Server sending:
            '---------------------------------
            Status = 8
            Dim MemStream As New IO.MemoryStream(Request.ToTransportData)

            Status = 9
            Dim Buffer(1023) As Byte
            Dim ReaderBytes As Integer = 0
            Dim TotalRead As Long = 0

            '---------------------------------------------------------
            Status = 10
            ' The network stream is kept between calls on the same connection. TcpDisConn clears
            ' it together with the client.
            If Me._NwStream Is Nothing Then
                Me._NwStream = Me._TcpConn.GetStream
            End If
            If Not (xUsedSsl) Then
                Do
                    '--------------------------------
                    Status = 11
                    ' Copies in 1024-byte chunks and stops at the first short read; that short
                    ' chunk is still written. For example, 2500 bytes go out as 1024, 1024 and
                    ' 452, and 2048 bytes end with a zero-byte write.
                    ReaderBytes = MemStream.Read(Buffer, 0, Buffer.Length)
                    Me._NwStream.Write(Buffer, 0, ReaderBytes)
                    TotalRead += ReaderBytes
                    Status = 12
                Loop Until (ReaderBytes < Buffer.Length Or Me._StopWork)
                Status = 13
                MemStream.Close()
                MemStream.Dispose()
                Me._NwStream.Flush()
                If Me._StopWork Then
                    Return False
                End If
            Else
                Status = 14
                ' The SslStream lives as long as the connection, so the handshake runs once per
                ' connection. TcpDisConn clears it, so a new connection gets a new handshake. The
                ' certificate name is checked against the server name taken from the URL.
                If Me._SslStream Is Nothing Then
                    Me._SslStream = New System.Net.Security.SslStream(Me._NwStream, False, AddressOf Me.ValidateSslServerCert, Nothing)
                    Status = 15
                    Me._SslStream.AuthenticateAsClient(Request.GetServerOfTotReqStr)
                End If
                Do
                    Status = 16
                    ReaderBytes = MemStream.Read(Buffer, 0, Buffer.Length)
                    Status = 17
                    Me._SslStream.Write(Buffer, 0, ReaderBytes)
                    TotalRead += ReaderBytes
                Loop Until (ReaderBytes < Buffer.Length Or Me._StopWork)
                Status = 18
                MemStream.Close()
                MemStream.Dispose()
                Me._SslStream.Flush()
                If Me._StopWork Then
                    Return False
                End If
            End If

            '--------------------------------------
            '   READ Response; wait for finished message/timeout elapsed/stop command/server discon or error
            '-------------------------------------
            Status = 19
            Dim RxBuffer(1023) As Byte
            Dim RxReaderBytes As Integer = 0
            Dim LenSoFar As Long = 0
            Dim RxTotalRead As Long = 0
            MemStream = New IO.MemoryStream
            Status = 20
            ' Reading continues while the response reports nothing received, an incomplete header
            ' or an incomplete message. Any other state, a closed connection or a stop request
            ' ends it. Each Read blocks up to ReceiveTimeOut ms; a timeout surfaces from the
            ' stream as an IOException and ends in the general handler with -6.
            Do
                If Not (xUsedSsl) Then
                    Status = 21
                    RxReaderBytes = Me._NwStream.Read(RxBuffer, 0, RxBuffer.Length)
                Else
                    'Connection with SSL
                    Status = 22
                    RxReaderBytes = Me._SslStream.Read(RxBuffer, 0, RxBuffer.Length)
                End If
                If RxReaderBytes > 0 Then
                    Status = 23
                    MemStream.Write(RxBuffer, 0, RxReaderBytes)
                    RxTotalRead += RxReaderBytes
                    If LenSoFar <= 0 Then
                        LenSoFar -= RxReaderBytes
                    End If
                    Status = 24
                    ' Each chunk is handed on as Base64 of exactly the bytes read, and the
                    ' response object decides whether the message is complete.
                    HttpResult = Resp.AddReceivedData(Convert.ToBase64String(RxBuffer, 0, RxReaderBytes))

                Else
                    ' A zero-byte read means the server closed the connection. The last state
                    ' reached then decides the result, and anything but MessageComplete gives
                    ' -102.
                    Status = 25
                    'Connection closed by the server
                    Exit Do
                End If
            Loop Until Not (HttpResult = KsMsgReceiveState.NothingReceived Or HttpResult = KsMsgReceiveState.HeaderIncomplete Or HttpResult = KsMsgReceiveState.MessageIncomplete) Or Me._StopWork
            '--------------
            Status = 26
            If Me._StopWork Then
                Return False
            End If

            ' Responsestate and ReturnCode setting (by defined user-function)
            Status = 27
            If HttpResult = KsMsgReceiveState.MessageComplete Then
                RetVal = True
            Else
                RetVal = False
                Me._ReturnCode = -102
                Me._ReturnMsg = Me.InstanceID & "Response maybe corrupt. Resultstate: """ & HttpResult.ToString & """"
            End If

            Status = 28
            ' The connection stays open only if the request or the response asks for keep-alive
            ' and ConnectionHoldTime is above 0. Otherwise it is closed here with Reuse True.
            If Not (Request.KeepAlive Or Resp.KeepAlive) Or Me._ConnectionHoldTime = 0 Then
                Me.TcpDisConn(True)
            End If

        Catch err As Net.Sockets.SocketException
            Me._ReturnCode = err.ErrorCode
            ' A socket error code of 0 becomes -1, so a failure never reports 0.
            If Me._ReturnCode = 0 Then
                Me._ReturnCode = -1
            End If
            Me._ReturnMsg = Me.InstanceID & "[" & err.GetType.Name & "](" & Status.ToString & ") -> " & err.Message
            Return False

        Catch err As Net.ProtocolViolationException
            Me._ReturnCode = -2
            Me._ReturnMsg = Me.InstanceID & "[" & err.GetType.Name & "](" & Status.ToString & ") -> Parameters don't match to protocol -> " & err.Message
            Return False

        Catch err As NotSupportedException
            Me._ReturnCode = -3
            Me._ReturnMsg = Me.InstanceID & "[" & err.GetType.Name & "](" & Status.ToString & ") -> Cache not allowed at datasending-requests -> " & err.Message
            Return False

        Catch err As System.Net.WebException
            'HTTP 400 and up (codes)
            'WebExceptions here (inner exceptions or direct)
            RetVal = False
            Me._ReturnMsg = Me.InstanceID & "[" & err.GetType.Name & "](" & Status.ToString & ") -> "
            ' Statuses not handled below, including Success, leave the code at 0, which becomes -4
            ' at the end of this handler.
            Select Case err.Status
                Case WebExceptionStatus.CacheEntryNotFound
                    Me._ReturnCode = -10
                    Me._ReturnMsg &= "Cache entry not found. Message: " & err.Message
                Case WebExceptionStatus.ConnectFailure
                    Me._ReturnCode = -11
                    Me._ReturnMsg &= "Can't connect to remote endpoint at transportlayer. Message: " & err.Message
                Case WebExceptionStatus.ConnectionClosed
                    Me._ReturnCode = -12
                    Me._ReturnMsg &= "Connection closed unexpected. Message: " & err.Message
                Case WebExceptionStatus.KeepAliveFailure
                    Me._ReturnCode = -13
                    Me._ReturnMsg &= "Connection closed even ""keep alive"" was sent. Message: " & err.Message
                Case WebExceptionStatus.MessageLengthLimitExceeded
                    Me._ReturnCode = -14
                    Me._ReturnMsg &= "Request exceeded maximum size. Message: " & err.Message
                Case WebExceptionStatus.NameResolutionFailure
                    Me._ReturnCode = -15
                    Me._ReturnMsg &= "Can't resolve remotename. Message: " & err.Message
                Case WebExceptionStatus.Pending
                    Me._ReturnCode = -16
                    Me._ReturnMsg &= "An internal asynchronus process is pending. Message: " & err.Message
                ' For HTTP errors the HTTP status becomes ReturnCode, a positive value, and the
                ' call returns True. A failure while reading the response is ignored; the code
                ' then stays 0 and becomes -4.
                Case WebExceptionStatus.ProtocolError
                    Try
                        Dim xWebResp As Net.HttpWebResponse = CType(err.Response, Net.HttpWebResponse)
                        Me._ReturnCode = CInt(xWebResp.StatusCode)
                        Me._ReturnMsg &= xWebResp.StatusDescription
                        xWebResp = Nothing
                        If Resp Is Nothing Then
                            Resp = New KsHttpResponse
                            Resp.StatusCode = Me._ReturnCode
                            Resp.StatusMsg = Me._ReturnMsg
                        End If
                        RetVal = True
                    Catch ex As Exception
                    End Try
                Case WebExceptionStatus.ProxyNameResolutionFailure
                    Me._ReturnCode = -17
                    Me._ReturnMsg &= "Can't resolve proxyhostname. Message: " & err.Message
                Case WebExceptionStatus.ReceiveFailure
                    Me._ReturnCode = -18
                    Me._ReturnMsg &= "Serveranswer isn't complete. Message: " & err.Message
                Case WebExceptionStatus.RequestCanceled
                    Me._ReturnCode = -19
                    Me._ReturnMsg &= "Request canceled, probably by ""request.abort"". Message: " & err.Message
                Case WebExceptionStatus.RequestProhibitedByCachePolicy
                    Me._ReturnCode = -20
                    Me._ReturnMsg &= "Request prohibited by cachepolicy. Message: " & err.Message
                Case WebExceptionStatus.RequestProhibitedByProxy
                    Me._ReturnCode = -21
                    Me._ReturnMsg &= "Request prohibited by proxy. Message: " & err.Message
                Case WebExceptionStatus.SecureChannelFailure
                    Me._ReturnCode = -22
                    Me._ReturnMsg &= "Can't connect via SSL. Message: " & err.Message
                Case WebExceptionStatus.SendFailure
                    Me._ReturnCode = -23
                    Me._ReturnMsg &= "Can't send the request completly. Message: " & err.Message
                Case WebExceptionStatus.Success
                Case WebExceptionStatus.Timeout
                    Me._ReturnCode = -24
                    Me._ReturnMsg &= "Timeout occures. Message: " & err.Message
                Case WebExceptionStatus.TrustFailure
                    Me._ReturnCode = -25
                    Me._ReturnMsg &= "Can't check server-certificate. Message: " & err.Message
                Case WebExceptionStatus.UnknownError
                    Me._ReturnCode = -26
                    Me._ReturnMsg &= "Not specified error. Message: " & err.Message
            End Select
            If Me._ReturnCode = 0 Then
                Me._ReturnCode = -4
            End If

        Catch err As InvalidOperationException
            Me._ReturnCode = -5
            Me._ReturnMsg = Me.InstanceID & "[" & err.GetType.Name & "](" & Status.ToString & ") -> Invalid operation -> " & err.Message
            Return False

        Catch err As Exception
            Me._ReturnCode = -6
            Me._ReturnMsg = Me.InstanceID & "[" & err.GetType.Name & "](" & Status.ToString & ") -> General exception -> " & err.Message
            Return False

        Finally
            ' Only negative codes drop the connection here. A positive socket error code, or an
            ' HTTP status from the ProtocolError branch, leaves it as it is.
            If Me._ReturnCode < 0 Then
                Me.TcpDisConn(False)
            End If
            ' Makes sure the caller never gets Nothing back in Resp, whatever path was taken.
            If Resp Is Nothing Then
                Resp = New KsHttpResponse
            End If
            ' IsStopped is True after every call, not only after a stop; it is False only while a
            ' call is running.
            Me._Stopped = True

        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Sends an simple get-request to requested server (with all defaults-params)
    ''' Possibles ReturnCodes (&lt;0):
    ''' <para>
    ''' -200: Overall error on sending request (check msg details)
    ''' ####################################
    ''' Inherited from SendRequest(Request, respons)
    ''' -10: Cache entry not found
    ''' -11: Can't connect to remote endpoint via transportlayer
    ''' -12: Connection closed unexpected
    ''' -13: Connection closed even "keep alive" says in protocol
    ''' -14: Request data exceeded maximum size
    ''' -15: Can't resolve remote server name
    ''' -16: An internal asynchronus process is pending
    ''' -17: Can't resolve proxy server name
    ''' -18: Server answer isn't completely
    ''' -19: Request canceled, normally by "request.abort()"
    ''' -20: Request prohibited by cachepolicy (to hard)
    ''' -21: Request prohibited by proxy
    ''' -22: Can't connect via SSL
    ''' -23: Can't send the request completly to server
    ''' -24: The request timed out
    ''' -25: Check of servercertificate failed
    ''' -26: Other errors (see exception details in msg)
    ''' </para>
    ''' </summary>
    ''' <param name="URL">Complete URL</param>
    ''' <param name="Resp">Responseobject filled with data (by this routine)</param>
    ''' <returns>True if OK, else False</returns>
    ''' <remarks>Notice: no (automatic) try on DNS-error!</remarks>
    Public Function SendRequest(ByVal URL As String, ByRef Resp As KsHttpResponse) As Boolean
        Try
            Me._ReturnCode = 0
            Me._ReturnMsg = String.Empty
            Dim xRequest As New KsHttpRequest
            With xRequest
                .TotalRequestURL = URL
                .URI = .GetUriOfTotReqStr()
                .Method = KsHttpMethods.GET
                ' Keep-alive is requested exactly when ConnectionHoldTime is above 0.
                .KeepAlive = If(Me.ConnectionHoldTime > 0, True, False)
            End With
            ' Codes from the inner call pass through unchanged; -200 only covers building the
            ' request.
            Return Me.SendRequest(xRequest, Resp)

        Catch ex As Exception
            Me._ReturnCode = -200
            Me._ReturnMsg = Me.InstanceID & "[" & ex.GetType.Name & "] -> SEND-ERROR (2) -> " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends an request to requested server with (string)data to defined URL
    ''' Possibles ReturnCodes (&lt;0):
    ''' <para>
    ''' -200: Overall error on sending request (check msg details)
    ''' ####################################
    ''' Inherited from SendRequest(Request, respons)
    ''' -10: Cache entry not found
    ''' -11: Can't connect to remote endpoint via transportlayer
    ''' -12: Connection closed unexpected
    ''' -13: Connection closed even "keep alive" says in protocol
    ''' -14: Request data exceeded maximum size
    ''' -15: Can't resolve remote server name
    ''' -16: An internal asynchronus process is pending
    ''' -17: Can't resolve proxy server name
    ''' -18: Server answer isn't completely
    ''' -19: Request canceled, normally by "request.abort()"
    ''' -20: Request prohibited by cachepolicy (to hard)
    ''' -21: Request prohibited by proxy
    ''' -22: Can't connect via SSL
    ''' -23: Can't send the request completly to server
    ''' -24: The request timed out
    ''' -25: Check of servercertificate failed
    ''' -26: Other errors (see exception details in msg)
    ''' </para>
    ''' </summary>
    ''' <param name="URL">Complete URL</param>
    ''' <param name="Data">Requestdata (bin must be BAse64-Encoded to send)</param>
    ''' <param name="Resp">Responseobject filled with data (by this routine)</param>
    ''' <returns>True if OK, else False</returns>
    ''' <remarks>Notice: no (automatic) try on DNS-error!</remarks>
    Public Function SendRequest(ByVal URL As String, ByVal Data As String, ByVal Method As KsHttpMethods, ByRef Resp As KsHttpResponse) As Boolean
        Try
            Me._ReturnCode = 0
            Me._ReturnMsg = String.Empty
            Dim xRequest As New KsHttpRequest
            With xRequest
                .TotalRequestURL = URL
                .URI = .GetUriOfTotReqStr()
                .ContentUTF8 = Data
                .Method = Method
                ' This overload never requests keep-alive. The connection is still kept if the
                ' server's response asks for it and ConnectionHoldTime is above 0.
                .KeepAlive = False
            End With
            Return Me.SendRequest(xRequest, Resp)

        Catch ex As Exception
            Me._ReturnCode = -200
            Me._ReturnMsg = Me.InstanceID & "[" & ex.GetType.Name & "] -> SEND-ERROR (3) -> " & ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Sends an request to requested server with (bin or string)data to defined URL
    ''' Possibles ReturnCodes (&lt;0):
    ''' <para>
    ''' -200: Overall error on sending request (check msg details)
    ''' ####################################
    ''' Inherited from SendRequest(Request, respons)
    ''' -10: Cache entry not found
    ''' -11: Can't connect to remote endpoint via transportlayer
    ''' -12: Connection closed unexpected
    ''' -13: Connection closed even "keep alive" says in protocol
    ''' -14: Request data exceeded maximum size
    ''' -15: Can't resolve remote server name
    ''' -16: An internal asynchronus process is pending
    ''' -17: Can't resolve proxy server name
    ''' -18: Server answer isn't completely
    ''' -19: Request canceled, normally by "request.abort()"
    ''' -20: Request prohibited by cachepolicy (to hard)
    ''' -21: Request prohibited by proxy
    ''' -22: Can't connect via SSL
    ''' -23: Can't send the request completly to server
    ''' -24: The request timed out
    ''' -25: Check of servercertificate failed
    ''' -26: Other errors (see exception details in msg)
    ''' </para>
    ''' </summary>
    ''' <param name="URL">Complete URL</param>
    ''' <param name="Data">Requestdata (bin must be BAse64-Encoded to send)</param>
    ''' <param name="Resp">Responseobject filled with data (by this routine)</param>
    ''' <returns>True if OK, else False</returns>
    ''' <remarks>Notice: no (automatic) try on DNS-error!</remarks>
    Public Function SendRequest(ByVal URL As String, ByVal Data As String, ByVal DataIsBin As Boolean, ByVal KeepAlive As Boolean, ByVal Method As KsHttpMethods, ByRef Resp As KsHttpResponse) As Boolean
        Try
            Me._ReturnCode = 0
            Me._ReturnMsg = String.Empty
            Dim xRequest As New KsHttpRequest
            With xRequest
                .TotalRequestURL = URL
                .URI = .GetUriOfTotReqStr()
                If DataIsBin Then
                    ' Data must be Base64 when DataIsBin is set. Invalid Base64 throws here and is
                    ' reported as -200.
                    .ContentBinary = Convert.FromBase64String(Data)
                Else
                    .ContentUTF8 = Data
                End If
                .Method = Method
                .KeepAlive = KeepAlive
            End With
            Return Me.SendRequest(xRequest, Resp)

        Catch ex As Exception
            Me._ReturnCode = -200
            Me._ReturnMsg = Me.InstanceID & "[" & ex.GetType.Name & "] -> SEND-ERROR (4) -> " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closes the SSL stream, the network stream and the socket, in that order. Each step sits in a
    ''' Finally, so a step that throws does not skip the next, and all references end up Nothing.
    ''' Exceptions from the socket steps are swallowed.
    ''' </summary>
    Public Sub TcpDisConn(ByVal Reuse As Boolean)
        ' The SslStream was created with leaveInnerStreamOpen False, so closing it also closes the
        ' network stream. The block below covers the non-SSL case.
        If Not (Me._SslStream Is Nothing) Then
            Try
                Me._SslStream.Flush()
            Finally
                Try
                    Me._SslStream.Close()
                Finally
                    Try
                        Me._SslStream.Dispose()
                    Finally
                        Me._SslStream = Nothing
                    End Try
                End Try
            End Try
        End If
        If Not (Me._NwStream Is Nothing) Then
            Try
                Me._NwStream.Flush()
            Finally
                Try
                    Me._NwStream.Close()
                Finally
                    Try
                        Me._NwStream.Dispose()
                    Finally
                        Me._NwStream = Nothing
                    End Try
                End Try
            End Try
        End If
        If Not (Me._TcpConn Is Nothing) Then
            Try
                Try
                    Dim xShutDownTime As DateTime = Now
                    Dim xTimeWaited As TimeSpan
                    ' Always blocks the calling thread for at least LingerTime milliseconds, in 10
                    ' ms steps, before shutting down. With the default that is about 1000 ms, and
                    ' every reconnect, every closing request and Dispose pays this wait.
                    Do

                        Threading.Thread.Sleep(10)
                        xTimeWaited = Now.Subtract(xShutDownTime)
                    Loop While Not (xTimeWaited.TotalMilliseconds > Me._LingerTime)
                    Me._TcpConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                Finally
                    Try
                        ' Lets queued data drain for up to LingerTime milliseconds before the
                        ' socket is released.
                        Me._TcpConn.Client.Close(CInt(System.Math.Ceiling(Me._LingerTime / 1000.0)))
                    Finally
                        Try
                            Me._TcpConn.Client.Disconnect(Reuse)
                        Finally
                            Try
                                Me._TcpConn.Close()
                            Finally
                                Me._TcpConn = Nothing
                            End Try
                        End Try
                    End Try
                End Try
            Catch ex As Exception
            End Try
            Me._TcpConn = Nothing
        End If
    End Sub

    Public Function IsConnected() As Boolean
        ' Nothing passes a False temporary to the ByRef parameter, so the busy flag is discarded.
        Return Me.IsConnected(Nothing)
    End Function

    ''' <summary>
    ''' SendLock is True only when the socket is alive but its send buffer is full.
    ''' </summary>
    Public Function IsConnected(ByRef SendLock As Boolean) As Boolean
        Dim xSourMeth As String = "KsHttpClient.IsConnected: "
        Try
            Dim RetVal As Boolean = False
            Dim xIsBlocking As Boolean
            SendLock = False
            If Me._TcpConn Is Nothing Then
                Return False
            ElseIf Not (Me._TcpConn.Connected) Then
                Return False
            Else
                xIsBlocking = Me._TcpConn.Client.Blocking
                Try
                    Dim xBuffer(0) As Byte
                    Me._TcpConn.Client.Blocking = False
                    ' A zero-byte send in non-blocking mode probes the socket without putting data
                    ' on the wire. TcpClient.Connected alone only reflects the outcome of the last
                    ' operation.
                    Me._TcpConn.Client.Send(xBuffer, 0, System.Net.Sockets.SocketFlags.None)
                    ' A readable socket with no data waiting means the peer has closed it.
                    If Me._TcpConn.Client.Poll(0, SelectMode.SelectRead) AndAlso Me._TcpConn.Client.Available = 0 Then
                        Return False
                    End If
                    SendLock = False
                    Return True
                Catch err As System.Net.Sockets.SocketException
                    ' 10035 is the Winsock code WSAEWOULDBLOCK. It means the send buffer is full,
                    ' so the socket is alive but busy. This counts as connected and sets SendLock.
                    ' Any other socket error counts as not connected.
                    If (err.NativeErrorCode.Equals(10035)) Then
                        RetVal = True
                        SendLock = True
                    Else
                        RetVal = False
                    End If
                    Return RetVal
                Finally
                    ' Restores the caller's blocking mode whatever the probe did, because
                    ' SendRequest reads and writes this socket in blocking mode.
                    Me._TcpConn.Client.Blocking = xIsBlocking
                End Try
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a new connection with this instance's current timeouts. Timeouts changed later only
    ''' apply to connections opened after that.
    ''' </summary>
    Private Function TcpConn(ByVal HostName As String, ByVal Port As Integer) As Net.Sockets.TcpClient
        Dim NewTcpClient As TcpClient = Nothing
        Try
            Try
                NewTcpClient = New Net.Sockets.TcpClient
                With NewTcpClient
                    ' Disables Nagle's algorithm so small requests leave at once.
                    .NoDelay = True
                    .ReceiveTimeout = Me._ReceiveTimeOut
                    .SendTimeout = Me._SendTimeOut
                    .Connect(HostName, Port)
                    ' Start time for ConnectionHoldTime, set only after Connect succeeded.
                    Me._ConnStartTime = Now
                End With

            Catch ex As Exception
                ' The partly built client is closed so a failed connect leaves no open socket
                ' behind.
                If Not (NewTcpClient Is Nothing) Then
                    Try
                        NewTcpClient.Client.Shutdown(Net.Sockets.SocketShutdown.Both)
                    Catch shEx As Exception
                    Finally
                        Try
                            NewTcpClient.Client.Close()
                        Finally
                            Try
                                NewTcpClient.Close()
                            Finally
                                NewTcpClient = Nothing
                            End Try
                        End Try
                    End Try
                End If
            End Try
        Finally
            TcpConn = NewTcpClient
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Accepts the server certificate only when SslPolicyErrors is None. Any of the three error
    ''' flags rejects it, and so does an exception here. A rejection makes AuthenticateAsClient
    ''' throw, which ends in the general handler.
    ''' </summary>
    Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
        Try
            If SslPolErr = SslPolicyErrors.None Then
                'Certificate is valid!
                Return True
            Else
                Dim xTxt As String = String.Empty
                Dim RetVal As Boolean = True

                If (SslPolErr And SslPolicyErrors.RemoteCertificateChainErrors) = SslPolicyErrors.RemoteCertificateChainErrors Then
                    xTxt &= "RemoteCertChainError" & vbCrLf
                    RetVal = False
                End If
                If (SslPolErr And SslPolicyErrors.RemoteCertificateNameMismatch) = SslPolicyErrors.RemoteCertificateNameMismatch Then
                    xTxt &= "RemoteCertNameMismatch" & vbCrLf
                    RetVal = False
                End If
                If (SslPolErr And SslPolicyErrors.RemoteCertificateNotAvailable) = SslPolicyErrors.RemoteCertificateNotAvailable Then
                    xTxt &= "RemoteCertNotAvailable" & vbCrLf
                    RetVal = False
                End If

                Return RetVal
            End If

        Catch err As Exception
            Return False
        End Try
    End Function


#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeated Dispose calls do nothing. Closing the connection here waits LingerTime, as in
        ' TcpDisConn.
        If Not Me._disposedValue Then
            If disposing Then
                ' Geben Sie hier Ihren eigenen Bereinigungscode frei.
                Me.TcpDisConn(False)
            End If

            ' Geben Sie hier Ihren eigenen freigegebenen Speicher frei.
        End If
        Me._disposedValue = True
    End Sub

    ' Dieser Code wird durch Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
