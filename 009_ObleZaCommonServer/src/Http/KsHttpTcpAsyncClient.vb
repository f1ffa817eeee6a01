' Sends queued HTTP requests from a worker thread over a TCP connection, optionally wrapped in
' TLS, and collects each reply into a response object. SendRequest stores a copy of the request,
' and DoWork picks it up. DoWork reconnects when the endpoint changes and writes the request in
' 1024-byte chunks. It then feeds each chunk it reads to the response until the response reports
' completion, invalid data or connection close, or until no data arrives within the response
' timeout. Results appear in ChannelState, RespDataState and LastResponse.
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports ObleZa.Common.Server.Http

Namespace Http

''' <summary>
''' Http-Client, to send Request-Object
''' </summary>
Friend Class KsHttpTcpAsyncClient
    Inherits ObleZa.Common.Server.KsSvrThreadWrapperBase
#Region " Members"
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
    ''' <summary>
    ''' _ClassState follows each step of DoWork and is also written by CloseConn, so it can read
    ''' ConnectionClosed right after a finished request whose connection was not kept alive.
    ''' </summary>
    Private _ClassState As ObleZa.Common.Server.KsHttpClntChannelStates = ObleZa.Common.Server.KsHttpClntChannelStates.Initialized
    ''' <summary>
    ''' _RespState changes only twice per request: it is set to ReceivedDataNotValid when the
    ''' request is picked up, and it is copied from _ClassState once the exchange ends. It therefore
    ''' keeps the last result even after CloseConn changes _ClassState.
    ''' </summary>
    Private _RespState As ObleZa.Common.Server.KsHttpClntChannelStates = ObleZa.Common.Server.KsHttpClntChannelStates.Initialized
    ''' <summary>
    ''' Progress events are raised only while the matching flag is True; otherwise FireProgEvent
    ''' returns at once.
    ''' </summary>
    Private _FireRecProg As Boolean = False
    Private _FireSendProg As Boolean = False
    ''' <summary>
    ''' Set by Stop(StopTime) and checked by the outer worker loop and by the send and receive
    ''' loops, so a stop takes effect between chunks.
    ''' </summary>
    Private _StopWork As Boolean
    Private _MyConnID As String = String.Empty
    Private _ConnKeepAlive As Boolean = True
    ''' <summary>
    ''' Running totals over the lifetime of the object; unlike the progress data, they are not reset
    ''' per request.
    ''' </summary>
    Private _BytesSend, _BytesRec As Long
    ''' <summary>
    ''' Time of the last connect, chunk written or chunk read; the receive loop times out when this
    ''' is older than _ResponseTimeOut seconds.
    ''' </summary>
    Private _LastActionTime As Date
    Private _Adress As String = String.Empty
    Private _Port As Integer
    ''' <summary>
    ''' Endpoint of the current connection, compared with each new request's endpoint to decide
    ''' whether to reconnect.
    ''' </summary>
    Private _EndPointString As String = String.Empty

    Private _tcpChannel As System.Net.Sockets.TcpClient
    ''' <summary>
    ''' Seconds without received data before a response counts as timed out; RespTimeOut keeps it
    ''' between 5 and 300.
    ''' </summary>
    Private _ResponseTimeOut As Integer = 30
    ''' <summary>
    ''' Milliseconds the worker sleeps after each pass of its loop; LoopSleep keeps it between 0 and
    ''' 500.
    ''' </summary>
    Private _LoopSleepTime As Integer = 10
    Private _CloseConn As Boolean

    ''' <summary>
    ''' Pending request: Nothing means the worker is idle and SendRequest may store a new one.
    ''' </summary>
    Private _Request As ObleZa.Common.Server.Http.KsHttpRequest
    Private _Response As ObleZa.Common.Server.Http.KsHttpResponse
    Private _SndPrg As TmxProgressData
    Private _RecPrg As TmxProgressData
    Private _UseSSL As Boolean = False
    ''' <summary>
    ''' TLS stream of the current connection, created on the first SSL request and dropped by
    ''' CloseConn, so the next connection performs a fresh handshake.
    ''' </summary>
    Private _SslStream As System.Net.Security.SslStream

#End Region
#Region " Events"
    Friend Event DataReceived As ObleZa.Common.Server.KsDexClntIncomeDataEventHandler
    ''' <summary>
    ''' Raised on the worker thread when the receive loop gives up after the response timeout.
    ''' </summary>
    Friend Event TimeOutEvent As ObleZa.Common.Server.KsDexClntTimeOutEventHandler
    ''' <summary>
    ''' Raised from FireProgEvent on the worker thread, with counts scaled to fit an Integer.
    ''' </summary>
    Friend Event SendProgress As ObleZa.Common.Server.KsSvrClientProgressEventHandler
    Friend Event ReceiveProgress As ObleZa.Common.Server.KsSvrClientProgressEventHandler
#End Region
#Region " Properties"
    ''' <summary>
    ''' channel-status
    ''' </summary>
    Friend ReadOnly Property ChannelState() As KsHttpClntChannelStates
        Get
            Return _ClassState
        End Get
    End Property

    ''' <summary> 
    '''Gets the connectionstate
    ''' </summary>
    Friend ReadOnly Property TcpConnState() As KsHttpClntChannelStates
        Get
            ' Reports the socket itself, independent of the state machine behind ChannelState; any
            ' exception while querying the client yields xError.
            Try
                If _tcpChannel Is Nothing Then
                    Return KsHttpClntChannelStates.NotAvailable
                ElseIf _tcpChannel.Connected Then
                    Return KsHttpClntChannelStates.Connected
                Else
                    Return KsHttpClntChannelStates.ConnectionClosed
                End If
            Catch ex As Exception
                Return KsHttpClntChannelStates.xError
            End Try
        End Get
    End Property

    ''' <summary>
    ''' ist ein connection-close gewünscht, oder bleibt die connection erhalten
    ''' </summary>
    Friend Property ConnectionKeepAlive() As Boolean
        Get
            Return _ConnKeepAlive
        End Get
        Set(ByVal value As Boolean)
            _ConnKeepAlive = value
        End Set
    End Property

    ''' <summary>
    ''' gets the las response-object
    ''' </summary>
    Friend ReadOnly Property LastResponse() As KsHttpResponse
        Get
            ' Returns the result of MyClone rather than the field, which DoWork replaces at the
            ' start of the next request; before the first exchange the result is Nothing.
            If _Response IsNot Nothing Then
                Return _Response.MyClone()
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' dataReceived
    ''' </summary>
    Friend ReadOnly Property RespDataState() As KsHttpClntChannelStates
        Get
            Return _RespState
        End Get
    End Property

    ''' <summary>
    ''' response-timeout set
    ''' </summary>
    Friend Property RespTimeOut() As Integer
        Get
            Return _ResponseTimeOut
        End Get
        Set(ByVal Value As Integer)
            ' Clamps the value to 5..300 seconds: for example, 2 becomes 5 and 600 becomes 300.
            If Value < 5 Then
                _ResponseTimeOut = 5
            ElseIf Value > 300 Then
                _ResponseTimeOut = 300
            Else
                _ResponseTimeOut = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets the send-progress
    ''' </summary>
    Friend ReadOnly Property SendProg() As TmxProgressData
        Get
            Return _SndPrg
        End Get
    End Property

    ''' <summary>
    ''' gets the receive-progress
    ''' </summary>
    Friend ReadOnly Property RecPrg() As TmxProgressData
        Get
            Return _RecPrg
        End Get
    End Property

    ''' <summary>
    '''  when use SSL xUseSSL = True
    ''' </summary>
    Friend Property UseSSL() As Boolean
        Get
            Return _UseSSL
        End Get
        Set(ByVal value As Boolean)
            _UseSSL = value
        End Set
    End Property

#End Region
#Region " Public functions"
    'Stellt eine Request an diesen Remote-Server
    Friend Function SendRequest(ByVal Req As ObleZa.Common.Server.Http.KsHttpRequest) As Boolean

        ' Only one request can be pending: a second call before DoWork has finished the first
        ' returns False, and that request is not stored.
        If _Request IsNot Nothing Then Return False
        ' DoWork works on the object returned by MyClone, not on Req itself.
        _Request = Req.MyClone()

        Return True

    End Function

#End Region
#Region " Private function"
    'Wartezeit zwischen den Schleifendurchläufen (0 bis 500)
    Private Property LoopSleep() As Integer
        Get
            Return _LoopSleepTime
        End Get
        Set(ByVal Value As Integer)
            ' Example: -5 becomes 0 (no pause between passes) and 1000 becomes 500.
            If Value < 0 Then
                _LoopSleepTime = 0
            ElseIf Value > 500 Then
                _LoopSleepTime = 500
            Else
                _LoopSleepTime = Value
            End If
        End Set
    End Property

    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal ConnID As String)
        MyBase.New(ThreadName, ThreadLogFileName)

        _MyConnID = ConnID
        ' Set through the property so the default passes the same clamp as caller-supplied sleep
        ' times.
        Me.LoopSleep = 10

    End Sub

    'Darf der LoopSleep eingsetllt weden, und wieviel
    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal ConnID As String, ByVal LoopSleepTime As Integer)
        MyBase.New(ThreadName, ThreadLogFileName)

        _MyConnID = ConnID
        ' A LoopSleepTime outside 0..500 is clamped by LoopSleep.
        Me.LoopSleep = LoopSleepTime

    End Sub

    'Darf der LoopSleep eingsetllt weden, und wieviel
    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal ConnID As String, ByVal xUseSSL As Boolean)
        MyBase.New(ThreadName, ThreadLogFileName)

        _MyConnID = ConnID
        Me.LoopSleep = 10
        Me.UseSSL = xUseSSL


    End Sub

    'Darf der LoopSleep eingsetllt weden, und wieviel
    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal ConnID As String, ByVal LoopSleepTime As Integer, ByVal xUseSSL As Boolean)
        MyBase.New(ThreadName, ThreadLogFileName)

        _MyConnID = ConnID
        Me.LoopSleep = LoopSleepTime
        Me.UseSSL = xUseSSL


    End Sub

    'Etwas langsamer ist es, die eingehenden Daten von der Klassen-Eigenschaft Response auszuwerten, da
    '    sie aus den ReceiveBytes erst erzeugt werden müssen
    '    Responseheader sind nur für das RequestObjekt von Interesse, daher brauchen wir auch keinen 
    Protected Overrides Sub DoWork()

        Dim RespState As ObleZa.Common.Server.KsMsgReceiveState
        Dim RespMemStream As System.IO.MemoryStream
        Dim RespReceived As Boolean

        Try
            ' Each pass handles at most one request and then sleeps. Because the Try encloses the
            ' whole loop, an exception anywhere below ends the loop for good.
            While Not _StopWork
                'Nur wenn ein Aufruf erfogte
                If _Request IsNot Nothing Then
                    ' Reset per request: the previous response and progress are discarded, and
                    ' RespState starts as incomplete so the receive loop runs at least until the
                    ' first result.
                    _Response = Nothing
                    _RecPrg.Current = 0 : _RecPrg.Total = 0
                    _SndPrg.Current = 0 : _SndPrg.Total = 0
                    RespReceived = False
                    RespState = KsMsgReceiveState.ReceivingMsgIncomplete
                    _RespState = KsHttpClntChannelStates.ReceivedDataNotValid

                    'Connection neu aufbauen, wenn das aktuelle Connection-Ziel nicht dem neuen EndPoint entspricht
                    If Not _EndPointString.Equals(_Request.GetEndPointOfTotReqStr()) Then
                        ' Closing first also drops the TLS stream, so a new endpoint always gets a
                        ' new socket and, with SSL, a new handshake.
                        CloseConn()
                        _EndPointString = _Request.GetEndPointOfTotReqStr()
                        _Adress = _Request.GetServerOfTotReqStr()
                        _Port = _Request.GetPortOfTotReqStr()
                    End If

                    'Wenn die Verbindung noch nicht hergestellt ist, tue es jetzt
                    If _tcpChannel Is Nothing Then
                        _ClassState = KsHttpClntChannelStates.Conntecting
                        ' Connects synchronously; a failure throws and ends DoWork through the
                        ' outer Catch with state xError.
                        _tcpChannel = New System.Net.Sockets.TcpClient(_Adress, _Port)
                        ' Each blocking read waits at most 5000 ms and then fails with an
                        ' IOException, which the receive loop treats as a zero-byte read so that
                        ' the timeout check can run.
                        _tcpChannel.ReceiveTimeout = 5000
                        _LastActionTime = Now()
                        _ClassState = KsHttpClntChannelStates.Connected
                    End If

                    _ClassState = KsHttpClntChannelStates.SendingRequest
                    Dim MyStream As System.Net.Sockets.NetworkStream = _tcpChannel.GetStream()
                    ' The whole request is serialized up front and then read back in 1024-byte
                    ' chunks.
                    Dim MemStream As New System.IO.MemoryStream(_Request.ToTransportData())
                    Dim ssl As System.Net.Security.SslStream = Nothing

                    Dim Buffer(1023) As Byte
                    Dim NumBytesRead As Integer = 0
                    Dim NumBytesWritten As Long = 0

                    If Not _UseSSL Then
                        ' The loop ends on the first short read. Example: 2500 bytes go out as
                        ' 1024, 1024 and 452; exactly 2048 bytes go out as 1024, 1024 and a final
                        ' zero-length write.
                        Do
                            NumBytesRead = MemStream.Read(Buffer, 0, Buffer.Length)
                            _SndPrg.Total = MemStream.Length
                            _SndPrg.Current += NumBytesRead

                            MyStream.Write(Buffer, 0, NumBytesRead)
                            _BytesSend += NumBytesRead
                            NumBytesWritten += NumBytesRead
                            FireProgEvent(NumBytesWritten, MemStream.Length, True, Nothing)
                            _LastActionTime = Now()


                        Loop Until (NumBytesRead < Buffer.Length) Or _StopWork

                        MemStream.Close()
                    Else
                        ' An SslStream wraps the network stream once per connection and is reused
                        ' for kept-alive requests. _Adress is
                        ' the host name used when the server certificate is checked in
                        ' ValidateSslServerCert.
                        ssl = _SslStream
                        If ssl Is Nothing Then
                            ssl = New SslStream(MyStream, False, AddressOf ValidateSslServerCert)
                            ' A failed handshake or a certificate rejected by
                            ' ValidateSslServerCert throws here, ending DoWork with xError.
                            ssl.AuthenticateAsClient(_Adress)
                            _SslStream = ssl
                        End If

                        Do
                            NumBytesRead = MemStream.Read(Buffer, 0, Buffer.Length)
                            _SndPrg.Total = MemStream.Length
                            _SndPrg.Current += NumBytesRead

                            ssl.Write(Buffer, 0, NumBytesRead)
                            _BytesSend += NumBytesRead
                            NumBytesWritten += NumBytesRead
                            FireProgEvent(NumBytesWritten, MemStream.Length, True, Nothing)
                            _LastActionTime = Now()


                        Loop Until (NumBytesRead < Buffer.Length) Or _StopWork
                        MemStream.Close()

                        'Flush der temporären Puffer um sicherzustelelen, dass alle Informationen an
                        'diegrundlegende Datenflusses gesendet werden
                        'Zusätzlich den Quell- und Zielpuffer leeren. 
                        ssl.Flush()
                    End If                    'Nun auf die Response warten
                    ' _LastActionTime restarts here, so the response timeout counts from the end
                    ' of sending.
                    _ClassState = KsHttpClntChannelStates.WaitForResponse
                    _LastActionTime = Now()
                    Dim ReadBuffer(1023) As Byte
                    Dim AnzLesen As Integer = 0
                    Dim BytesRestToRec As Long = 0
                    Dim BytesMsgRec As Long = 0

                    ' The new response object parses the bytes, while RespMemStream keeps a raw
                    ' copy of the same bytes.
                    _Response = New KsHttpResponse
                    RespMemStream = New System.IO.MemoryStream

                    Do

                        _ClassState = KsHttpClntChannelStates.ReceivingResponse

                        'read from the stream
                        Try
                            ' Both paths read the same socket; with SSL the data is decrypted by
                            ' the SslStream set up during sending.
                            If Not _UseSSL Then
                                AnzLesen = MyStream.Read(ReadBuffer, 0, ReadBuffer.Length)
                            Else
                                AnzLesen = ssl.Read(ReadBuffer, 0, ReadBuffer.Length)
                            End If
                        Catch ioe As IOException
                            AnzLesen = 0
                        Catch ex As Exception
                            Throw ex
                        End Try

                        If AnzLesen > 0 Then
                            RespMemStream.Write(ReadBuffer, 0, AnzLesen)
                            _BytesRec += AnzLesen : BytesMsgRec += AnzLesen
                            ' BytesRestToRec stays at or below zero, collecting the bytes read so
                            ' far as a negative total, until the response first reports an
                            ' incomplete message. Abs then makes it positive, and from then on it
                            ' no longer changes.
                            If BytesRestToRec <= 0 Then BytesRestToRec = BytesRestToRec - AnzLesen
                            ' The response judges the message from the chunk, which is passed as
                            ' Base64 text; the state it returns is what ends the loop.
                            RespState = _Response.AddReceivedData(Convert.ToBase64String(ReadBuffer, 0, AnzLesen))

                            If RespState = KsMsgReceiveState.ReceivingMsgIncomplete Then
                                ' Example: a first read of 1024 bytes leaves -1024, and Abs turns
                                ' this into 1024. The progress total becomes 1024 plus
                                ' ContentLength, and later reads leave the now positive value
                                ' unchanged.
                                BytesRestToRec = System.Math.Abs(BytesRestToRec)
                                FireProgEvent(BytesMsgRec, _Response.ContentLength + BytesRestToRec, False, Nothing)

                                'Hier werden auch Bytes'en eingetragen, die zu einem n"achsten Response gehören.'
                                'Folglich können diese nicht dem aktuellen Response zugerechnet werden und auch nicht mehr
                                'aufgeholt werden. Dieser Umstand wird durch versuchsweise Speicherung in einer Memory-Var.
                                'berücksichtigt, und dei überschießenden Bytes hier gleich mit gespeichert, Darum auch das abs().
                                _RecPrg.Total = System.Math.Abs(BytesRestToRec) + (_Response.ContentLength)
                                _RecPrg.Current += AnzLesen
                            Else
                                ' When the first chunk already completes the message, the total is
                                ' just the bytes read, for example 1024 for a single 1024-byte
                                ' read.
                                _RecPrg.Total = System.Math.Abs(BytesRestToRec)
                                _RecPrg.Current += AnzLesen

                            End If
                            _LastActionTime = Now()
                        Else
                            ' Nothing was read, so the loop pauses briefly before polling again.
                            MyBase.ThreadSleep(1)
                        End If
                        Dim jetzt As Date
                        jetzt = Now()

                        'Make a timeout
                        If jetzt.Subtract(_LastActionTime).TotalSeconds > _ResponseTimeOut Then
                            _ClassState = KsHttpClntChannelStates.ReceivingTimeOut
                            Exit Do
                        End If
                    Loop While Not (_StopWork Or RespState = KsMsgReceiveState.ReceivedDataNotValid Or RespState = KsMsgReceiveState.ReceivedCompletly Or RespState = KsMsgReceiveState.ReceivedConnClose)

                    If _ClassState = KsHttpClntChannelStates.ReceivingTimeOut Then
                        ' CloseConn sets ConnectionClosed, so ReceivingTimeOut is written again
                        ' afterwards to keep the timeout visible.
                        CloseConn()
                        _ClassState = KsHttpClntChannelStates.ReceivingTimeOut
                        RaiseEvent TimeOutEvent(Me, New EventArgs)
                    Else
                        Select Case RespState
                            ' A close by the server that ends the message counts as a complete
                            ' response.
                            Case KsMsgReceiveState.ReceivedCompletly, KsMsgReceiveState.ReceivedConnClose
                                _ClassState = KsHttpClntChannelStates.ReceivingComplete
                            Case KsMsgReceiveState.ReceivedDataNotValid
                                _ClassState = KsHttpClntChannelStates.ReceivedDataNotValid
                            Case Else
                                _ClassState = KsHttpClntChannelStates.ReceivedDataNotValid
                        End Select
                    End If
                    _RespState = _ClassState

                    ' The connection stays open only if both the request and the response ask for
                    ' keep-alive. It is closed when either does not.
                    If Not (_Request.KeepAlive AndAlso _Response.KeepAlive) Then CloseConn()

                    ' Clearing the slot lets SendRequest accept the next request.
                    _Request = Nothing
                End If

                ' A sleep time of 0 makes the loop poll without pausing.
                If _LoopSleepTime > 0 Then MyBase.ThreadSleep(_LoopSleepTime)
            End While
            ' On a normal exit after a stop, the connection is closed here.
            CloseConn()

        Catch ex As Exception
            Try
                CloseConn()
            Catch
            End Try
            ' After any exception the loop is over, and ChannelState reports xError.
            _ClassState = KsHttpClntChannelStates.xError
        End Try

    End Sub

    ''' <summary>
    ''' Delegates straight to the base stop without setting _StopWork.
    ''' </summary>
    Public Overrides Sub [Stop]()

        MyBase.Stop()

    End Sub

    Public Overloads Sub [Stop](ByVal StopTime As Integer)

        ' Values below 1 become 2 seconds. The method spins until the worker reports completion or
        ' the time has passed, then falls back to the base Stop.
        If StopTime < 1 Then StopTime = 2
        Dim startTime As Date = Now
        ' The worker checks this flag between chunks and at the top of its loop, so it can finish
        ' and close the connection itself.
        _StopWork = True
        Dim jetzt As Date

        Do
            jetzt = Now()
        Loop Until (jetzt.Subtract(startTime).TotalSeconds > StopTime Or MyBase.IsCompleted)

        If MyBase.IsCompleted = False Then MyBase.Stop()

    End Sub

    Private Sub CloseConn()

        ' With no connection there is nothing to do. Otherwise each close step runs inside a
        ' Finally, so the fields are cleared even if an earlier step throws, while that exception
        ' still reaches the caller.
        If Not _tcpChannel Is Nothing Then
            Try
                _ClassState = KsHttpClntChannelStates.ConnectionClosing
                If Not _tcpChannel Is Nothing Then
                    Try
                        _tcpChannel.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                    Finally
                        Try
                            _tcpChannel.Client.Close()
                        Finally
                            Try
                                _tcpChannel.Close()
                            Finally
                                _ClassState = KsHttpClntChannelStates.ConnectionClosed
                                _tcpChannel = Nothing
                                ' Dropping the TLS stream together with the socket keeps the two
                                ' paired for the next connection.
                                _SslStream = Nothing
                            End Try
                        End Try
                    End Try
                End If
            Finally
            End Try
        End If


    End Sub

    Private Sub FireProgEvent(ByVal Current As Long, ByVal MaxValue As Long, ByVal IsSend As Boolean, ByRef StopWork As Boolean)

        If IsSend Then
            If Not _FireSendProg Then
                StopWork = False
                Exit Sub
            End If
        Else
            If Not _FireRecProg Then
                StopWork = False
                Exit Sub
            End If
        End If

        ' Values larger than Integer.MaxValue are scaled to KB, MB or GB so that CInt cannot
        ' overflow. Example: a MaxValue of 5,000,000,000 gives a KbyteSize of 1024 and a maximum
        ' of 4,882,812 units.
        Dim KbyteSize As Integer = 1

        If MaxValue > Integer.MaxValue Then
            KbyteSize = 1024 * 1
            If MaxValue \ KbyteSize > Integer.MaxValue Then
                KbyteSize = 1024 * 1024 * 1
                If MaxValue \ KbyteSize > Integer.MaxValue Then
                    KbyteSize = 1024 * 1024 * 1024 * 1
                End If
            End If
        End If

        ' Current is divided by the same unit as MaxValue, and KbyteSize is passed along so
        ' handlers can convert back to bytes.
        Dim args As New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.ProgressCount, CInt(Current \ KbyteSize), CInt(MaxValue \ KbyteSize), KbyteSize)

        If IsSend Then
            RaiseEvent SendProgress(Me, args)
        Else
            RaiseEvent ReceiveProgress(Me, args)
        End If

        ' A handler can request an abort through args.Abort, which is returned to the caller
        ' through StopWork.
        StopWork = args.Abort

    End Sub

    Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
        Try

            ' The certificate is accepted only when no policy error was reported; any chain, name
            ' or availability error leads to False, which makes AuthenticateAsClient throw.
            If SslPolErr = System.Net.Security.SslPolicyErrors.None Then Return True

            Dim mStr As String = String.Empty

            ValidateSslServerCert = False
            If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) = System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then mStr &= "RemoteCertChainError" & vbNewLine
            If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) = System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then mStr &= "RemoteCertNameMismatch" & vbNewLine
            If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) = System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then mStr &= "RemoteCertNotAvailable" & vbNewLine : ValidateSslServerCert = False


        Catch ex As Exception
            ' Any exception during the check also rejects the certificate.
            Return False
        End Try


    End Function


#End Region

End Class

End Namespace
