' Sends HTTP requests over a raw TCP socket, optionally wrapped in TLS through SslStream, and
' parses the reply into a KsHttpResponse. The main SendRequest does the work: it resets the
' status, then reuses or rebuilds the connection held in _TcpConn, _NwStream and _SslStream,
' depending on endpoint, scheme and hold time. It writes the request in 1024-byte chunks and reads
' 10240-byte chunks until the response leaves its reading states. Outcomes are reported through
' ReturnCode and ReturnMessage instead of exceptions, and a negative code makes the Finally block
' tear the connection down with TcpDisConn, which Dispose also uses. TransmissionProgress fires
' per chunk and lets a handler abort, while the simpler SendRequest overloads only build a request
' and delegate to the main one.
Namespace Http

    ''' <summary>
    ''' Holds at most one open connection at a time in instance fields that persist between calls,
    ''' so a later SendRequest can reuse the socket and TLS session of an earlier one.
    ''' </summary>
    Public Class KsHttpTcpClient2
        Implements IDisposable

#Region " Fields and constants "
        ''' <summary>
        ''' A fresh GUID in brackets followed by a space; it prefixes error messages so that
        ''' messages from different client instances can be told apart.
        ''' </summary>
        Private _instanceID As String = "[" & Guid.NewGuid.ToString & "] "
        ''' <summary>
        ''' Milliseconds. TcpDisConn waits this long before shutting the socket down, then passes
        ''' the value rounded up to whole seconds to Socket.Close, so 1000 gives a wait of about one
        ''' second and Close(1).
        ''' </summary>
        Private _LingerTime As Integer = 1000
        Private _ReceiveTimeOut As Integer = 30000
        Private _SendTimeOut As Integer = 30000
        Private _ConnTimeOut As Integer = 10000
        ''' <summary>
        ''' _EndPointString and _UsedSSL record what the open connection was built for; SendRequest
        ''' compares them with the next request to decide whether the socket can be reused.
        ''' </summary>
        Private _EndPointString As String = String.Empty
        Private _EndPointPort As Integer = 0
        Private _UsedSSL As Boolean = False
        Private _ReturnCode As Integer
        ''' <summary>
        ''' Seconds, compared with the connection age in SendRequest; 0 makes SendRequest close the
        ''' connection after every request.
        ''' </summary>
        Private _ConnectionHoldTime As Integer = 0
        ''' <summary>
        ''' Set only when Connect succeeds in TcpConn; the age of a reused connection is measured
        ''' from this moment.
        ''' </summary>
        Private _ConnStartTime As Date
        Private _ReturnMsg As String = String.Empty
        ''' <summary>
        ''' _StopWork is the cancel flag polled between steps and chunks; _Stopped is False while a
        ''' SendRequest is running and True before and after one.
        ''' </summary>
        Private _StopWork As Boolean = False
        Private _Stopped As Boolean = False
        ''' <summary>
        ''' These three form one connection stack: _NwStream comes from _TcpConn.GetStream and
        ''' _SslStream wraps _NwStream, and TcpDisConn releases them in the reverse order.
        ''' </summary>
        Private _TcpConn As Net.Sockets.TcpClient = Nothing
        Private _NwStream As Net.Sockets.NetworkStream = Nothing
        Private _SslStream As Net.Security.SslStream = Nothing
        Private _UserAgent As String = "OBLEZA-HTTP-Client (" & My.Application.Info.Version.ToString(4) & ")"

        Private _disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

        ''' <summary>
        ''' Both values go straight into every KsHttpResponse that SendRequest creates; the default
        ''' switch level is 10 * 1024 * 1024 = 10485760 bytes.
        ''' </summary>
        Private _BlobAutoUseRec As Boolean = False
        Private _BlobSwtLevel As Integer = 10 * 1024 * 1024
#End Region


#Region " Constructors "
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Assigns through the properties rather than the fields, so the values are clamped; for
        ''' example 500000 becomes 300000.
        ''' </summary>
        Public Sub New(ByVal xRecTimeOut As Integer, ByVal xSndTimeOut As Integer)
            ReceiveTimeOut = xRecTimeOut
            SendTimeOut = xSndTimeOut
        End Sub

        ''' <summary>
        ''' Same as above, and the linger time is clamped to 0..60000 ms as well.
        ''' </summary>
        Public Sub New(ByVal xRecTimeOut As Integer, ByVal xSndTimeOut As Integer, ByVal xLingerTime As Integer)
            ReceiveTimeOut = xRecTimeOut
            SendTimeOut = xSndTimeOut
            LingerTime = xLingerTime
        End Sub
#End Region


#Region " Properties "
        Public Property LingerTime() As Integer
            Get
                Return _LingerTime
            End Get
            Set(ByVal value As Integer)
                ' Clamps to 0..60000 ms; -5 becomes 0 and 90000 becomes 60000.
                Select Case value
                    Case Is < 0 : value = 0
                    Case Is > 60000 : value = 60000
                End Select
                _LingerTime = value
            End Set
        End Property

        Public Property ConnectionHoldTime() As Integer
            Get
                Return _ConnectionHoldTime
            End Get
            Set(ByVal value As Integer)
                ' Clamps to 0..7200 seconds, so 10000 is stored as 7200.
                Select Case value
                    Case Is < 0 : _ConnectionHoldTime = 0
                    Case Is > 7200 : _ConnectionHoldTime = 7200
                    Case Else : _ConnectionHoldTime = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Die aktuelle InstanzID
        ''' </summary>
        Public ReadOnly Property InstanceID() As String
            Get
                Return _instanceID
            End Get
        End Property

        ''' <summary>
        ''' Default-Value: 30000
        ''' </summary>
        Public Property ReceiveTimeOut() As Integer
            Get
                Return _ReceiveTimeOut
            End Get
            Set(ByVal value As Integer)
                ' Clamps to 0..300000 ms; a stored 0 is handed to TcpClient.ReceiveTimeout, where
                ' 0 means no timeout.
                Select Case value
                    Case Is < 0 : value = 0
                    Case Is > 300000 : value = 300000
                End Select
                _ReceiveTimeOut = value
            End Set
        End Property

        ''' <summary>
        ''' Default-Value: 30000
        ''' </summary>
        Public Property SendTimeOut() As Integer
            Get
                Return _SendTimeOut
            End Get
            Set(ByVal value As Integer)
                ' Clamps the same way as ReceiveTimeOut, to 0..300000 ms.
                Select Case value
                    Case Is < 0 : value = 0
                    Case Is > 300000 : value = 300000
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

        Public Property UserAgentTemplate() As String
            Get
                Return _UserAgent
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" so Trim cannot fail; an
                ' empty or whitespace-only value falls back to the default agent text.
                _UserAgent = (String.Empty & value).Trim
                If String.IsNullOrEmpty(_UserAgent) Then _UserAgent = "OBLEZA-HTTP-Client (" & My.Application.Info.Version.ToString(4) & ")"
            End Set
        End Property

        Public Property BlobAutoUse() As Boolean
            Get
                Return _BlobAutoUseRec
            End Get
            Set(ByVal value As Boolean)
                _BlobAutoUseRec = value
            End Set
        End Property

        Public Property BlobSwitchLevel() As Integer
            Get
                Return _BlobSwtLevel
            End Get
            Set(ByVal value As Integer)
                ' Floor of 1024 bytes with no upper bound; for example 100 is stored as 1024.
                If value < 1024 Then
                    _BlobSwtLevel = 1024
                Else
                    _BlobSwtLevel = value
                End If
            End Set
        End Property

        Public Property StopWork() As Boolean
            Get
                Return _StopWork
            End Get
            Set(ByVal value As Boolean)
                ' Sticky: the assignment only happens while the flag is still False, so once it is
                ' True, setting False has no effect and every later SendRequest on this instance
                ' returns False at its first check.
                If Not _StopWork Then _StopWork = value
            End Set
        End Property
#End Region


#Region " Returns the local/remote EndPoint "
        ''' <summary>
        ''' Reports the endpoint as text instead of throwing; any exception, for example from a
        ''' closed socket, becomes "Internal Error [TypeName]".
        ''' </summary>
        Public Function GetLocalEndPoint() As String
            Try
                If _TcpConn Is Nothing Then
                    Return "No connection-object"
                Else
                    Return _TcpConn.Client.LocalEndPoint.ToString
                End If
            Catch ex As Exception
                Return "Internal Error [" & ex.GetType.Name & "]"
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as GetLocalEndPoint, applied to the remote side of the socket.
        ''' </summary>
        Public Function GetRemoteEndPoint() As String
            Try
                If _TcpConn Is Nothing Then
                    Return "No connection-object"
                Else
                    Return _TcpConn.Client.RemoteEndPoint.ToString
                End If
            Catch ex As Exception
                Return "Internal Error [" & ex.GetType.Name & "]"
            End Try
        End Function
#End Region


#Region " Events "
        ' --- Event zum Auslösen an übergeordete Klassen
        Public Event TransmissionProgress As KsHttpTcpTransmEventHandler

#End Region


#Region " SendRequest "
        ''' <summary>
        ''' Returns True only when a complete response was parsed, or in the WebException
        ''' ProtocolError branch. _ExitStep holds the last step reached and is embedded in error
        ''' messages, so "(9003)" in ReturnMessage points at the TLS handshake.
        ''' </summary>
        Public Function SendRequest(ByVal Request As KsHttpRequest, ByRef Resp As KsHttpResponse) As Boolean
            Dim _ExitStep As Integer = 0
            Dim _RecState As KsMsgReceiveState
            Try

                _ExitStep = 1
                Dim _Result As Boolean = True
                ' The stop flag is checked before anything else; on this path Resp is not assigned
                ' here but still gets a fresh object in the Finally block.
                If _StopWork Then
                    _Stopped = True
                    Return False
                Else
                    _Stopped = False
                End If

                _ReturnCode = 0
                _ReturnMsg = String.Empty

                _ExitStep = 2
                ' Past the stop check, Resp is always replaced by a new object, so a caller never
                ' sees data left over from a previous call.
                Resp = New KsHttpResponse(_BlobAutoUseRec, _BlobSwtLevel)
                If Request Is Nothing Then
                    _ReturnCode = -100
                    _ReturnMsg = "No request data!"
                    Return False
                End If

                ' A default User-Agent is added only when the caller left the header empty.
                If String.IsNullOrEmpty(Request.Headers(KsHttpHeaderFields.UserAgent)) Then Request.Headers(KsHttpHeaderFields.UserAgent) = UserAgentTemplate

                _ExitStep = 3
                If String.IsNullOrEmpty(Request.URI) Then Request.URI = Request.GetUriOfTotReqStr
                Dim _UseSSL As Boolean = Request.TotalRequestURL.ToLower.StartsWith("https://")

                ' Abfragen, ob die Verbindung besteht,
                ' Ggf. auch abgebaut weil die Zielhosts wechseln
                If _TcpConn Is Nothing Then
                    _ExitStep = 4
                    _TcpConn = TcpConn(Request.GetServerOfTotReqStr, Request.GetPortOfTotReqStr)
                    If _StopWork Then Return False

                Else ' --- Connection besteht
                    ' Reuse requires all three conditions: the socket is still connected, the
                    ' endpoint string is the same, and the scheme has the same TLS mode. Otherwise
                    ' the Else branch reconnects.
                    If _TcpConn.Connected And _EndPointString.Equals(Request.GetEndPointOfTotReqStr) And _UsedSSL = _UseSSL Then
                        ' Age check: with a hold time of 30 and a connection opened 45 s ago, 45 >
                        ' 30, so the socket is closed and reopened.
                        If Now.Subtract(_ConnStartTime).TotalSeconds > _ConnectionHoldTime Then
                            ' --- Hold-Time abgelaufen
                            _ExitStep = 5
                            TcpDisConn(False)
                            If _StopWork Then Return False
                            _TcpConn = TcpConn(Request.GetServerOfTotReqStr, Request.GetPortOfTotReqStr)
                        End If

                    Else
                        ' --- Verbindung trennen und neu starten
                        _ExitStep = 6
                        ' The endpoint changed, the scheme changed, or the socket dropped, so the
                        ' old stack is closed before connecting to the new target.
                        TcpDisConn(False)
                        If _StopWork Then Return False
                        _TcpConn = TcpConn(Request.GetServerOfTotReqStr, Request.GetPortOfTotReqStr)
                    End If
                End If


                _ExitStep = 7
                ' TcpConn swallows connect errors and returns Nothing, so a Nothing here is the
                ' only sign of a failed connect, reported as -101.
                If _TcpConn Is Nothing Then
                    _ReturnCode = -101
                    _ReturnMsg = InstanceID & "Connection not established!"
                    Return False
                Else
                    ' Timeouts are applied again because the properties may have changed since a
                    ' reused connection was opened.
                    _TcpConn.ReceiveTimeout = _ReceiveTimeOut
                    _TcpConn.SendTimeout = _SendTimeOut
                    _EndPointString = Request.GetEndPointOfTotReqStr
                    _UsedSSL = _UseSSL
                End If


                _ExitStep = 8
                ' **************** Request versenden ********************
                _ExitStep = 9
                ' The stream is created once per connection; TcpDisConn sets it back to Nothing,
                ' so a new socket always gets a new stream.
                If _NwStream Is Nothing Then _NwStream = _TcpConn.GetStream

                _ExitStep = 9001
                If _UseSSL Then
                    ' --- Wenn SSL verwendet wird
                    If _SslStream Is Nothing Then
                        _ExitStep = 9002
                        ' leaveInnerStreamOpen is False, so closing the SslStream also closes
                        ' _NwStream; ValidateSslServerCert decides whether the server certificate
                        ' is accepted.
                        _SslStream = New Net.Security.SslStream(_NwStream, False, AddressOf ValidateSslServerCert, Nothing)
                        _ExitStep = 9003
                        ' The handshake uses the URL host name, which is also what the
                        ' name-mismatch check compares against. A reused TLS stream skips this
                        ' step entirely.
                        _SslStream.AuthenticateAsClient(Request.GetServerOfTotReqStr)
                    End If

                Else
                    ' --- Wenn kein SSL verwendet wird, ist _SslStream = Nothing
                End If

                ' Send buffer of 1024 bytes; both send paths stop after the first read that fills
                ' less than this buffer.
                Dim _SendBuff(1023) As Byte
                Dim _ReadBytes As Integer = 0
                Dim _TotalReadBytes As Long = 0
                Dim _TotSndByt As Long = 0

                _ExitStep = 10
                If Request.BlobInUse Then
                    ' --- Binary Large Object (BLOB) ab hier auswerten
                    ' --- Datenanteile werden einzeln aus der DataStorage abgerufen und gesendet um HDD-Swap zu vermeiden
                    ' ---
                    _ExitStep = 1010
                    ' The progress total is the blob size plus the header bytes from
                    ' ToTransportData(True), which are written ahead of the blob data.
                    Dim _TotSndLen As Long = Request.GetBlobSize
                    Dim _CntntLen() As Byte = Request.ToTransportData(True)
                    _TotSndLen += _CntntLen.Length

                    ' --- Area-Header senden
                    If _UseSSL Then
                        _ExitStep = 1011
                        _SslStream.Write(_CntntLen)
                    Else
                        _ExitStep = 1012
                        _NwStream.Write(_CntntLen, 0, _CntntLen.Length)
                    End If
                    _TotSndByt += _CntntLen.Length
                    Dim _SndArg As New KsHttpTcpTransmEventArgs(_TotSndByt, _TotSndLen, _CntntLen.Length)
                    RaiseEvent TransmissionProgress(Me, _SndArg)
                    If _SndArg.Abort Then
                        _ExitStep = 1013
                        Throw New ApplicationException("Sending aborted by user!")
                    End If

                    ' --- Areadaten Senden
                    Dim _NextPos As Long = 0
                    ' Blob data is fetched chunk by chunk from BlobReadData instead of serialising
                    ' the whole request. A short read, such as 500 of 1024 bytes, ends the loop. A
                    ' blob that is an exact multiple of 1024 ends with a read of 0 bytes, which
                    ' writes nothing.
                    Do
                        _ExitStep = 1014
                        _ReadBytes = Request.BlobReadData(_NextPos, _SendBuff, _SendBuff.Length)
                        If _UseSSL Then
                            _ExitStep = 1015
                            _SslStream.Write(_SendBuff, 0, _ReadBytes)
                        Else
                            _ExitStep = 1016
                            _NwStream.Write(_SendBuff, 0, _ReadBytes)
                        End If
                        _TotSndByt += _ReadBytes
                        _SndArg = New KsHttpTcpTransmEventArgs(_TotSndByt, _TotSndLen, _ReadBytes)
                        RaiseEvent TransmissionProgress(Me, _SndArg)
                        If _SndArg.Abort Then
                            _ExitStep = 1017
                            Throw New ApplicationException("Sending aborted by user!")
                        End If
                    Loop While (_ReadBytes >= _SendBuff.Length) And (Not StopWork)

                    ' --- Flushen des Streams mit ausführen, um das Senden über das Netzwerk zu erzwingen
                    If _UseSSL Then
                        ' Flushing pushes any data still buffered out to the network before the
                        ' response is read.
                        _ExitStep = 1018
                        _SslStream.Flush()
                    Else
                        _ExitStep = 1019
                        _NwStream.Flush()
                    End If

                Else
                    ' The non-blob request is serialised fully into memory and then sent through
                    ' the same 1024-byte chunking.
                    Dim _SndMsgDataStr As New IO.MemoryStream(Request.ToTransportData)
                    Do
                        ' --- Aufruf mit Offset und Lenght ist senderseitig Langsamer
                        _ExitStep = 1001
                        ' For a 2500-byte request the reads return 1024, 1024 and 452 bytes; the
                        ' loop ends after the third chunk because 452 < 1024.
                        _ReadBytes = _SndMsgDataStr.Read(_SendBuff, 0, _SendBuff.Length)
                        If _UseSSL Then
                            _ExitStep = 1002
                            _SslStream.Write(_SendBuff, 0, _ReadBytes)
                        Else
                            _ExitStep = 1003
                            _NwStream.Write(_SendBuff, 0, _ReadBytes)
                        End If
                        _TotSndByt += _ReadBytes
                        ' The progress total here is the serialised stream length, so the last
                        ' event of the example above reports 2500 of 2500 bytes.
                        Dim _SndArg As New KsHttpTcpTransmEventArgs(_TotSndByt, _SndMsgDataStr.Length, _ReadBytes, True)
                        RaiseEvent TransmissionProgress(Me, _SndArg)
                        If _SndArg.Abort Then
                            _ExitStep = 1004
                            Throw New ApplicationException("Sending aborted by user!")
                        End If
                    Loop While (_ReadBytes >= _SendBuff.Length) And (Not _StopWork)

                    ' --- Flushen des Streams mit ausführen, um das Senden über das Netzwerk zu erzwingen
                    _ExitStep = 13
                    If _UseSSL Then
                        _SslStream.Flush()
                    Else
                        _NwStream.Flush()
                    End If
                    _SndMsgDataStr.Close()
                    _SndMsgDataStr.Dispose()

                    ' _ReturnCode is still 0 at this point, so the Finally block leaves the
                    ' connection open after a stop.
                    If _StopWork Then Return False
                End If


                _ExitStep = 19
                ' **************** Response empfangen *************
                Dim _Buffer(10240 - 1) As Byte
                Dim _RdByt As Integer = 0
                Dim _ContentLength As Long = 0
                Dim _ReceivedBytes As Long = 0

                Dim _RecTot As Long = 0

                _ExitStep = 20
                ' Reading continues while the response state is NoData, Reading or HeaderReceived
                ' and no stop was requested; any other state ends the loop.
                Do
                    If Not _UseSSL Then
                        _ExitStep = 21
                        ' Read blocks for up to ReceiveTimeOut; a timeout comes out of
                        ' NetworkStream as an IOException, which lands in the general handler with
                        ' code -6.
                        _RdByt = _NwStream.Read(_Buffer, 0, _Buffer.Length)
                    Else
                        _ExitStep = 22
                        _RdByt = _SslStream.Read(_Buffer, 0, _Buffer.Length)
                    End If

                    If _RdByt > 0 Then
                        _ExitStep = 23
                        _ReceivedBytes += _RdByt
                        If _ContentLength <= 0 Then _ContentLength -= _RdByt

                        _ExitStep = 24
                        ' Each chunk is handed over as Base64 text; the response object parses it
                        ' and returns the receive state that drives the loop.
                        _RecState = Resp.AddReceivedData(Convert.ToBase64String(_Buffer, 0, _RdByt))

                        ' Once the header is parsed, its content length becomes the progress
                        ' total. Until then _RecTot stays 0 and no receive events fire, and a
                        ' response without a positive length raises none at all.
                        If _RecState = KsMsgReceiveState.HeaderReceived Then _RecTot = Resp.ContentLength64

                        If _RecTot > 0 Then
                            Dim _RecArg As New KsHttpTcpTransmEventArgs(_ReceivedBytes, _RecTot, _RdByt, False)
                            RaiseEvent TransmissionProgress(Me, _RecArg)
                            If _RecArg.Abort Then
                                Throw New ApplicationException("Receiving aborted by user!")
                            End If
                        End If

                    Else
                        _ExitStep = 25
                        ' A read of 0 bytes means the server closed the connection, so nothing
                        ' more can arrive. The loop ends, and an unfinished response gives -102.
                        Exit Do
                    End If
                Loop While ((_RecState = KsMsgReceiveState.NoData) Or (_RecState = KsMsgReceiveState.Reading) Or (_RecState = KsMsgReceiveState.HeaderReceived)) And (Not _StopWork)

                _ExitStep = 26
                If _StopWork Then Return False

                _ExitStep = 27
                ' Only Completed counts as success; a server that closes mid-body leaves the state
                ' at Reading and yields -102.
                If _RecState = KsMsgReceiveState.Completed Then
                    _Result = True
                Else
                    _Result = False
                    _ReturnCode = -102
                    _ReturnMsg = InstanceID & "Response maybe corrupt. Resultstate: """ & _RecState.ToString & """"
                End If

                _ExitStep = 28
                ' --- Connection abbauen, wenn weder lokal noch remote KA aktiv ist oder keine Hold-Time gesetzt ist
                If (Not (Request.KeepAlive Or Resp.KeepAlive)) Or (_ConnectionHoldTime = 0) Then
                    TcpDisConn(True)
                End If

                Return _Result

            Catch ex As System.Net.Sockets.SocketException
                ' ErrorCode is the socket error number and is kept as it is. Only 0 is mapped to
                ' -1, so a socket failure never reports 0.
                _ReturnCode = ex.ErrorCode
                If _ReturnCode = 0 Then _ReturnCode = -1
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "](" & _ExitStep.ToString & ") -> " & ex.Message
                Return False

            Catch ex As Net.ProtocolViolationException
                _ReturnCode = -2
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "](" & _ExitStep.ToString & ") -> Parameters don't match to protocol -> " & ex.Message
                Return False

            Catch ex As NotSupportedException
                _ReturnCode = -3
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "](" & _ExitStep.ToString & ") -> Cache not allowed at datasending-requests -> " & ex.Message
                Return False

            Catch ex As Net.WebException
                ' Assigning to the function name sets the return value, which the ProtocolError
                ' branch can later change to True.
                SendRequest = False
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "](" & _ExitStep.ToString & ") -> "

                Select Case ex.Status
                    Case Net.WebExceptionStatus.CacheEntryNotFound
                        _ReturnCode = -10
                        _ReturnMsg &= "Cache entry not found. Message: " & ex.Message
                    Case Net.WebExceptionStatus.ConnectFailure
                        _ReturnCode = -11
                        _ReturnMsg &= "Can't connect to remote endpoint at transportlayer. Message: " & ex.Message
                    Case Net.WebExceptionStatus.ConnectionClosed
                        _ReturnCode = -12
                        _ReturnMsg &= "Connection closed unexpected. Message: " & ex.Message
                    Case Net.WebExceptionStatus.KeepAliveFailure
                        _ReturnCode = -13
                        _ReturnMsg &= "Connection closed even ""keep alive"" was sent. Message: " & ex.Message
                    Case Net.WebExceptionStatus.MessageLengthLimitExceeded
                        _ReturnCode = -14
                        _ReturnMsg &= "Request exceeded maximum size. Message: " & ex.Message
                    Case Net.WebExceptionStatus.NameResolutionFailure
                        _ReturnCode = -15
                        _ReturnMsg &= "Can't resolve remotename. Message: " & ex.Message
                    Case Net.WebExceptionStatus.Pending
                        _ReturnCode = -16
                        _ReturnMsg &= "An internal asynchronus process is pending. Message: " & ex.Message
                    Case Net.WebExceptionStatus.ProtocolError
                        ' --- Gibt es eine Errormeldung auf Protocollebene?
                        ' --- Diese kann auch als Statusanzeiger behandelt werden
                        Try
                            ' The HTTP status becomes ReturnCode, for example 404. Because that
                            ' code is positive, the Finally block keeps the connection and the
                            ' call returns True.
                            Dim _ErrResp As Net.HttpWebResponse = ex.Response
                            _ReturnCode = _ErrResp.StatusCode
                            _ReturnMsg &= _ErrResp.StatusDescription
                            _ErrResp = Nothing
                            If Resp Is Nothing Then
                                Resp = New KsHttpResponse
                                Resp.StatusCode = _ReturnCode
                                Resp.StatusMsg = _ReturnMsg
                            End If
                            SendRequest = True

                        Catch ex2 As Exception
                        End Try
                    Case Net.WebExceptionStatus.ProxyNameResolutionFailure
                        _ReturnCode = -17
                        _ReturnMsg &= "Can't resolve proxyhostname. Message: " & ex.Message
                    Case Net.WebExceptionStatus.ReceiveFailure
                        _ReturnCode = -18
                        _ReturnMsg &= "Serveranswer isn't complete. Message: " & ex.Message
                    Case Net.WebExceptionStatus.RequestCanceled
                        _ReturnCode = -19
                        _ReturnMsg &= "Request canceled, probably by ""request.abort"". Message: " & ex.Message
                    Case Net.WebExceptionStatus.RequestProhibitedByCachePolicy
                        _ReturnCode = -20
                        _ReturnMsg &= "Request prohibited by cachepolicy. Message: " & ex.Message
                    Case Net.WebExceptionStatus.RequestProhibitedByProxy
                        _ReturnCode = -21
                        _ReturnMsg &= "Request prohibited by proxy. Message: " & ex.Message
                    Case Net.WebExceptionStatus.SecureChannelFailure
                        _ReturnCode = -22
                        _ReturnMsg &= "Can't connect via SSL. Message: " & ex.Message
                    Case Net.WebExceptionStatus.SendFailure
                        _ReturnCode = -23
                        _ReturnMsg &= "Can't send the request completly. Message: " & ex.Message
                    Case Net.WebExceptionStatus.Success
                        ' --- Noop
                    Case Net.WebExceptionStatus.Timeout
                        _ReturnCode = -24
                        _ReturnMsg &= "Timeout occures. Message: " & ex.Message
                    Case Net.WebExceptionStatus.TrustFailure
                        _ReturnCode = -25
                        _ReturnMsg &= "Can't check server-certificate. Message: " & ex.Message
                    Case Net.WebExceptionStatus.UnknownError
                        _ReturnCode = -26
                        _ReturnMsg &= "Not specified error. Message: " & ex.Message
                End Select

                ' Statuses not mapped above, and Success, leave the code at 0, which is turned
                ' into -4.
                If _ReturnCode = 0 Then _ReturnCode = -4
                ' Exit Function returns whatever was last assigned to SendRequest in this handler.
                Exit Function

            Catch ex As InvalidOperationException
                _ReturnCode = -5
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "](" & _ExitStep.ToString & ") -> Invalid operation -> " & ex.Message
                Return False

            Catch ex As Exception
                _ReturnCode = -6
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "](" & _ExitStep.ToString & ") -> General exception -> " & ex.Message
                Return False

            Finally
                ' Any negative code closes the connection so the next call starts from a fresh
                ' socket; 0 and positive codes keep it.
                If _ReturnCode < 0 Then TcpDisConn(False)
                ' Guarantees the caller a non-Nothing Resp on every exit path, including the early
                ' stop return.
                If Resp Is Nothing Then Resp = New KsHttpResponse
                ' Runs on every exit, so IsStopped reads True once the call has returned.
                _Stopped = True
            End Try
        End Function

        ' --- Vereinfachte Request, Methode = GET, keine Parameter
        Public Function SendRequest(ByVal URL As String, ByRef Resp As KsHttpResponse) As Boolean
            ' GET wrapper with no body. Only errors while building the request give -200; failures
            ' inside the delegated call set their own codes there.
            Try
                _ReturnCode = 0
                _ReturnMsg = String.Empty
                Dim _HttpReq As New KsHttpRequest
                _HttpReq.TotalRequestURL = URL
                _HttpReq.URI = _HttpReq.GetUriOfTotReqStr
                _HttpReq.Method = KsHttpMethods.Get
                ' Keep-alive is requested only when a hold time is configured, because otherwise
                ' SendRequest closes the socket anyway.
                _HttpReq.KeepAlive = (ConnectionHoldTime > 0)
                _HttpReq.Headers(KsHttpHeaderFields.UserAgent) = UserAgentTemplate
                Return SendRequest(_HttpReq, Resp)

            Catch ex As Exception
                _ReturnCode = -200
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "] -> SEND-ERROR (2) -> " & ex.Message
                Return False
            End Try
        End Function

        ' --- Vereinfachte Request parametrierbar, KA = False, Text-Content
        Public Function SendRequest(ByVal URL As String, ByVal Data As String, ByVal Method As KsHttpMethods, ByRef Resp As KsHttpResponse) As Boolean
            ' Text-body wrapper; keep-alive is always off, so the connection is closed after the
            ' response.
            Try
                _ReturnCode = 0
                _ReturnMsg = String.Empty
                Dim _HttpReq As New KsHttpRequest
                _HttpReq.TotalRequestURL = URL
                _HttpReq.URI = _HttpReq.GetUriOfTotReqStr
                _HttpReq.ContentUTF8 = Data
                _HttpReq.Method = Method
                _HttpReq.KeepAlive = False
                _HttpReq.Headers(KsHttpHeaderFields.UserAgent) = UserAgentTemplate
                Return SendRequest(_HttpReq, Resp)

            Catch ex As Exception
                _ReturnCode = -200
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "] -> SEND-ERROR (3) -> " & ex.Message
                Return False
            End Try
        End Function

        ' --- Vereinfachte Request parametrierbar
        Public Function SendRequest(ByVal URL As String, ByVal Data As String, ByVal DataIsBin As Boolean, ByVal KeepAlive As Boolean, ByVal Method As KsHttpMethods, ByRef Resp As KsHttpResponse) As Boolean
            Try
                _ReturnCode = 0
                _ReturnMsg = String.Empty
                Dim _HttpReq As New KsHttpRequest
                _HttpReq.TotalRequestURL = URL
                _HttpReq.URI = _HttpReq.GetUriOfTotReqStr
                ' With DataIsBin the string must be Base64; invalid input throws FormatException
                ' here, which the Catch reports as -200.
                If DataIsBin Then
                    _HttpReq.ContentBinary = Convert.FromBase64String(Data)
                Else
                    _HttpReq.ContentUTF8 = Data
                End If
                _HttpReq.Method = Method
                _HttpReq.KeepAlive = KeepAlive
                _HttpReq.Headers(KsHttpHeaderFields.UserAgent) = UserAgentTemplate
                Return SendRequest(_HttpReq, Resp)

            Catch ex As Exception
                _ReturnCode = -200
                _ReturnMsg = InstanceID & "[" & ex.GetType.Name & "] -> SEND-ERROR (4) -> " & ex.Message
                Return False
            End Try
        End Function
#End Region


#Region " TCP-Connection Handling "
        ''' <summary>
        ''' Releases the TLS stream, the network stream and the socket in that order. Nested
        ''' Try/Finally blocks make each later step run, and each field become Nothing, even when an
        ''' earlier step throws. Only the socket part has a Catch; exceptions from the stream parts
        ''' propagate to the caller.
        ''' </summary>
        Public Sub TcpDisConn(ByVal Reuse As Boolean)
            If _SslStream IsNot Nothing Then
                Try
                    _SslStream.Flush()
                Finally
                    Try
                        _SslStream.Close()
                    Finally
                        Try
                            _SslStream.Dispose()
                        Finally
                            _SslStream = Nothing
                        End Try
                    End Try
                End Try
            End If

            ' --- Stream gehören zur Connection und werden deshalb hier geschlossen
            If _NwStream IsNot Nothing Then
                Try
                    _NwStream.Flush()
                Finally
                    Try
                        _NwStream.Close()
                    Finally
                        Try
                            _NwStream.Dispose()
                        Finally
                            _NwStream = Nothing
                        End Try
                    End Try
                End Try
            End If

            If _TcpConn IsNot Nothing Then
                Try
                    Try
                        ' Waits in 10 ms sleeps until the linger time has passed, blocking the
                        ' calling thread. A LingerTime of 1000 gives about 100 iterations, and 0
                        ' still sleeps once because the Do loop tests its condition at the end.
                        Dim _dtm As Date = Now
                        Dim _ts As TimeSpan
                        Do
                            System.Threading.Thread.Sleep(10)
                            _ts = Now.Subtract(_dtm)
                        Loop Until _ts.TotalMilliseconds > _LingerTime

                        _TcpConn.Client.Shutdown(Net.Sockets.SocketShutdown.Both)
                    Finally
                        Try
                            ' The linger time is converted to whole seconds by rounding up: 1500
                            ' ms gives Close(2), and 0 gives Close(0).
                            _TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
                        Finally
                            Try
                                _TcpConn.Client.Disconnect(Reuse)
                            Finally
                                Try
                                    _TcpConn.Close()
                                Finally
                                    _TcpConn = Nothing
                                End Try
                            End Try
                        End Try
                    End Try

                Catch ex As Exception
                End Try
                _TcpConn = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Opens a new client with Nagle's algorithm off (NoDelay), so each small chunk is sent
        ''' immediately. On any failure the exception is discarded and Nothing is returned, which
        ''' SendRequest reports as -101.
        ''' </summary>
        Private Function TcpConn(ByVal HostName As String, ByVal Port As Integer) As Net.Sockets.TcpClient
            Dim _NewTcp As Net.Sockets.TcpClient = Nothing
            Try
                _NewTcp = New Net.Sockets.TcpClient
                With _NewTcp
                    .NoDelay = True
                    .ReceiveTimeout = _ReceiveTimeOut
                    .SendTimeout = _SendTimeOut

                    .Connect(HostName, Port)
                    ' Only reached after a successful Connect, so a failed attempt never resets
                    ' the age of the previous connection.
                    _ConnStartTime = Now
                End With

            Catch ex As Exception
                ' --- Vorhandenes Tcp-Objekt schließen und auflösen
                If _NewTcp IsNot Nothing Then
                    Try
                        ' The nested Finally blocks still close the client even when Shutdown
                        ' throws on a socket that never connected.
                        _NewTcp.Client.Shutdown(Net.Sockets.SocketShutdown.Both)

                    Finally
                        Try
                            _NewTcp.Client.Close()
                        Finally
                            Try
                                _NewTcp.Close()
                            Finally
                                _NewTcp = Nothing
                            End Try
                        End Try
                    End Try
                End If
            End Try

            Return _NewTcp
        End Function

        ''' <summary>
        ''' Returns True only when no policy error is reported; each of the three known error flags
        ''' sets the result to False. A False result makes AuthenticateAsClient throw, and
        ''' SendRequest maps that to -6 at step 9003.
        ''' </summary>
        Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SslPolErr As Net.Security.SslPolicyErrors) As Boolean
            Try
                If SslPolErr = 0 Then Return True
                Dim _ErrTxt As String = String.Empty
                Dim _Result As Boolean = True

                ' In VB a non-zero result of And converts to True, so this tests whether the flag
                ' bit is set.
                If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) Then
                    _ErrTxt &= "RemoteCertChainError" & vbNewLine
                    _Result = False
                End If

                If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) Then
                    _ErrTxt &= "RemoteCertNameMismatch" & vbNewLine
                    _Result = False
                End If

                If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) Then
                    _ErrTxt &= "RemoteCertNotAvailable" & vbNewLine
                    _Result = False
                End If
                Return _Result
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region
 
#Region "Dispose-Chain"

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The connection is closed only on an explicit Dispose call; the flag is set either
            ' way, so a second call does nothing.
            If Not Me._disposedValue Then
                If disposing Then
                    TcpDisConn(False)
                End If
            End If
            Me._disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie den Bereinigungscode in Dispose(ByVal Datenträger als Boolean) oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
