' Serves one accepted TCP connection of the DEX2 protocol, optionally over TLS, in a polling loop
' run by DoWork. The constructor stores the socket, parameters and loggers and can start the work
' at once. DoWork then registers the connection in a shared dictionary keyed by remote endpoint
' and waits for bytes. It feeds them to a KsDx2BaseReceiver until a message is complete,
' dispatches on the message type and writes the serialized KsDx2Response back. The loop ends on a
' close request, a failed open, an idle timeout or an exception, after which TcpClose shuts the
' socket down, optionally delayed, and the counters and stream recorder are finalized.
' _LastActionTime, _StopSend and _ConnOpened carry state from one loop pass to the next.
Imports System.Net.Sockets
Imports System.Text
Imports System.Linq
Imports System.Threading
Imports System.Security.Cryptography.X509Certificates

Namespace DEX2

    ''' <summary>
    ''' Each instance owns one TcpClient and inserts itself into the dictionary passed to the
    ''' constructor, keyed by the remote endpoint string.
    ''' </summary>
    Public Class KsDx2Connection
        Inherits KsSvrThreadWrapperBase
        Implements IDisposable

        ''' <summary>
        ''' Set when the peer sends CloseConn or an OpenConn payload can't be decoded; it ends both
        ''' the receive loops and the main loop, and DoWork passes it to TcpClose as the
        ''' immediate-close flag.
        ''' </summary>
        Private _StopSend As Boolean = False
        Private _TcpClient As System.Net.Sockets.TcpClient
        Private _LastExcpt As Exception
        Private _BytesSent, _BytesRec As Long
        Private _Worker As IKsDx2Worker
        Private _RemAdressEP As String = String.Empty
        ''' <summary>
        ''' Set to True whenever DoWork ends, normally or by exception, and also on a close request
        ''' or a failed open.
        ''' </summary>
        Private _BrokenConn As Boolean
        ''' <summary>
        ''' Time of the last received byte, or of construction; the idle timeout in both receive
        ''' loops and in the main loop is measured from it in seconds against GenActionTimeOut.
        ''' </summary>
        Private _LastActionTime As Date
        Private _ServerType As String = GblValues.ServerVersDX2
        Private _InitializedAt As DateTime = Now
        ''' <summary>
        ''' Holds a fixed early default until DoWork finishes and stores the real stop time.
        ''' </summary>
        Private _StoppedAt As DateTime = New DateTime(1900, 1, 1)
        ''' <summary>
        ''' Always created; its Dx2 logger is taken from the constructor's LogFiles, which may be
        ''' Nothing.
        ''' </summary>
        Private _Logger As New ObleZa.Common.Server.KsTcpSvrCommLogWrapper
        Private _LogMachine As ObleZa.Common.Server.IKsDx2Logger
        Private _Params As KsSvrConnParams
        ''' <summary>
        ''' Shared with other connections and locked while this instance adds itself; because keys
        ''' are endpoint strings, an existing key makes Add throw and triggers the retry in DoWork.
        ''' </summary>
        Private _ChannelDict As Dictionary(Of String, KsDx2Connection)
        Private _IsConnMax As Boolean = False
        ''' <summary>
        ''' Becomes True only after a successfully decoded OpenConn; Dx2Alive answers 420 until then
        ''' and 201 afterwards.
        ''' </summary>
        Private _ConnOpened As Boolean = False
        ''' <summary>
        ''' A certificate here switches DoWork to the TLS path and changes the log prefix.
        ''' </summary>
        Private _X509Cert As X509Certificate2 = Nothing
        ''' <summary>
        ''' Only read to log a warning when no certificate is set.
        ''' </summary>
        Private _UseSSL As Boolean = False
        ''' <summary>
        ''' Optional traffic counters; every update is skipped while this is Nothing.
        ''' </summary>
        Private _TotalValues As KsTcpTotalValues
        ''' <summary>
        ''' Close delay in milliseconds, kept within 0 to 30000 by ConnCloseDelayTime.
        ''' </summary>
        Private _CloseDelayTime As Integer = 0
        ''' <summary>
        ''' Optional recorder of raw incoming and outgoing bytes, created only when the
        ''' constructor's StreamerUse is True.
        ''' </summary>
        Private _ConnStreamer As KsStreamlogger = Nothing
        ''' <summary>
        ''' User ID from the last successful OpenConn that carried one; cleared when DoWork ends.
        ''' </summary>
        Private _ConnUserID As String = String.Empty

        ''' <summary>
        ''' The remote endpoint string is read from the client socket for both the base name and
        ''' _RemAdressEP, so Client must still have a remote endpoint here. Worker must not be
        ''' Nothing when LogFiles is given, because the logger is handed to it.
        ''' </summary>
        Public Sub New(ByVal StartImmediade As Boolean, ByVal ConnParams As ObleZa.Common.Server.KsSvrConnParams, ByVal Client As System.Net.Sockets.TcpClient, ByVal Connections As Dictionary(Of String, KsDx2Connection), ByVal LogFiles As IKsDx2Logger, ByVal Worker As IKsDx2Worker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, ByVal CloseDelayTime As Integer, ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)
            MyBase.New(True, "DEX2@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            _TcpClient = Client
            _Worker = Worker
            _Params = ConnParams

            If Not LogFiles Is Nothing Then
                _Worker.Logger = LogFiles
                _LogMachine = LogFiles
            End If

            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax

            _Logger.LoggerDx2 = LogFiles

            _LastActionTime = Now
            ' Assigned through the property so that its clamping applies.
            Me.ConnCloseDelayTime = CloseDelayTime

            If StreamerUse Then
                _ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)
            End If

            ' Start is called last, after every field DoWork reads has been set.
            If StartImmediade Then
                Start(True)
            End If

        End Sub

#Region " Class definitions & atributes"

        ''' <summary>
        ''' Clamps instead of rejecting, so -1 becomes 0 and 45000 becomes 30000; TcpClose compares
        ''' the value to elapsed milliseconds, and DoWork rounds it to whole seconds for the linger
        ''' option.
        ''' </summary>
        Public Property ConnCloseDelayTime As Integer
            Get
                Return _CloseDelayTime
            End Get
            Set(value As Integer)
                If value < 0 Then
                    _CloseDelayTime = 0
                ElseIf value > 30000 Then
                    _CloseDelayTime = 30000
                Else
                    _CloseDelayTime = value
                End If
            End Set
        End Property

        Public ReadOnly Property RemAdressEP As String

            Get
                ' Concatenating with String.Empty yields an empty string instead of Nothing if the
                ' field were ever Nothing.
                Return String.Empty & _RemAdressEP
            End Get

        End Property

        ''' <summary>
        ''' Has to be set before DoWork runs, because DoWork checks it at the start and again on
        ''' each received message to choose between the plain stream and TLS.
        ''' </summary>
        Public WriteOnly Property X509Cert As System.Security.Cryptography.X509Certificates.X509Certificate2
            Set(value As System.Security.Cryptography.X509Certificates.X509Certificate2)
                _X509Cert = value
            End Set
        End Property

        Public ReadOnly Property ConnUserID As String
            Get
                ' Empty until an OpenConn carries a user ID, and empty again after DoWork ends.
                Return _ConnUserID
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Runs the whole life of the connection: setup, registration, the request and response
        ''' loop, closing and final bookkeeping. Any exception inside the outer Try ends the
        ''' connection through TcpClose. The recorder, stop time and totals are handled after the
        ''' Try on every path through it.
        ''' </summary>
        Protected Overrides Sub DoWork()
            Dim DbgS As String = String.Empty
            Dim enc As New ASCIIEncoding()
            ' A 1024-byte receive buffer reused for every read; only its filled part is copied
            ' into the receiver.
            Dim readBuff(1023) As Byte
            Dim bytesRead As Integer = 0
            Dim exitmainloop As Boolean
            Dim doReceive As Boolean
            Dim ReqCollector As KsDx2BaseReceiver
            Dim netStream As System.Net.Sockets.NetworkStream
            Dim DxComm As KsDx2DataTransmissionBase
            Dim DxRespBase As KsDx2Response
            Dim sslStream As System.Net.Security.SslStream
            Dim PerfMsr As KsTcpSvrMessureClass
            Dim DataToSend As System.IO.MemoryStream
            Dim SktLI As System.Net.Sockets.LingerOption
            Dim Dly As Integer
            Dim StreamFileName As String

            Try

                ' The prefix differs for plain and certificate connections and starts every later
                ' trace entry of this connection.
                If _X509Cert Is Nothing Then
                    DbgS = String.Concat("[EPnrm-> ", _RemAdressEP, "] ")
                    If _UseSSL Then
                        _Logger.AddTraceEntryHTTP(String.Concat(DbgS, "PROBLEM: No certificate even it's needed!"))
                    End If
                Else
                    DbgS = String.Concat("[EPssl-> ", _RemAdressEP, "] ")
                End If

                _Logger.AddTraceEntryHTTP(String.Concat(DbgS, "Connection: Start work "))

                ' Linger is enabled only for a positive delay. Milliseconds are rounded to the
                ' nearest second with a floor of 1: 1400 gives 1, 1600 gives 2, and 200 gives 0,
                ' which is raised to 1.
                If _CloseDelayTime > 0 Then
                    Dly = Fix((_CloseDelayTime + 500) \ 1000)
                    If Dly < 1 Then Dly = 1
                    SktLI = New LingerOption(True, Dly)
                    _TcpClient.LingerState = SktLI
                End If

                ' GenActionTimeOut is in seconds, so 30 sets 30000 ms; a plain-stream Read that
                ' exceeds it throws, and the outer Catch ends the connection.
                _TcpClient.Client.ReceiveTimeout = _Params.GenActionTimeOut * 1000
                _TcpClient.Client.SendTimeout = _Params.GenActionTimeOut * 1000
                netStream = _TcpClient.GetStream()

                sslStream = Nothing
                DxComm = Nothing
                DxRespBase = Nothing
                exitmainloop = False
                PerfMsr = Nothing

                ' Dots and colons of the endpoint become underscores to form the recording file
                ' name.
                If Not _ConnStreamer Is Nothing Then
                    StreamFileName = _TcpClient.Client.RemoteEndPoint.ToString
                    StreamFileName = StreamFileName.Replace(".", "_")
                    StreamFileName = StreamFileName.Replace(":", "_")

                    _ConnStreamer.FileName = StreamFileName
                    _ConnStreamer.Open()
                End If

                ' Add throws if the key is already present, and it is retried up to 10 times with
                ' a short sleep in between. Success sets RevCount to -1. Ten failures leave it at
                ' 0 and throw, which the outer Catch turns into a closed connection. The lock
                ' stays held through the sleeps, so other users of the dictionary wait.
                SyncLock _ChannelDict
                    Dim RevCount As Integer = 10

                    Do
                        Try
                            _ChannelDict.Add(Me.RemAdressEP, Me)
                            RevCount = -1
                        Catch ex As Exception
                            RevCount -= 1
                            Me.ThreadSleep(3)
                        End Try
                    Loop While RevCount > 0

                    If RevCount = 0 Then
                        Throw New ApplicationException("Connection couldn't add to collection. Stop working")
                    End If

                End SyncLock

                ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
                ' Wait for any incoming data
                ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------

                Dim DataOutStream As New System.IO.MemoryStream
                Dim securitryErr As String


                doReceive = False
                ReqCollector = Nothing

                ' Polls instead of blocking: each pass handles at most one message if bytes are
                ' waiting, then checks the idle timeout and sleeps GenSleepTime.
                Do While Not _StopSend And Not exitmainloop

                    ' Receive new Data
                    ' ------------------------------

                    If _TcpClient.Available > 0 Then

                        ' A fresh timing measurement and receiver are made for each message, so no
                        ' partial data carries over to the next one.
                        PerfMsr = New KsTcpSvrMessureClass("KsHttpConnection.DoWork.HandleRequest", True)

                        ReqCollector = New KsDx2BaseReceiver

                        If _X509Cert Is Nothing Then

                            ' *--------------------- without SSL - starts here

                            Do
                                ' Reads until the receiver reports a complete message or a format
                                ' error, or until _StopSend or the idle timeout since the last
                                ' byte. A zero-byte read only sleeps, so the loop then ends only
                                ' through those other conditions.
                                bytesRead = netStream.Read(readBuff, 0, readBuff.Length)
                                If Not _ConnStreamer Is Nothing Then
                                    _ConnStreamer.InpAppendData(readBuff, bytesRead)
                                End If

                                If bytesRead > 0 Then
                                    _BytesRec += bytesRead
                                    _LastActionTime = Now
                                    ' Take copies only the bytes read this time, since the shared
                                    ' buffer still holds older bytes beyond that count.
                                    ReqCollector.AddReceivedData(readBuff.Take(bytesRead).ToArray())
                                    If Not _TotalValues Is Nothing Then
                                        _TotalValues.ReceivedBytes(bytesRead)
                                    End If
                                Else
                                    Me.ThreadSleep(1)
                                End If

                            Loop While Not (_StopSend Or ReqCollector.IsComplete Or ReqCollector.FormatErr Or doReceive Or _
                                            Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)

                            If doReceive Then
                                Me._Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Exit mainloop detected"))
                                exitmainloop = True
                                Exit Do
                            End If

                            ' *--------------------- without SSL - ends here

                        Else

                            ' *--------------------- with SSL - starts here

                            If sslStream Is Nothing Then


                                Try
                                    ' The TLS session is negotiated once, when the first bytes
                                    ' arrive, and the same SslStream serves every later message.
                                    ' The server presents _X509Cert, asks for no client
                                    ' certificate, accepts TLS 1.0 to 1.2 and checks revocation.
                                    sslStream = New System.Net.Security.SslStream(netStream, False)
                                    sslStream.AuthenticateAsServer(_X509Cert, False, System.Security.Authentication.SslProtocols.Tls12 Or System.Security.Authentication.SslProtocols.Tls11 Or System.Security.Authentication.SslProtocols.Tls, True)
                                    _Logger.AddTraceEntry(String.Concat("KsDx2Connection.DoWork: ", DbgS, "SSL-Stream initalized"))

                                Catch ex As System.Exception
                                    Dim ErrMsg As String
                                    ' A failed handshake marks the receiver as errored, discards
                                    ' the stream and sets exitmainloop, so the main loop stops
                                    ' after this pass.
                                    exitmainloop = True
                                    ErrMsg = String.Concat("KsDx2Connection.DoWork: SslException ""Init SSL-Conn"": [", ex.GetType.ToString, "] ", KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                                    If Not ex.InnerException Is Nothing Then
                                        ErrMsg = String.Concat(ErrMsg, " // ", KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message))
                                    End If
                                    _Logger.AddTraficEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, ErrMsg))
                                    ReqCollector.ErrorFlag = True
                                    Try
                                        sslStream.Close()
                                    Catch ex2 As Exception

                                    End Try
                                    Try
                                        sslStream.Dispose()
                                    Catch ex2 As Exception

                                    End Try
                                    sslStream = Nothing
                                End Try

                            End If

                            ' Skipped right after a failed handshake, which leaves the receiver
                            ' incomplete.
                            If Not sslStream Is Nothing Then

                                Try

                                    Do
                                        ' Same end conditions as the plain loop, but reading
                                        ' decrypted data from the TLS stream.
                                        bytesRead = sslStream.Read(readBuff, 0, readBuff.Length)
                                        If Not _ConnStreamer Is Nothing Then
                                            _ConnStreamer.InpAppendData(readBuff, bytesRead)
                                        End If

                                        If bytesRead > 0 Then
                                            _BytesRec += bytesRead
                                            _LastActionTime = Now
                                            ReqCollector.AddReceivedData(readBuff.Take(bytesRead).ToArray())
                                            If Not _TotalValues Is Nothing Then
                                                _TotalValues.ReceivedBytes(bytesRead)
                                            End If

                                        Else
                                            Me.ThreadSleep(1)
                                        End If

                                    Loop While Not (_StopSend Or ReqCollector.IsComplete Or ReqCollector.FormatErr Or doReceive Or _
                                                    Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)

                                    If doReceive Then
                                        Me._Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Exit mainloop detected [SSL]"))
                                        exitmainloop = True
                                        Exit Do

                                    End If

                                Catch ex As System.Exception
                                    ' A read failure drops the stream but does not set
                                    ' exitmainloop; if more bytes arrive later, a new SslStream is
                                    ' created and the handshake runs again on the same socket.
                                    Dim ErrMsg As String
                                    ErrMsg = String.Concat("SslException - ""Data receive"": ", MakeExceptTree(ex))
                                    If Not ex.InnerException Is Nothing Then
                                        ErrMsg = String.Concat(ErrMsg, " // ", KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message))
                                    End If
                                    _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, ErrMsg))
                                    ReqCollector.ErrorFlag = True

                                    Try
                                        sslStream.Close()
                                    Catch ex2 As Exception

                                    End Try

                                    Try
                                        sslStream.Dispose()
                                    Catch ex2 As Exception

                                    End Try

                                    sslStream = Nothing
                                End Try

                                If doReceive Then
                                    _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "WILL CLOSE after watchdog-answer"))
                                    Exit Do
                                End If
                            End If
                        End If

                        PerfMsr.AddMessureStep("Receive data")

                        ' Once _StopSend is set, no response is built or sent for this message.
                        If Not _StopSend Then

                            With ReqCollector

                                ' Dispatch happens only on a complete, well-formed message; the
                                ' chosen branch decides DxRespBase, which is serialized below.
                                If Not .FormatErr And .IsComplete Then

                                    Select Case ReqCollector.ReceivedDx2Type
                                        Case "OpenConn"
                                            DxRespBase = New KsDx2Response
                                            Dim OpenConnObj As New KsDx2ConnOpen

                                            ' The decoder is reached through the base type. A
                                            ' False result means the OpenConn payload couldn't be
                                            ' parsed, so the connection is marked to stop, though
                                            ' the response created here is still serialized and
                                            ' sent.
                                            If DirectCast(OpenConnObj, KsDx2DataTransmissionBase).AddReceivedData(ReqCollector.ReceivedData) Then
                                                ' An empty user ID keeps any earlier one.
                                                If Not String.IsNullOrEmpty(OpenConnObj.UserID) Then
                                                    _ConnUserID = OpenConnObj.UserID
                                                End If

                                                With DxRespBase
                                                    .Status = 200
                                                    .StatusMsg = KsDx2Helpers.GetDx2StatusMsg(.Status)
                                                End With
                                                _ConnOpened = True
                                            Else
                                                _Logger.AddTraceEntryDx2("KsDx2Connection.DoWork: Can't decode ""OpenConnection""-data")
                                                _ConnOpened = False
                                                exitmainloop = True
                                                _BrokenConn = True
                                                _StopSend = True
                                            End If

                                        ' Builds no new response and stops both loops; TcpClose
                                        ' then receives _StopSend as True and skips the close
                                        ' delay.
                                        Case "CloseConn"
                                            _ConnOpened = False
                                            exitmainloop = True
                                            _BrokenConn = True
                                            _StopSend = True

                                        Case "Dx2Alive"
                                            DxRespBase = New KsDx2Response
                                            With DxRespBase
                                                If _ConnOpened = False Then
                                                    .Status = 420
                                                Else
                                                    .Status = 201
                                                End If

                                                .StatusMsg = KsDx2Helpers.GetDx2StatusMsg(.Status)
                                            End With

                                        ' The poll, request, abort and state branches use the
                                        ' helpers below, each of which returns a response with no
                                        ' status set.
                                        Case "Dx2DataPoll"
                                            DxRespBase = PollData()

                                        ' A response arriving from the peer is answered with
                                        ' status 421.
                                        Case "Dx2Resp"
                                            DxRespBase = New KsDx2Response
                                            With DxRespBase
                                                .Status = 421
                                                .StatusMsg = KsDx2Helpers.GetDx2StatusMsg(.Status)
                                            End With

                                        Case "Dx2Rqst"
                                            Dim ReqObj As New KsDx2Request
                                            DxRespBase = HandleRequest()

                                        Case "Dx2TasKAbort"
                                            DxRespBase = TaskAbort()

                                        Case "Dx2TaskStates"
                                            DxRespBase = TaskStates()

                                    End Select

                                Else
                                    ' An incomplete message, such as one cut off by the idle
                                    ' timeout, gets a response with no status set; only a format
                                    ' error sets 410.
                                    DxRespBase = New KsDx2Response

                                    If .FormatErr Then
                                        With DxRespBase
                                            .Status = 410
                                            .StatusMsg = KsDx2Helpers.GetDx2StatusMsg(.Status)
                                        End With
                                    End If
                                End If
                            End With

                            ' ToSendData serializes the response into this stream; a False result
                            ' skips sending and logs the failure.
                            DataToSend = New System.IO.MemoryStream

                            If DirectCast(DxRespBase, KsDx2DataTransmissionBase).ToSendData(DataToSend) Then

                                ' The TLS stream is used whenever it exists, otherwise the plain
                                ' network stream.
                                If Not sslStream Is Nothing Then

                                    If sslStream.CanWrite Then
                                        ' Sends in 128 KiB chunks and stops after the first chunk
                                        ' shorter than the buffer, so 300000 bytes go out as
                                        ' 131072, 131072 and 37856. A length that is an exact
                                        ' multiple ends with one zero-length write.
                                        Dim writeBuff(131071) As Byte
                                        Dim BuffusedSize As Integer
                                        Dim tStart As DateTime

                                        Do
                                            BuffusedSize = DataToSend.Read(writeBuff, 0, writeBuff.Length)

                                            tStart = Now
                                            ' Each chunk write is retried every 20 ms; once a
                                            ' failure comes more than 1000 ms after that chunk's
                                            ' first attempt, the exception is rethrown and the
                                            ' outer Catch closes the connection.
                                            Do
                                                Try
                                                    sslStream.Write(writeBuff, 0, BuffusedSize)
                                                    sslStream.Flush()
                                                    If Not _ConnStreamer Is Nothing Then
                                                        _ConnStreamer.OutAppendData(writeBuff, BuffusedSize)
                                                    End If

                                                    Exit Do
                                                Catch ex As Exception

                                                    If Now.Subtract(tStart).TotalMilliseconds > 1000 Then
                                                        Throw ex
                                                    Else
                                                        Me.ThreadSleep(20)
                                                    End If
                                                End Try
                                            Loop

                                            If BuffusedSize < writeBuff.Length Then
                                                Exit Do
                                            End If
                                        Loop

                                        sslStream.Flush()
                                        ' Counts the whole serialized length, not the sum of the
                                        ' chunk writes.
                                        _BytesSent += DataToSend.Length
                                        If Not _TotalValues Is Nothing Then
                                            _TotalValues.SentBytes(DataToSend.Length)
                                        End If

                                    Else
                                        securitryErr = String.Concat("Connection: SSL-CON. BROKEN! (Can Write = False)")
                                        _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, securitryErr))
                                    End If

                                Else

                                    ' Same chunking and 1000 ms retry as the TLS branch, but on
                                    ' the plain stream.
                                    If Not netStream Is Nothing Then
                                        Dim writeBuff(131071) As Byte
                                        Dim BuffusedSize As Integer
                                        Dim tStart As DateTime

                                        If netStream.CanWrite Then

                                            Do
                                                BuffusedSize = DataToSend.Read(writeBuff, 0, writeBuff.Length)

                                                tStart = Now
                                                Do
                                                    Try
                                                        netStream.Write(writeBuff, 0, BuffusedSize)
                                                        netStream.Flush()
                                                        If Not _ConnStreamer Is Nothing Then
                                                            _ConnStreamer.OutAppendData(writeBuff, BuffusedSize)
                                                        End If

                                                        Exit Do
                                                    Catch ex As Exception

                                                        If Now.Subtract(tStart).TotalMilliseconds > 1000 Then
                                                            Throw ex
                                                        Else
                                                            Me.ThreadSleep(20)
                                                        End If
                                                    End Try
                                                Loop

                                                If BuffusedSize < writeBuff.Length Then
                                                    Exit Do
                                                End If
                                            Loop

                                            netStream.Flush()
                                            _BytesSent += DataToSend.Length
                                            If Not _TotalValues Is Nothing Then
                                                _TotalValues.SentBytes(DataToSend.Length)
                                            End If

                                        Else
                                            securitryErr = String.Concat("Connection: BROKEN! (Can Write = False)")
                                            _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, securitryErr))

                                        End If
                                    Else
                                        _Logger.AddTraceEntryDx2("KsDx2Connection.DoWork: NO SSL- OR NW-STREAM FOUND!!!")
                                    End If
                                End If
                            Else
                                _Logger.AddTraceEntryDx2("KsDx2Connection.DoWork: Generate responsedata for send FAILED!")
                            End If
                        End If

                        ' The measurement covers receiving, dispatching and sending this message.
                        PerfMsr.Stop()
                        _Logger.AddTimeEntry(PerfMsr)

                    End If

                    ' Checked on every pass, including passes with no data, so a silent peer is
                    ' dropped once GenActionTimeOut seconds have passed since its last byte.
                    If Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut Then
                        Me._Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: Action-Timeout (", CInt(Now.Subtract(_LastActionTime).TotalSeconds).ToString, " sec.)"))
                        Exit Do
                    End If

                    Me.ThreadSleep(_Params.GenSleepTime)

                Loop

                ' After a peer close or a failed open (_StopSend True), the socket is closed
                ' immediately; after an idle timeout or a failed handshake, the configured close
                ' delay applies.
                _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: Try disconnect normaly"))
                TcpClose(_StopSend)

                ' Only the stream that was in use is disposed: the TLS stream when it exists,
                ' otherwise the plain stream.
                If sslStream Is Nothing Then
                    Try
                        netStream.Dispose()
                    Finally
                        netStream = Nothing
                    End Try
                    Me._Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: Stream closed normaly"))
                Else
                    Try
                        sslStream.Dispose()
                    Finally
                        sslStream = Nothing
                    End Try
                    Me._Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: SSL-Stream closed normaly"))
                End If

                _TcpClient = Nothing
                Me._Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: normaly DISCONNECTED"))
                ' Set on a normal exit as well, so it marks any finished connection.
                _BrokenConn = True

            Catch ex_sock As System.Net.Sockets.SocketException
                ' Socket errors and all other exceptions are handled alike: the socket is closed
                ' without delay only if _StopSend was already set, and the exception is kept in
                ' _LastExcpt.
                _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: broken connection by SOCKET-Exception: ", KsSvrHelpers.ExceptMsgToLineFormat(ex_sock.Message)))
                TcpClose(_StopSend)
                _LastExcpt = ex_sock
                _BrokenConn = True

            Catch ex As System.Exception
                _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection: broken connection by Exception: ", KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)))
                TcpClose(_StopSend)
                _LastExcpt = ex
                _BrokenConn = True
            End Try

            ' Runs after every path through the Try above, so the recording file is closed whether
            ' the connection ended normally or by exception.
            If Not _ConnStreamer Is Nothing Then
                _ConnStreamer.Close()
                _ConnStreamer.Dispose()
                _ConnStreamer = Nothing
            End If

            ' Errors in the final bookkeeping are swallowed so that the closing log entry is still
            ' written.
            Try
                _ConnUserID = String.Empty
                _StoppedAt = Now
                If Not _TotalValues Is Nothing Then
                    _TotalValues.ConnClosed()
                End If
            Catch ex As Exception

            End Try

            _Logger.AddTraceEntryDx2(String.Concat("KsDx2Connection.DoWork: ", DbgS, "Connection finished at: ", Me._StoppedAt.ToString("dd/MM/yy HH:mm:ss.fff")))

        End Sub

        ''' <summary>
        ''' Closes the socket step by step, swallowing errors at each step so that the later steps
        ''' and the reset of _TcpClient still run. With ImmediateClose False and a delay over 60 ms,
        ''' it waits the delay before shutdown, sets linger and waits again after shutdown, so 2500
        ''' ms gives two waits of about 2.5 s and a 3 s linger. A second call finds _TcpClient
        ''' Nothing and only logs.
        ''' </summary>
        Private Sub TcpClose(ByVal ImmediateClose As Boolean)

            If Not _TcpClient Is Nothing Then

                Dim FullEp As String

                Try
                    ' The socket may already be closed, in which case the endpoint cached at
                    ' construction is shown.
                    FullEp = String.Concat("[", _TcpClient.Client.RemoteEndPoint.ToString, "]: ")
                Catch ex As Exception
                    FullEp = String.Concat("[not available form socket, set to """, _RemAdressEP, """]: ")
                End Try

                Try
                    Dim DlySec As Integer = 0

                    If _CloseDelayTime > 60 And Not ImmediateClose Then
                        Dim dStart As DateTime = Now
                        ' Waits in 20 ms steps until more than _CloseDelayTime ms have passed.
                        Do
                            Thread.Sleep(20)
                        Loop While Now.Subtract(dStart).TotalMilliseconds <= _CloseDelayTime
                        ' Integer division plus one, so 2500 ms gives 3 seconds and 500 ms gives
                        ' 1.
                        DlySec = _CloseDelayTime \ 1000 + 1
                        If DlySec = 0 Then DlySec = 1
                        _TcpClient.Client.LingerState = New System.Net.Sockets.LingerOption(True, DlySec)
                        _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "Delayed closing with ", DlySec.ToString, " seconds"))
                    Else
                        _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "Immediate closing"))
                    End If

                    Try
                        ' Shutdown ends both directions before Close; a failure is only logged, so
                        ' Close is still attempted.
                        _TcpClient.Client.Shutdown(SocketShutdown.Both)
                        _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "Connection shutdown successful"))
                        If _CloseDelayTime > 60 And Not ImmediateClose Then
                            Dim dStart As DateTime = Now
                            Do
                                Thread.Sleep(20)
                            Loop While Now.Subtract(dStart).TotalMilliseconds <= _CloseDelayTime
                        End If
                    Catch ex_s As Exception
                        _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "Shutdown failed: [", ex_s.GetType.Name, "] -> ", KsSvrHelpers.ExceptMsgToLineFormat(ex_s.Message)))
                    End Try

                    ' If this throws, the Finally below still disconnects and releases the
                    ' TcpClient; errors from those calls on an already closed socket are
                    ' swallowed.
                    _TcpClient.Client.Close()
                    _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "Connection close successful"))

                Catch ex As Exception

                Finally

                    Try
                        _TcpClient.Client.Disconnect(False)
                    Catch ex2 As Exception

                    Finally
                        Try
                            _TcpClient.Close()
                        Catch ex3 As Exception

                        Finally
                            _TcpClient = Nothing
                            _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "Disconnected and closed (ok)"))
                        End Try
                    End Try
                End Try

                Try
                    _TcpClient = Nothing
                    _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: ", FullEp, "leave (1) (ok)"))
                Catch ex As Exception

                End Try
            Else
                _Logger.AddTraceEntryHTTP(String.Concat("KsDx2Connection.TcpClose: [no connection] leave (2) (ok)"))
            End If
        End Sub

        ''' <summary>
        ''' Builds a one-line chain of type and message for an exception and for each inner
        ''' exception, joined with " // ". An IOException wrapping a SocketException yields two
        ''' bracketed entries. Any error while building returns an empty string.
        ''' </summary>
        Private Function MakeExceptTree(Excpt As Exception) As String
            Try
                Dim tmpt As String = String.Concat("[", Excpt.GetType.ToString, "]->", KsSvrHelpers.ExceptMsgToLineFormat(Excpt.Message))
                If Not Excpt.InnerException Is Nothing Then
                    tmpt = String.Concat(tmpt, " // ", MakeExceptTree(Excpt.InnerException))
                End If
                Return tmpt
            Catch ex As Exception

                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Returns a new response with nothing assigned; the Dx2DataPoll branch serializes it as it
        ''' is.
        ''' </summary>
        Private Function PollData() As KsDx2Response
            Dim OutObj As New KsDx2Response

            Return OutObj

        End Function

        ''' <summary>
        ''' Like PollData, returns an unset response; it is used for Dx2Rqst.
        ''' </summary>
        Private Function HandleRequest() As KsDx2Response
            Dim OutObj As New KsDx2Response

            Return OutObj


        End Function

        ''' <summary>
        ''' Like PollData, returns an unset response; it is used for Dx2TasKAbort.
        ''' </summary>
        Private Function TaskAbort() As KsDx2Response
            Dim OutObj As New KsDx2Response

            Return OutObj


        End Function

        ''' <summary>
        ''' Like PollData, returns an unset response; it is used for Dx2TaskStates.
        ''' </summary>
        Private Function TaskStates() As KsDx2Response
            Dim OutObj As New KsDx2Response

            Return OutObj


        End Function


#Region " IDisposable Support "

        ''' <summary>
        ''' Only records that Dispose ran; IsDisposed reports it.
        ''' </summary>
        Private disposedValue As Boolean = False        ' To detect redundant calls

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Releases nothing itself; the socket, streams and recording file are closed by DoWork
            ' and TcpClose instead.
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region


#End Region


    End Class

End Namespace
