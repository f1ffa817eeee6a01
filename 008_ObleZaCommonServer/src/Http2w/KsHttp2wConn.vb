Imports ObleZa.Common.Server.Http

Imports System.Text

Namespace Http2w

    ''' <summary>
    ''' Represents one established HTTP-connection (incl. workthread!)
    ''' (Is a wrapper of TCPClient)
    ''' </summary>
    ''' <remarks>Use the terminalServer() class to start -- and not the constructer. The constructor would RUN the connection. The terminalServer handles the connection in an own thread and adds the connection to a collection of running connections. THIS IS NEEDED FOR A CORRECT SUPPORT OF ALL FEATURES ESPECIALLY FOR THE CLEAN TERMINATION WHEN SHUTTING DOWN!</remarks>
    Public Class KsHttp2wConn
        Inherits KsSvrThreadWrapperBase
        Implements IDisposable

        ''' <summary>
        ''' To stop the sending
        ''' </summary>
        ''' <remarks></remarks>
        Private _StopSend As Boolean = False

        Private _DataQueue As New Queue

        ''' <summary>
        ''' to handle a TCP-Client
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpClient As Net.Sockets.TcpClient

        Private _Enc As Encoding = System.Text.Encoding.GetEncoding(1252)

        ''' <summary>
        ''' To store last Exception (for next, UPPERLAYERING assigned read)
        ''' </summary>
        ''' <remarks></remarks>
        Private _LastExcpt As Exception

        Private ReadOnly _LastExcptLock As New Object

        ''' <summary>
        ''' Count bytes sent
        ''' </summary>
        ''' <remarks></remarks>
        Private _BytesSent As Long

        ''' <summary>
        ''' Count bytes received
        ''' </summary>
        ''' <remarks></remarks>
        Private _BytesRec As Long

        ''' <summary>
        ''' Saves the adress for construction waring messages
        ''' </summary>
        ''' <remarks></remarks>
        Private _RemAdressEP As String = String.Empty

        ''' <summary>
        ''' It is TRUE when the connections is stopped, or if still running, if connection is broken ...
        ''' </summary>
        ''' <remarks></remarks>
        Private _BrokenConn As Boolean

        ''' <summary>
        ''' Holds the date and time of the last activity (or, while establishing the connection, the time of init)
        ''' </summary>
        ''' <remarks></remarks>
        Private _LastActionTime As Date

        Private _ServerType As String = GblValues.ServerVersHTTP

        ''' <summary>
        ''' Date and time of object initialisation
        ''' </summary>
        ''' <remarks></remarks>
        Private _InitializedAt As Date = Now

        ''' <summary>
        ''' StoppedAt returns this placeholder until DoWork finishes.
        ''' </summary>
        Private _StoppedAt As Date = New Date(1900, 1, 1)

        Private _Logger As New KsTcpSvrCommLogWrapper

        ''' <summary>
        ''' For general logging
        ''' </summary>
        ''' <remarks></remarks>
        Private _LogMachine As IKsHttpLogger

        ''' <summary>
        ''' Global machine wide-connection parameter class
        ''' </summary>
        ''' <remarks></remarks>
        Private _Params As KsSvrConnParams

        Private _ExtReq As KsHttpRequest = Nothing
        Private _ExtResp As KsHttpResponse = Nothing

        ''' <summary>
        ''' Shared with the server and keyed by remote endpoint strings. DoWork locks the dictionary
        ''' object itself while adding.
        ''' </summary>
        Private _ChannelDict As Dictionary(Of String, KsHttp2wConn)

        Private _IsConnMax As Boolean = False

        Private _UserData As Dictionary(Of String, IKsDexUser)

        Private _X509Cert As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing

        ''' <summary>
        ''' Internalstuff for collecting data if the handleing ken ...
        ''' </summary>
        ''' <remarks></remarks>
        Private _TotalValues As KsTcpTotalValues

        ''' <summary>
        ''' Is the time in MS waiting after the CLOSE operation
        ''' </summary>
        ''' <remarks></remarks>
        Private _CloseDelayTime As Integer = 0

        Private _DataReqstCtrl As KsHttp2wRequestControl = Nothing

        ''' <summary>
        ''' Is raised for each new trace
        ''' </summary>
        ''' <remarks></remarks>
        Public Event TraceEvent As KsSvrConnEventHandler

        ''' <summary>
        ''' This event occures when the incomming request gets filtered ... (AFTER HEADER READ)
        ''' </summary>
        ''' <remarks></remarks>
        Public Event WorkerRequest As HttpWorkerRequestEventHandler

        ''' <summary>
        ''' Every overload sets its fields and calls Start(True) last, so the work thread starts
        ''' from inside the constructor. DoWork reads _X509Cert at its start and again for each
        ''' request, and _TotalValues on every transfer.
        ''' </summary>
        Public Sub New(ConnParams As KsSvrConnParams, Client As Net.Sockets.TcpClient, Connections As Dictionary(Of String, KsHttp2wConn), LogFiles As IKsHttpLogger, Worker As IKsHttpWorker, ThreadLogFileName As String, IsConnMax As Boolean)
            MyBase.New(True, "Http2w@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)
            _Params = ConnParams
            _TcpClient = Client
            If LogFiles IsNot Nothing Then _LogMachine = LogFiles
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _Logger.LoggerHttp = LogFiles
            'Initial the lastaction with the current:
            _LastActionTime = Now
            ' Verbindungsaufbau mit und in eigenem Thread:
            Start(True)
        End Sub

        Public Sub New(ConnParams As KsSvrConnParams, Client As Net.Sockets.TcpClient, Connections As Dictionary(Of String, KsHttp2wConn), LogFiles As IKsHttpLogger, Worker As IKsHttpWorker, ThreadLogFileName As String, IsConnMax As Boolean, UserData As Dictionary(Of String, IKsDexUser))
            MyBase.New(True, "Http2w@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)
            _Params = ConnParams
            _TcpClient = Client
            If LogFiles IsNot Nothing Then _LogMachine = LogFiles
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _UserData = UserData
            _Logger.LoggerHttp = LogFiles
            'Initial the lastaction with the current:
            _LastActionTime = Now
            ' Verbindungsaufbau mit und in eigenem Thread:
            Start(True)
        End Sub

        Public Sub New(ConnParams As KsSvrConnParams, Client As Net.Sockets.TcpClient, Connections As Dictionary(Of String, KsHttp2wConn), LogFiles As IKsHttpLogger, Worker As IKsHttpWorker, ThreadLogFileName As String, IsConnMax As Boolean, CloseDelayTime As Integer)
            MyBase.New(True, "Http2w@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)
            _Params = ConnParams
            _TcpClient = Client
            If LogFiles IsNot Nothing Then _LogMachine = LogFiles
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _Logger.LoggerHttp = LogFiles
            'Initial the lastaction with the current:
            _LastActionTime = Now
            ' Set through the property so the value is clamped to 0 to 30000 ms.
            ConnCloseDelayTime = CloseDelayTime
            ' Verbindungsaufbau mit und in eigenem Thread:
            Start(True)
        End Sub

        Public Sub New(ConnParams As KsSvrConnParams, Client As Net.Sockets.TcpClient, Connections As Dictionary(Of String, KsHttp2wConn), LogFiles As IKsHttpLogger, Worker As IKsHttpWorker, ThreadLogFileName As String, IsConnMax As Boolean, UserData As Dictionary(Of String, IKsDexUser), CloseDelayTime As Integer)
            MyBase.New(True, "Http2w@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)
            _Params = ConnParams
            _TcpClient = Client
            If LogFiles IsNot Nothing Then _LogMachine = LogFiles
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _UserData = UserData
            _Logger.LoggerHttp = LogFiles
            'Initial the lastaction with the current:
            _LastActionTime = Now
            ' Set through the property so the value is clamped to 0 to 30000 ms.
            ConnCloseDelayTime = CloseDelayTime
            ' Verbindungsaufbau mit und in eigenem Thread:
            Start(True)
        End Sub

        Public ReadOnly Property LastException As Exception
            Get
                SyncLock _LastExcptLock
                    Return _LastExcpt
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property HasLastExcpt As Boolean
            Get
                SyncLock _LastExcptLock
                    Return _LastExcpt IsNot Nothing
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property BytesSent As Long
            Get
                Return _BytesSent
            End Get
        End Property

        Public ReadOnly Property BytesRec As Long
            Get
                Return _BytesRec
            End Get
        End Property

        Public ReadOnly Property InitializedAt As Date
            Get
                Return _InitializedAt
            End Get
        End Property

        Public ReadOnly Property StoppedAt As Date
            Get
                Return _StoppedAt
            End Get
        End Property

        Public ReadOnly Property CurrentRequest As KsHttpRequest
            Get
                Dim req As KsHttpRequest = _ExtReq
                If req Is Nothing Then
                    Return Nothing
                Else
                    ' Returns a clone taken under the request object's lock, so callers never hold
                    ' the live request.
                    SyncLock req
                        Return req.MyClone
                    End SyncLock
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns False for Nothing or when a response is already held. Only the first handed-back
        ''' response is kept, as a clone, until the end of the current exchange clears it.
        ''' </summary>
        Public Function ExternResponseGiveBack(Resp As KsHttpResponse) As Boolean
            Try
                Dim Result As Boolean = True
                If Resp Is Nothing Then Return False
                SyncLock Resp
                    If _ExtResp Is Nothing Then
                        _ExtResp = Resp.MyClone
                    Else
                        Return False
                    End If
                End SyncLock
                Return Result
            Catch excp As Exception
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Is the time in MS waiting after the CLOSE operation
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ConnCloseDelayTime As Integer
            Get
                Return _CloseDelayTime
            End Get
            Set(value As Integer)
                ' Clamps to 0 to 30000 ms: -5 becomes 0 and 45000 becomes 30000.
                If value < 0 Then
                    _CloseDelayTime = 0
                ElseIf value > 30000 Then
                    _CloseDelayTime = 30000
                Else
                    _CloseDelayTime = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The remote end point adress (see RemoteEndPoint.AdressFamiliy  'InterNetworkv6')
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RemAdressEP As String
            Get
                ' Concatenating with String.Empty makes the result non-Nothing even if the field
                ' were Nothing.
                Return String.Empty & _RemAdressEP
            End Get
        End Property

        Public ReadOnly Property LastActionTime As Date
            Get
                Return _LastActionTime
            End Get
        End Property

        ''' <summary>
        ''' It's TRUE when server lost connection to client
        ''' </summary>
        ''' <remarks>It IS used to detect end of work upper layer ...</remarks>
        Public ReadOnly Property BrokenConn As Boolean
            Get
                Return _BrokenConn
            End Get
        End Property

        Public WriteOnly Property X509Cert As System.Security.Cryptography.X509Certificates.X509Certificate2
            Set(value As System.Security.Cryptography.X509Certificates.X509Certificate2)
                _X509Cert = value
            End Set
        End Property

        Public WriteOnly Property TotalValueHandler As KsTcpTotalValues
            Set(value As KsTcpTotalValues)
                _TotalValues = value
            End Set
        End Property

        ''' <summary>
        ''' The working-part of one connection (is started by the TERMINALSERVER-class, in a different thread)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub DoWork()
            Dim RespState As KsMsgReceiveState
            Dim AdrStr As String = String.Empty
            Try
                Dim Buf(1023) As Byte
                Dim RecLen As Integer = 0
                ' With a certificate each request is read and answered over TLS; this prefix only
                ' tags log lines.
                If _X509Cert Is Nothing Then
                    AdrStr = "[EPnrm-> " & _RemAdressEP & "] "
                Else
                    AdrStr = "[EPssl-> " & _RemAdressEP & "] "
                End If
                _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: Start work ")
                ' A trace event of level n fires only when GenFireTraceEvents is at least n.
                If _Params.GenFireTraceEvents > 0 Then
                    Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: Start work", 1)
                    RaiseEvent TraceEvent(Me, e)
                End If

                If _CloseDelayTime > 0 Then
                    ' Rounds the close delay to whole seconds for the linger option, with at least
                    ' 1. 200 ms gives 0 and is raised to 1, 1499 ms gives 1, and 1500 ms gives 2.
                    Dim Secs As Integer = Fix((_CloseDelayTime + 500) \ 1000)
                    If Secs < 1 Then Secs = 1
                    Dim LingerOpt As New Net.Sockets.LingerOption(True, Secs)
                    ' This linger applies unless TcpClose replaces it for a delayed close.
                    _TcpClient.LingerState = LingerOpt
                End If

                ' Set timeout for reading data:
                _TcpClient.Client.ReceiveTimeout = _Params.GenActionTimeOut * 1000
                ' GenActionTimeOut is in seconds, while both socket timeouts take milliseconds, so
                ' 30 becomes 30000.
                _TcpClient.Client.SendTimeout = _Params.GenActionTimeOut * 1000

                Dim DataStream As Net.Sockets.NetworkStream = _TcpClient.GetStream
                Dim SSLDataStream As Net.Security.SslStream = Nothing
                Dim Req As KsHttpRequest = Nothing
                Dim Resp As KsHttpResponse = Nothing
                Dim CloseConn As Boolean = False
                Dim Le As KsTcpSvrMessureClass = Nothing

                ' Add connection to channel dict of server:
                SyncLock _ChannelDict
                    ' The key is the remote endpoint string, and Dictionary.Add throws on a
                    ' duplicate key. Up to ten attempts are made with a short sleep between them.
                    ' Success sets the counter to -1 to leave the loop; ten failures leave it at
                    ' 0, which aborts the connection. The lock on the dictionary object is held
                    ' for all attempts.
                    Dim xAdd30 As Integer = 10 ' Zehn mal versuchen 2 x hinzuzüfügen
                    Do
                        Try
                            _ChannelDict.Add(RemAdressEP, Me)
                            xAdd30 = -1
                        Catch excp As Exception
                            xAdd30 -= 1
                            ThreadSleep(3)
                        End Try
                    Loop While xAdd30 > 0
                    If xAdd30 = 0 Then
                        Throw New ApplicationException("2W-Connection couldn't add to collection. Stop working")
                    End If
                End SyncLock

                Do While Not _StopSend And Not CloseConn

                    ' A request is only started when bytes are pending; with TLS these include the
                    ' client's handshake bytes.
                    If _TcpClient.Available > 0 Then
                        ' Get time for performance-critical methods ...
                        Le = New KsTcpSvrMessureClass("KsHttp2wConn.DoWork.HandleRequest", True)

                        'Netzwerkdaten als Text und strukturierte Server-Client-Kommunikation
                        Req = New KsHttpRequest
                        Req.RemoteEP = _RemAdressEP

                        If _X509Cert Is Nothing Then
                            ' Reads until the stop flag is set, the receive state leaves the
                            ' values 0 to 2 (NoData, Receiving, ReadyHeader), or no bytes arrive for longer than
                            ' GenActionTimeOut seconds. RespState is declared once per DoWork and
                            ' is not reset between requests.
                            Do
                                ' Non-SSL decryption
                                RecLen = DataStream.Read(Buf, 0, Buf.Length)

                                If RecLen > 0 Then
                                    _BytesRec += RecLen
                                    _LastActionTime = Now
                                    ' Only the RecLen bytes actually read are passed on, as a
                                    ' Base64 string; the rest of the buffer may still hold older
                                    ' data. Each read with data also refreshes the idle clock.
                                    RespState = Req.AddReceivedData(Convert.ToBase64String(Buf, 0, RecLen))
                                    If Not _TotalValues Is Nothing Then _TotalValues.ReceivedBytes(RecLen)
                                Else
                                    ThreadSleep(1)
                                End If

                            Loop While Not (_StopSend Or Not (RespState = KsMsgReceiveState.NoData Or RespState = KsMsgReceiveState.Receiving Or RespState = KsMsgReceiveState.ReadyHeader) Or Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)
                        Else
                            ' SSL-decryption

                            SSLDataStream = New Net.Security.SslStream(DataStream, False)
                            Try
                                ' A new SslStream and a fresh server handshake are made for every
                                ' request that finds data pending, always over the same
                                ' NetworkStream. No client certificate is asked for, and
                                ' certificate revocation is checked.
                                SSLDataStream.AuthenticateAsServer(_X509Cert, False, System.Security.Authentication.SslProtocols.None, True)

                                Do
                                    RecLen = SSLDataStream.Read(Buf, 0, Buf.Length)

                                    If RecLen > 0 Then
                                        _BytesRec += RecLen
                                        _LastActionTime = Now
                                        RespState = Req.AddReceivedData(Convert.ToBase64String(Buf, 0, RecLen))
                                        If Not _TotalValues Is Nothing Then _TotalValues.ReceivedBytes(RecLen)
                                    Else
                                        ThreadSleep(1)
                                    End If

                                Loop While Not (_StopSend Or Not (RespState = KsMsgReceiveState.NoData Or RespState = KsMsgReceiveState.Receiving Or RespState = KsMsgReceiveState.ReadyHeader) Or Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)


                            Catch excp As Exception
                                ' Any failure in the handshake or while reading over TLS ends here
                                ' as a DecodeError. The SslStream was built with
                                ' leaveInnerStreamOpen False, so closing it also closes
                                ' DataStream. With SSLDataStream set to Nothing, the error reply
                                ' takes the plain-stream path.
                                Dim ExcptMsg As String = "KsHttp2wConn.DoWork.SslException: [" & excp.GetType.ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(excp.Message)
                                If Not excp.InnerException Is Nothing Then ExcptMsg &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(excp.InnerException.Message)
                                _Logger.AddTraceEntryHTTP(AdrStr & ExcptMsg)
                                RespState = KsMsgReceiveState.DecodeError
                                Try
                                    SSLDataStream.Close()
                                Catch excp2 As Exception
                                End Try
                                Try
                                    SSLDataStream.Dispose()
                                Catch excp2 As Exception
                                End Try
                                SSLDataStream = Nothing
                            End Try
                        End If

                        ' Once stop is requested, nothing is answered for the data just read. The
                        ' loop then ends and the socket is closed immediately.
                        If Not _StopSend Then
                            Select Case RespState
                                Case KsMsgReceiveState.MsgCompleteNoData, KsMsgReceiveState.MsgHeaderCompleteWithData
                                    ' Check for what type of command
                                    Try
                                        If _Params.LogDataIncoming Then _Logger.AddDataEntry(Req)
                                        ' Write this before, else DEF-filter changes its properties!
                                        _Logger.AddTraficEntry(Req)
                                        _Logger.AddTraceEntryHTTP(AdrStr & "Start working")
                                        If _Params.GenFireTraceEvents > 2 Then
                                            Dim e As New KsSvrConnEventArgs(_RemAdressEP & " Start working", 3)
                                            RaiseEvent TraceEvent(Me, e)
                                        End If
                                        ' Determine alive-state of this call
                                        CloseConn = Not Req.KeepAlive
                                        ' Each request gets its own response, which the command
                                        ' handling below fills.
                                        Resp = New KsHttpResponse

                                        ' Test for each type of command:
                                        Select Case GetH2wCmdOfReq(Req).ToLower
                                            ' Both sides are lowered, so command names match
                                            ' regardless of case.
                                            Case "KsHttp2w/CONN/".ToLower
                                            Case "KsHttp2w/DATA/".ToLower
                                                ' H2W
                                            Case "KsHttp2w/DISCONN/".ToLower
                                                ' H2W
                                            Case "KsHttp2w/PING/".ToLower
                                                ' H2W
                                            Case "KsHttp2w/WILLRECONN/".ToLower
                                                ' H2W

                                        End Select

                                    Catch excp As Exception
                                        _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: Exception at handling dataresponse: " & excp.Message)
                                        If _Params.GenFireTraceEvents > 0 Then
                                            Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: Exception at handling dataresponse: " & excp.Message, 1)
                                            RaiseEvent TraceEvent(Me, e)
                                        End If
                                        ' Return Error 500 to client ...
                                        Resp = New KsHttpResponse
                                        With Resp
                                            .StatusCode = 500
                                            .StatusMsg = KsHttpHelpers.GetHttpStatusMsg(500)
                                            .KeepAlive = False   ' Close connection by updateing current request-result variable
                                            ' The server header is set only when the response has
                                            ' none yet, so a value already present is kept.
                                            If Resp.Headers(KsHttpHeaderFields.XKeyHeader).Length = 0 Then Resp.Headers(KsHttpHeaderFields.XKeyHeader) = _ServerType
                                        End With
                                    End Try

                                    Resp.RemoteEP = _RemAdressEP

                                    Dim SendData() As Byte = Resp.ToTransportData()
                                    If SSLDataStream Is Nothing Then
                                        ' Non SSL sending:
                                        DataStream.Write(SendData, 0, SendData.Length)
                                        DataStream.Flush()
                                        _BytesSent += SendData.Length
                                        If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(SendData.Length)
                                    Else
                                        ' SSL sending:
                                        SSLDataStream.Write(SendData, 0, SendData.Length)
                                        SSLDataStream.Flush()
                                        _BytesSent += SendData.Length
                                        If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(SendData.Length)
                                    End If
                                    _LastActionTime = Now
                                    _Logger.AddTraficEntry(Resp)
                                    If _Params.LogDataOutgoing Then _Logger.AddDataEntry(Resp)

                                Case KsMsgReceiveState.DecodeError
                                    ' Analyse of incoming request failed
                                    If _Params.LogDataIncoming Then _Logger.AddDataEntry(Req)

                                    ' Return Error 500 to client ...
                                    Resp = New KsHttpResponse
                                    With Resp
                                        .KeepAlive = False
                                        .RemoteEP = _RemAdressEP
                                        .StatusCode = 500
                                        .StatusMsg = "Data-analyse-error"
                                        If Resp.Headers(KsHttpHeaderFields.XKeyHeader).Length = 0 Then Resp.Headers(KsHttpHeaderFields.XKeyHeader) = _ServerType
                                    End With

                                    _Logger.AddTraficEntry(Req)
                                    _Logger.AddTraficEntry(Resp)
                                    _Logger.AddTraceEntryHTTP("2W-Connection: Datadecoding detects exception")
                                    If _Params.GenFireTraceEvents > 0 Then
                                        Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: Datadecoding detects exception", 1)
                                        RaiseEvent TraceEvent(Me, e)
                                    End If

                                    Dim Stream As New System.IO.MemoryStream(Resp.ToTransportData())
                                    If Stream.Length < 1 Then
                                        _Logger.AddTraceEntryHTTP("2W-Connection: ""ToTransportData""-function failed. Returned datalength = 0!")
                                        Resp = New KsHttpResponse
                                        With Resp
                                            .KeepAlive = False
                                            .RemoteEP = _RemAdressEP
                                            .StatusCode = 500
                                            .StatusMsg = "Error on dataconversion"
                                            If Resp.Headers(KsHttpHeaderFields.XKeyHeader).Length = 0 Then Resp.Headers(KsHttpHeaderFields.XKeyHeader) = _ServerType
                                        End With
                                    End If

                                    Dim WriteTryStart As Date = Now
                                    If SSLDataStream Is Nothing Then
                                        ' &H1FFFF is the upper bound, so the buffer holds 131072
                                        ' bytes. A 300000-byte reply goes out as 131072, 131072
                                        ' and 37856 bytes. The loop ends at the first read shorter
                                        ' than the buffer, so a reply of exactly 131072 bytes
                                        ' needs one more read that returns 0 and a zero-length
                                        ' write.
                                        Dim BufSend(&H1FFFF) As Byte
                                        If DataStream.CanWrite Then
                                            Dim BufLen As Integer
                                            Do
                                                BufLen = Stream.Read(BufSend, 0, BufSend.Length)
                                                ' Each chunk is retried until a Write and Flush
                                                ' succeed. The clock restarts at every attempt, so
                                                ' the 1000 ms limit is measured against how long one
                                                ' failing Write took before it threw. Only then is
                                                ' the exception passed to the outer handlers, which
                                                ' close the socket.
                                                Do
                                                    WriteTryStart = Now
                                                    Try
                                                        DataStream.Write(BufSend, 0, BufLen)
                                                        DataStream.Flush()
                                                        Exit Do
                                                    Catch excp As Exception
                                                        If Now.Subtract(WriteTryStart).TotalMilliseconds > 1000 Then
                                                            Throw excp ' Reiche Exception weiter (unten abgefangen!)
                                                        End If
                                                        ThreadSleep(20)
                                                    End Try
                                                Loop While Now.Subtract(WriteTryStart).TotalMilliseconds <= 1000
                                                ' Auslaufbedienung:
                                                If BufLen < BufSend.Length Then
                                                    Exit Do
                                                End If
                                            Loop
                                            DataStream.Flush()
                                            ' The byte counters are raised once by the full
                                            ' serialized length after all chunks are out, not per
                                            ' chunk.
                                            _BytesSent += Stream.Length
                                            If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(Stream.Length)
                                        Else
                                            Dim NonSSLCanWriteMsg As String = "2W-Connection: BROKEN! (Can Write = False)"
                                            _Logger.AddTraceEntryHTTP(AdrStr & NonSSLCanWriteMsg)
                                        End If
                                    Else
                                        If SSLDataStream.CanWrite Then
                                            Dim BufSend(&H1FFFF) As Byte
                                            Dim BufLen As Integer
                                            Do
                                                BufLen = Stream.Read(BufSend, 0, BufSend.Length)
                                                Do
                                                    WriteTryStart = Now
                                                    Try
                                                        SSLDataStream.Write(BufSend, 0, BufLen)
                                                        SSLDataStream.Flush()
                                                        Exit Do
                                                    Catch excp As Exception
                                                        If Now.Subtract(WriteTryStart).TotalMilliseconds > 1000 Then
                                                            Throw excp ' Reiche Exception weiter (unten abgefangen!)
                                                        End If
                                                        ThreadSleep(20)
                                                    End Try
                                                Loop While Now.Subtract(WriteTryStart).TotalMilliseconds <= 1000

                                                ' Auslaufbedienung:
                                                If BufLen < BufSend.Length Then
                                                    Exit Do
                                                End If
                                            Loop
                                            SSLDataStream.Flush()
                                            _BytesSent += Stream.Length
                                            If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(Stream.Length)
                                        Else
                                            Dim SSLCanWriteMsg As String = "2W-Connection: SSL-CON. BROKEN! (Can Write = False)"
                                            _Logger.AddTraceEntryHTTP(AdrStr & SSLCanWriteMsg)
                                        End If
                                    End If
                                    If _Params.LogDataOutgoing Then _Logger.AddDataEntry(Resp)
                                    _LastActionTime = Now
                            End Select

                            ' Check disconnect state ANYWAY! This (AND NOT ONLY IF A RESPONDS WAS CREATED) because
                            ' one thread may stop normaly ...
                            ' The content of the initial request OR the last response may trigger at END of ACTION a "Disconnect".
                            If Not Resp Is Nothing Then
                                ' Resp is declared once and never reset to Nothing, so a response
                                ' from an earlier pass is also checked here. CloseConn only ever
                                ' goes from False to True.
                                If Not CloseConn Then CloseConn = Not Resp.KeepAlive
                            End If
                        End If

                        ' Take the time of the complete dataexchange «and DECODING and ANALYSE» (in ms):
                        Le.Stop()
                        _Logger.AddTimeEntry(Le)
                        _ExtReq = Nothing
                        ' Clears the visible request and any handed-back response after each
                        ' exchange.
                        _ExtResp = Nothing
                    End If
                    ' NOTE: ThreadSleep(3)  -- NOT here! (Performance loss on small sizes and more activity ...
                    ' It MAYBE  need to have an sleep at the end of the loop if factor 1. the length of an response 
                    ' is smaller then the tack-time of the loop and 2. there is a lot of data to be sent ...

                    ' Check if the action is longer then the alowed time for an action ...
                    If Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut Then
                        Dim LetzteZeitgrenzeUeberzogen As String = "2W-Connection: Action-Timeout (" & CInt(Now.Subtract(_LastActionTime).TotalSeconds).ToString & " sec.)"
                        _Logger.AddTraceEntryHTTP(AdrStr & LetzteZeitgrenzeUeberzogen)
                        ' Not more then once!
                        If _Params.GenFireTraceEvents > 0 Then
                            Dim e As New KsSvrConnEventArgs(_RemAdressEP & " " & LetzteZeitgrenzeUeberzogen, 1)
                            RaiseEvent TraceEvent(Me, e)
                        End If
                        Exit Do
                    ElseIf Now.Subtract(_InitializedAt).TotalSeconds > _Params.GenMaxConnDuration Then
                        Dim LetzteZeitgrenzeUeberzogen As String = "2W-Connection: Action-Timeout (" & CInt(Now.Subtract(_InitializedAt).TotalSeconds).ToString & " sec.)"
                        _Logger.AddTraceEntryHTTP(AdrStr & LetzteZeitgrenzeUeberzogen)
                        ' Not more then once!
                        If _Params.GenFireTraceEvents > 0 Then
                            Dim e As New KsSvrConnEventArgs(_RemAdressEP & " " & LetzteZeitgrenzeUeberzogen, 1)
                            RaiseEvent TraceEvent(Me, e)
                        End If
                        Exit Do
                    Else
                        ' Sleep here that the CPU has a nice resting-time ...
                        ThreadSleep(_Params.GenSleepTime)
                    End If
                Loop

                _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: Try disconnect normaly")
                ' Not more then once!
                If _Params.GenFireTraceEvents > 1 Then
                    Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: Try disconnect normaly", 2)
                    RaiseEvent TraceEvent(Me, e)
                End If

                ' Normaly closing socket:
                TcpClose(_StopSend)
                If SSLDataStream Is Nothing Then
                    Try
                        ' TcpClose has already closed the socket and cleared _TcpClient; only the
                        ' stream object is left to dispose.
                        DataStream.Dispose()
                    Finally
                        DataStream = Nothing
                    End Try
                    _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: Stream closed normaly")
                Else
                    Try
                        SSLDataStream.Dispose()
                    Finally
                        SSLDataStream = Nothing
                    End Try
                    _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: SSL-Stream closed normaly")
                End If
                _TcpClient = Nothing ' Zum Schluß Tcp-Obj freigeben
                _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: normaly DISCONNECTED")
                ' Not more then once!
                If _Params.GenFireTraceEvents > 0 Then
                    Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: normaly DISCONNECTED", 1)
                    RaiseEvent TraceEvent(Me, e)
                End If
                ' Set on a normal end as well, so Connected turns False whenever DoWork is done.
                _BrokenConn = True
            Catch excp As Net.Sockets.SocketException
                _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: broken connection by SOCKET-Exception: " & KsSvrHelpers.ExceptMsgToLineFormat(excp.Message))
                ' Not more then once!
                If _Params.GenFireTraceEvents > 0 Then
                    Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: broken connection by SOCKET-Exception: " & excp.Message, 1)
                    RaiseEvent TraceEvent(Me, e)
                End If
                ' Make TCP connection "unhelpfull" at client and server:
                TcpClose(_StopSend)
                ' Kept for LastException and HasLastExcpt.
                _LastExcpt = excp
                _BrokenConn = True
            Catch excp As Exception
                _Logger.AddTraceEntryHTTP(AdrStr & "2W-Connection: broken connection by Exception: " & KsSvrHelpers.ExceptMsgToLineFormat(excp.Message))
                ' Not more then once!
                If _Params.GenFireTraceEvents > 0 Then
                    Dim e As New KsSvrConnEventArgs(_RemAdressEP & " 2W-Connection: broken connection by Exception: " & excp.Message, 1)
                    RaiseEvent TraceEvent(Me, e)
                End If
                ' Make TCP connection "unhelpfull" at client and server:
                TcpClose(_StopSend)
                ' Kept for LastException and HasLastExcpt.
                _LastExcpt = excp
                _BrokenConn = True
            End Try

            ' Runs after the normal path and both failure paths, so ConnClosed is reported once
            ' per DoWork.
            Try
                _StoppedAt = Now
                If Not _TotalValues Is Nothing Then _TotalValues.ConnClosed()
            Catch excp As Exception
            End Try
            _Logger.AddTraceEntry(AdrStr & "2W-Connection finished at: " & _StoppedAt.ToString("dd/MM/yy HH:mm:ss.fff"))
        End Sub

        ''' <summary>
        ''' Property to set try to stop sending loop
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property StopWork As Boolean
            Get
                Return _StopSend
            End Get
            Set(value As Boolean)
                _StopSend = value
            End Set
        End Property

        ''' <summary>
        ''' Retrys to stop the working thread (Have a look at 'IsStopped' to success when RETURNING from function-call!)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub [Stop]()
            ' Waits at most about 50 ms in 5 ms steps and may return while the thread is still
            ' running; check IsCompleted afterwards.
            Dim t1 As Date = Now
            If Not IsCompleted Then
                StopWork = True
                Do
                    System.Threading.Thread.Sleep(5)
                Loop While Not (Now.Subtract(t1).TotalMilliseconds > 50 Or IsCompleted)
            End If
        End Sub

        ''' <summary>
        ''' Returns TRUE if connection is still established
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>For use by Terminalservers (or virutal server ...)</remarks>
        Friend ReadOnly Property Connected As Boolean
            Get
                ' False once the socket object is cleared, the connection is marked broken or the
                ' work thread has completed; any exception also yields False.
                Try
                    If _TcpClient Is Nothing Then
                        Return False
                    Else
                        Return Not (BrokenConn Or IsCompleted)
                    End If
                Catch excp As Exception
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Starts the disconnect of the TCP connection
        ''' </summary>
        ''' <param name="ImmediateClose"></param>
        ''' <remarks></remarks>
        Private Sub TcpClose(ImmediateClose As Boolean)
            If Not _TcpClient Is Nothing Then
                Dim TheRemEP As String
                Try
                    ' RemoteEndPoint can throw once the socket is closed or disposed; the address
                    ' stored at construction is used for the log line instead.
                    TheRemEP = "[" & _TcpClient.Client.RemoteEndPoint.ToString & "]: "
                Catch excp As Exception
                    TheRemEP = "[not available form socket, set to """ & _RemAdressEP & """]: "
                End Try
                ' Trenne Verbindung "ordentlich" Wenn nötig sofort abschießen!
                Try
                    ' Each close step sits in its own Try, with the next step in Finally. A
                    ' failure in Shutdown, Close or Disconnect never skips the remaining steps,
                    ' and _TcpClient always ends as Nothing.
                    _TcpClient.Client.Shutdown(Net.Sockets.SocketShutdown.Both)
                Catch excp As Exception
                Finally
                    Try
                        ' TcpHard-Disconnect
                        Dim Secs As Integer = 0
                        ' Delays of 1 to 60 ms, and any close with ImmediateClose True, skip the
                        ' wait. Otherwise the thread blocks for the full delay in 20 ms steps
                        ' after Shutdown. Linger is then set to the delay in whole seconds plus
                        ' one: 2500 ms waits about 2500 ms and lingers 3 seconds. This replaces
                        ' the linger set when DoWork started.
                        If _CloseDelayTime > 60 And ImmediateClose = False Then
                            Dim So As Date = Now
                            Do
                                Threading.Thread.Sleep(20)
                            Loop While Now.Subtract(So).TotalMilliseconds <= _CloseDelayTime
                            Secs = _CloseDelayTime \ 1000 + 1
                            If Secs = 0 Then Secs = 1
                            _TcpClient.Client.LingerState = New Net.Sockets.LingerOption(True, Secs)
                            _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & TheRemEP & "Delayed closing with " & Secs.ToString & " seconds")
                        Else
                            _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & TheRemEP & "Immediate closing")
                        End If
                        _TcpClient.Client.Close()
                    Catch excp As Exception
                    Finally
                        Try
                            _TcpClient.Client.Disconnect(False)
                        Catch excp As Exception
                        Finally
                            Try
                                _TcpClient.Close()
                            Catch excp As Exception
                            Finally
                                _TcpClient = Nothing
                                _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & TheRemEP & "Disconnected and closed (ok)")
                            End Try
                        End Try
                    End Try
                End Try
                Try
                    _TcpClient = Nothing ' Zum Schluß Tcp-Obj freigeben
                    _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & TheRemEP & "leave (1) (ok)")
                Catch excp As Exception
                End Try
            Else
                _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: [no connection] leave (2) (ok)")
            End If
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' disposedValue makes repeated Dispose calls do nothing.
            If Not disposedValue Then
                If disposing Then
                    ' free other state (managed objects).
                    If Not IsCompleted Then MyBase.Stop()
                    ' ImmediateClose is True, so disposing never waits the close delay. The base
                    ' thread is stopped first if it is still running.
                    TcpClose(True)
                End If

                ' free your own state (unmanaged objects).
                ' set large fields to null.
                If Not IsCompleted Then MyBase.Stop()
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private disposedValue As Boolean = False ' To detect redundant calls

        ''' <summary>
        ''' It determines of which type a command at the H2w-Protocol is
        ''' </summary>
        ''' <param name="Req"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetH2wCmdOfReq(Req As KsHttpRequest) As String
            Dim CmdFound As String = String.Empty
            Try
                Dim redo As Boolean = True
            Catch excp As Exception
            End Try
            Return CmdFound
        End Function

    End Class

End Namespace
