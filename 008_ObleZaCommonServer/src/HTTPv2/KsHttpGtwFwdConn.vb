' Holds one outgoing TCP connection, optionally wrapped in TLS, to a target given by host and
' port. Connect opens the socket with a bounded wait. The first TcpSend or TcpReceive after that
' opens the network stream, and for SSL authenticates it, so all later traffic goes through
' _WorkStream. CheckServer tests whether the server is alive: it reconnects if needed, sends an
' HTTP HEAD to the ping path and expects status 200. Disconnect flushes, lingers and tears down
' the socket and streams, and Dispose runs it once with flushing and lingering skipped.
Imports ObleZa.Common.Server.Http
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Sockets

Namespace HTTPv2
Public Class KsHttpGtwFwdConn : Implements IDisposable
    Private Const cClntName As String = "OBLEZA HTTP-Gateway-Client Vers.: "
    ''' <summary>
    ''' Default probe path; the constructor keeps it when no ping URL is given.
    ''' </summary>
    Private Const cPingInit As String = "/PING"

    Private _Logger As New KsTcpSvrCommLogWrapper
    Private _InstanceID As String = String.Empty
    Private _LastExcpt As System.Exception
    Private _TcpConn As TcpClient = Nothing
    Private _NwStream As NetworkStream = Nothing
    Private _SslStream As SslStream = Nothing
    ''' <summary>
    ''' Points at _SslStream when SSL is used, otherwise at _NwStream; all reads and writes go
    ''' through it.
    ''' </summary>
    Private _WorkStream As IO.Stream = Nothing
    Private _UseSSL As Boolean = False
    ''' <summary>
    ''' Milliseconds. Disconnect sleeps this long before shutdown and passes it to Socket.Close
    ''' rounded up to whole seconds, so 1000 gives 1 s and 1500 gives 2 s.
    ''' </summary>
    Private _LingerTime As Integer = 1000
    Private _ReceiveTimeOut As Integer = 3000
    Private _SendTimeOut As Integer = 3000
    Private _ConnTimeOut As Integer = 3000
    Private _TotalBytesSnd As Long
    Private _TotalBytesRec As Long
    ''' <summary>
    ''' Set from the socket state after a successful connect. It is cleared by Disconnect, by a
    ''' failed OpenStreams and by a zero-byte read, and IsConnected requires it as well as
    ''' TcpClient.Connected.
    ''' </summary>
    Private _IsConn As Boolean = False
    Private _Worker As IKsHttp2Worker = Nothing
    Private _Settings As KsSvrHttpSvrConfig = Nothing
    Private _StopWork As Boolean = False
    Private _Host As String
    Private _Port As Integer
    Private _IsAvailURL As String = cPingInit
    Private _IsSending As Boolean
    Private _IsReceiving As Boolean
    ''' <summary>
    ''' UTC time of the last write or read. It starts at the default Date, so LastSendSeconds is
    ''' huge until the first transfer.
    ''' </summary>
    Private _LastSend As Date

    Public Sub New(ByVal Host As String, _
                   ByVal Port As Integer, _
                   ByVal UseSSL As Boolean, _
                   ByVal PingUrl As String, _
                   ByVal xLogEng As IKsHttpLogger)
        _Logger.LoggerHttp = xLogEng
        ' Concatenating with String.Empty turns a Nothing host into an empty string, so Trim
        ' cannot fail on null.
        _Host = String.Empty & Host
        _Host = _Host.Trim
        _Port = Port
        _UseSSL = UseSSL
        If String.IsNullOrEmpty(PingUrl) = False Then _IsAvailURL = PingUrl
    End Sub

    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' Both flags must hold. TcpClient.Connected reflects only the last socket operation,
            ' so _IsConn also catches a peer close seen as a zero-byte read.
            If _TcpConn Is Nothing Then Return False Else Return _TcpConn.Connected And _IsConn
        End Get
    End Property

    Public ReadOnly Property IsTransmitting() As Boolean
        Get
            ' CheckServer uses this to skip its probe while a send or receive is in progress.
            Return _IsSending Or _IsReceiving
        End Get
    End Property

    ''' <summary>
    ''' Seconds since the last send or receive; reads update _LastSend too, so this measures any
    ''' traffic.
    ''' </summary>
    Public ReadOnly Property LastSendSeconds() As Integer
        Get
            Dim TmpRet As Integer
            Try
                ' Before any transfer, _LastSend is year 1, about 6.3e10 seconds ago. CInt
                ' overflows on that, and the catch turns it into Integer.MaxValue.
                TmpRet = CInt(System.DateTime.UtcNow.Subtract(_LastSend).TotalSeconds)
            Catch TmpEx As Exception
                TmpRet = Integer.MaxValue
            End Try
            Return TmpRet
        End Get
    End Property

    Public ReadOnly Property TotalBytesSent() As Long
        Get
            Return _TotalBytesSnd
        End Get
    End Property

    Public ReadOnly Property TotalBytesReceived() As Long
        Get
            Return _TotalBytesRec
        End Get
    End Property

    Public ReadOnly Property RemoteEndPoint() As String
        Get
            Return _InstanceID
        End Get
    End Property

    Public Function Connect() As Boolean
        ' Tears down any previous connection first. Its streams are released, and new ones are
        ' opened on the next send or receive.
        If _TcpConn Is Nothing = False Then Disconnect()
        _TcpConn = Connect(_Host, _Port)
        Return (Me.IsConnected)
    End Function
    ''' <summary>
    ''' Returns True when a HEAD request to the ping path gets status 200. It also returns True
    ''' without probing while another transfer is running, and False on any failure.
    ''' </summary>
    Public Function CheckServer() As Boolean
        Dim _SourceName As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
        Dim _RcvTimeout As Integer = _ReceiveTimeOut
        Dim _SndTimeout As Integer = _SendTimeOut
        Try
            Dim TmpRet As Boolean = True
            ' A disposed or disposing instance is never reconnected here.
            If IsDisposed Or IsDisposing Then Return False
            If Not Me.IsConnected Then
                Disconnect()
                ' Reconnects with a 1000 ms connect timeout so a dead server fails fast, then
                ' restores the configured value.
                Dim TmpConnTimeout As Integer = _ConnTimeOut
                _ConnTimeOut = 1000
                _TcpConn = Connect(_Host, _Port)
                _ConnTimeOut = TmpConnTimeout
                If Not Me.IsConnected Then Return False
            End If
            ' Sending a probe now would interleave with the running request on the same stream, so
            ' a busy connection counts as alive.
            If Me.IsTransmitting Then Return True
            Dim TmpUrl As String = String.Empty
            If _UseSSL Then
                TmpUrl = "HTTPS://" & _Host & ":" & _Port.ToString & _IsAvailURL
            Else
                TmpUrl = "HTTP://" & _Host & ":" & _Port.ToString & _IsAvailURL
            End If
            Dim TmpCmd As New KsHttpRequest
            With TmpCmd
                .TotalRequestURL = TmpUrl
                ' Splits the full URL into the request path and the Host header value.
                .URI = .GetUriOfTotReqStr
                .Host = .GetServerOfTotReqStr
                ' Identifies the client with the four-part application version.
                .Headers(KsHttpHeaderFields.User_Agent) = cClntName & My.Application.Info.Version.ToString(4)
                .Method = KsHttpMethods.HEAD
            End With
            ' The probe uses 1 s socket timeouts; the Finally block puts back the saved values.
            _TcpConn.ReceiveTimeout = 1000
            _TcpConn.SendTimeout = 1000
            _IsSending = True
            If TcpSend(TmpCmd.ToTransportData) = True Then
                _IsReceiving = True
                _IsSending = False
                Dim TmpResp As New KsHttpResponse
                ' 2048-byte chunks, read from offset 0 each time. Every chunk is passed to the
                ' response parser as Base64 until it reports a complete message.
                Dim TmpBuffer As Byte() = New Byte((2048) - 1) {}
                Dim TmpCount As Integer = 0
                Dim TmpRetState As KsMsgReceiveState
                Do
                    If TcpReceive(TmpBuffer, 0, TmpCount) = False Then
                        ' Exception (99) marks a failed read and ends the loop.
                        TmpRetState = KsMsgReceiveState.Exception
                    Else
                        TmpRetState = TmpResp.AddReceivedData(System.Convert.ToBase64String(TmpBuffer, 0, TmpCount))
                    End If

                Loop Until (TmpRetState = KsMsgReceiveState.CompleteMessageReceived) Or (TmpRetState = KsMsgReceiveState.Exception) Or _StopWork
                ' A partial or failed response leaves the stream in an unknown state, so the
                ' connection is dropped.
                If TmpRetState <> KsMsgReceiveState.CompleteMessageReceived Then
                    Disconnect()
                    Return False
                End If
                ' Honours a server that does not keep the connection open, so the next use
                ' reconnects.
                If TmpResp.KeepAlive = False Then Disconnect()
                Return (TmpResp.StatusCode = 200)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ' Restores the saved timeouts and applies them to the socket if one still exists,
            ' whatever path left the Try.
            _ReceiveTimeOut = _RcvTimeout
            _SendTimeOut = _SndTimeout
            If _TcpConn Is Nothing = False Then
                _TcpConn.ReceiveTimeout = _ReceiveTimeOut
                _TcpConn.SendTimeout = _SendTimeOut
            End If
            ' Clears both flags on every exit, including exceptions, so IsTransmitting cannot stay
            ' stuck at True.
            _IsSending = False
            _IsReceiving = False
        End Try

    End Function

    ''' <summary>
    ''' Each teardown step has its own Try, so one failure is logged and the remaining steps still
    ''' run. Reuse is passed to Socket.Disconnect.
    ''' </summary>
    Public Overloads Sub Disconnect(ByVal Reuse As Boolean)
        Dim _SourceName As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
        _IsConn = False
        If _TcpConn Is Nothing = False Then
            If _WorkStream Is Nothing = False Then
                Try
                    ' Flushing is skipped while disposing, because the stream may already be
                    ' unusable.
                    If (IsDisposed Or IsDisposing) = False Then _WorkStream.Flush()
                Catch ex As Exception
                    _Logger.AddErrorEntry(_SourceName, ex)
                End Try
            End If
            If _SslStream Is Nothing = False Then
                Try
                    If (IsDisposed Or IsDisposing) = False Then _SslStream.Flush()
                Catch ex As Exception
                    _Logger.AddErrorEntry(_SourceName, ex)
                End Try
            End If
            If _NwStream Is Nothing = False Then
                Try
                    If (IsDisposed Or IsDisposing) = False Then _NwStream.Flush()
                Catch ex As Exception
                    _Logger.AddErrorEntry(_SourceName, ex)
                End Try
            End If
            Try
                ' Unless disposing, waits _LingerTime ms in 10 ms steps so pending data can drain
                ' before the socket is shut down in both directions.
                If _IsDisposing = False Then
                    Dim StartTime As Date = Now
                    Dim CurrTime As Date
                    Do
                        System.Threading.Thread.Sleep(10)
                        CurrTime = Now
                    Loop Until CurrTime.Subtract(StartTime).TotalMilliseconds > _LingerTime
                End If
                _TcpConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            Try
                _TcpConn.Client.Disconnect(Reuse)
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            Try
                ' While disposing, the socket closes at once; otherwise Close waits up to the
                ' linger time in whole seconds.
                If _IsDisposing = True Then
                    _TcpConn.Client.Close()
                Else
                    _TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
                End If
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            Try
                _TcpConn.Close()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            ' Clearing the client makes IsConnected return False and lets Connect build a new one.
            _TcpConn = Nothing
        End If
        If _SslStream Is Nothing = False Then
            Try
                _SslStream.Close()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            Try
                _SslStream.Dispose()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            _SslStream = Nothing
        End If
        If _NwStream Is Nothing = False Then
            Try
                _NwStream.Close()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            Try
                _NwStream.Dispose()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            ' A Nothing _NwStream is the signal for TcpSend and TcpReceive to open fresh streams
            ' on the next call.
            _NwStream = Nothing
        End If
        If _WorkStream Is Nothing = False Then
            Try
                _WorkStream.Close()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
            Try
                _WorkStream.Dispose()
            Catch ex As Exception
                _Logger.AddErrorEntry(_SourceName, ex)
            End Try
        End If
        _Logger.AddTraceEntryHTTP(_SourceName & "TCP-Connection closed!")
    End Sub

    Public Overloads Sub Disconnect()
        Me.Disconnect(False)
    End Sub

    ''' <summary>
    ''' Returns a connected TcpClient, or Nothing after a timeout or connect error. On failure the
    ''' partly built socket is shut down and closed step by step, ignoring errors, and the cause is
    ''' kept in _LastExcpt.
    ''' </summary>
    Private Function Connect(ByVal HostName As String, ByVal Port As Integer) As TcpClient
        Dim _SubName As String = "KsHttpClnt30.Connect" & _InstanceID
        Dim Retval As TcpClient = Nothing
        Try
            Dim _ConnRes As IAsyncResult = Nothing
            Try
                _LastExcpt = Nothing
                Retval = New TcpClient
                With Retval
                    ' Nagle is switched off so small requests such as the HEAD probe go out at
                    ' once; the current send and receive timeouts are applied to the new socket.
                    .NoDelay = True
                    .ReceiveTimeout = _ReceiveTimeOut
                    .SendTimeout = _SendTimeOut
                    _ConnRes = Nothing
                    _ConnRes = Retval.Client.BeginConnect(HostName, Port, Nothing, Nothing)
                    ' WaitOne is true when the attempt finishes, even if it failed, so EndConnect
                    ' raises any connect error. On timeout the throw leads to teardown and a Nothing
                    ' result, with the cause kept in _LastExcpt.
                    If _ConnRes.AsyncWaitHandle.WaitOne(_ConnTimeOut, False) = False Then
                        Throw New ApplicationException("Can not connect in time!")
                    End If
                    Retval.Client.EndConnect(_ConnRes)
                    _IsConn = .Connected
                End With
                Return Retval
            Catch ex As Exception
                _LastExcpt = ex
                _IsConn = False
                Try
                    If Retval Is Nothing = False Then
                        Try
                            Retval.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                        Catch
                        End Try
                        Try
                            Retval.Client.Disconnect(False)
                        Catch
                        End Try
                        Try
                            Retval.Client.Close()
                        Catch
                        End Try
                        Try
                            Retval.Close()
                        Catch
                        End Try
                        Retval = Nothing
                    End If
                Catch
                End Try
            End Try
        Finally
            ' Assigning in Finally makes the function return Nothing on the failure path, where
            ' Retval was cleared.
            Connect = Retval
        End Try
    End Function

    ''' <summary>
    ''' Runs once per connection, when _NwStream is Nothing. For SSL the TLS handshake completes
    ''' here, before the first byte of payload is written or read.
    ''' </summary>
    Private Function OpenStreams() As Boolean
        Try
            OpenStreams = True
            Dim TmpPos As Integer
            Dim TmpHost As String
            _LastExcpt = Nothing
            TmpHost = _TcpConn.Client.RemoteEndPoint.ToString
            TmpPos = TmpHost.LastIndexOf(":")
            If TmpPos > -1 Then TmpHost = TmpHost.Substring(0, TmpPos)
            _NwStream = _TcpConn.GetStream()
            If _UseSSL Then
                _SslStream = New SslStream(_NwStream, False)
                ' The name checked during the handshake is the configured _Host.
                _SslStream.AuthenticateAsClient(_Host)
                _WorkStream = _SslStream
            Else
                _WorkStream = _NwStream
            End If
        Catch ex As Exception
            _LastExcpt = ex
            _IsConn = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the connection is down, the instance is disposing or _StopWork is set. It
    ''' also returns False when the streams cannot be opened or the write throws; the exception is
    ''' kept in _LastExcpt.
    ''' </summary>
    Public Function TcpSend(ByVal Data() As Byte) As Boolean
        Try
            TcpSend = True
            If IsConnected = False Then
                Return False
            End If
            If IsDisposed Or IsDisposing Or _StopWork Then Return False
            If _NwStream Is Nothing Then
                If OpenStreams() = False Then Return False
            End If
            _WorkStream.Write(Data, 0, Data.Length)
            ' Adds the whole array length to the counter; the other overload adds only Count.
            _TotalBytesSnd += Data.Length
            _LastSend = System.DateTime.UtcNow
        Catch ex As Exception
            _LastExcpt = ex
            TcpSend = False
        End Try
    End Function

    Public Function TcpSend(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
        Try
            TcpSend = True
            If IsConnected = False Then
                Return False
            End If
            If IsDisposed Or IsDisposing Or _StopWork Then Return False
            If _NwStream Is Nothing Then
                If OpenStreams() = False Then Return False
            End If
            _WorkStream.Write(Data, Offset, Count)
            _TotalBytesSnd += Count
            _LastSend = System.DateTime.UtcNow
        Catch ex As Exception
            _LastExcpt = ex
            TcpSend = False
        End Try
    End Function

    ''' <summary>
    ''' On True, Received holds the bytes read into Data from Offset, up to the remaining length. On
    ''' False, the connection failed, was closed by the peer or the work was stopped.
    ''' </summary>
    Public Function TcpReceive(ByRef Data() As Byte, ByVal Offset As Integer, ByRef Received As Integer) As Boolean
        Try
            TcpReceive = True
            _LastExcpt = Nothing

            If IsConnected = False Then
                Return False
            End If
            If IsDisposed Or IsDisposing Or _StopWork Then Return False
            If _NwStream Is Nothing Then
                If OpenStreams() = False Then Return False
            End If
            Dim StartTime As Date
            ' When bytes are already queued, a single Read takes what fits without polling.
            If _TcpConn.Available > 0 Then
                Received = _WorkStream.Read(Data, Offset, Data.Length - Offset)
                _TotalBytesRec += Received
                _LastSend = System.DateTime.UtcNow
            Else

                StartTime = System.DateTime.UtcNow
                ' No data is queued yet, so poll every 10 ms for about 250 ms. Each Read may block
                ' up to the socket ReceiveTimeout. A Read that returns 0 means the server closed
                ' the connection.
                Do
                    System.Threading.Thread.Sleep(10)
                    If _StopWork = False Then
                        Received = _WorkStream.Read(Data, Offset, Data.Length - Offset)
                        _TotalBytesRec += Received
                        _LastSend = System.DateTime.UtcNow
                    End If
                Loop Until (Received > 0) Or System.DateTime.UtcNow.Subtract(StartTime).TotalMilliseconds > 250 Or _StopWork
                If _StopWork Then Return False
                If Received = 0 Then
                    _IsConn = False
                    Return False
                End If
            End If
        Catch ex As Exception
            _LastExcpt = ex
            TcpReceive = False
        End Try
    End Function

    Private Function ValidateSslServerCert(ByVal Sender As Object, _
                                           ByVal Cert As X509Certificate, _
                                           ByVal Chain As X509Chain, _
                                           ByVal SslPolErr As SslPolicyErrors) As Boolean
        Try
            _LastExcpt = Nothing
            If SslPolErr = SslPolicyErrors.None Then Return True
            Dim TmpComm As String = String.Empty
            Dim TmpRet As Boolean = True
            If (SslPolErr And SslPolicyErrors.RemoteCertificateChainErrors) = SslPolicyErrors.RemoteCertificateChainErrors Then _
                     TmpComm += "RemoteCertChainError | "
            If (SslPolErr And SslPolicyErrors.RemoteCertificateNameMismatch) = SslPolicyErrors.RemoteCertificateNameMismatch Then _
                     TmpComm += "RemoteCertNameMismatch | " & vbCrLf
            If (SslPolErr And SslPolicyErrors.RemoteCertificateNotAvailable) = SslPolicyErrors.RemoteCertificateNotAvailable Then
                TmpComm += "RemoteCertNotAvailable | " & vbCrLf
                TmpRet = False
            End If
            Return TmpRet
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        End Try
    End Function

#Region " IDisposable Support "

    ' Zur Ermittlung überflüssiger Aufrufe
    Private disposedValue As Boolean = False        ' doppelte Aufrufe ermitteln

    ' Dispose überschreibt die Dispose-Methode und bereinigt die Ressourcen, die Sie im folgenden Code freigeben.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            _IsDisposing = True
            Dim _SourceName As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
            If disposing Then
            End If

            Disconnect()
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um Dispose richtig zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode weiter oben in der Dispose(ByVal disposing As Boolean)-Methode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Set at the start of Dispose, before Disconnect runs. Disconnect checks it to skip flushing
    ''' and lingering and to close the socket immediately.
    ''' </summary>
    Private _IsDisposing As Boolean = False
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return _IsDisposing
        End Get
    End Property
#End Region

End Class
End Namespace
