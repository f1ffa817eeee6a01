Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit
Imports ObleZa.Net
Imports ObleZa.Net.Data.Http
Imports ObleZa.Net.Clients.NTP

Namespace P006_Net

    Public Class NetTests

        ''' <summary>
        ''' A small HTTP server on loopback: it reads one request (header and Content-Length body)
        ''' into Received and answers with Answer.
        ''' </summary>
        Private Class LoopbackServer
            Private ReadOnly _Listener As TcpListener
            Private ReadOnly _Thread As Thread
            Public Received As String = String.Empty
            Public ReadOnly Answer As String

            Public Sub New(ByVal Answer As String)
                Me.Answer = Answer
                _Listener = New TcpListener(IPAddress.Loopback, 0)
                _Listener.Start()
                _Thread = New Thread(AddressOf Serve)
                _Thread.IsBackground = True
                _Thread.Start()
            End Sub

            Public ReadOnly Property Port As Integer
                Get
                    Return CType(_Listener.LocalEndpoint, IPEndPoint).Port
                End Get
            End Property

            Private Sub Serve()
                Using Clt As TcpClient = _Listener.AcceptTcpClient()
                    Dim Strm As NetworkStream = Clt.GetStream()
                    Dim Buf(4095) As Byte
                    Dim Txt As New StringBuilder
                    Do
                        Dim n As Integer = Strm.Read(Buf, 0, Buf.Length)
                        If n < 1 Then Exit Do
                        Txt.Append(Encoding.ASCII.GetString(Buf, 0, n))
                        Dim s As String = Txt.ToString
                        Dim hEnd As Integer = s.IndexOf(vbCrLf & vbCrLf)
                        If hEnd > -1 Then
                            Dim m As Match = Regex.Match(s.Substring(0, hEnd), "Content-Length:\s*(\d+)", RegexOptions.IgnoreCase)
                            Dim Need As Integer = If(m.Success, Integer.Parse(m.Groups(1).Value), 0)
                            If s.Length >= hEnd + 4 + Need Then Exit Do
                        End If
                    Loop
                    Received = Txt.ToString
                    Dim Out() As Byte = Encoding.UTF8.GetBytes(Answer)
                    Strm.Write(Out, 0, Out.Length)
                    Strm.Flush()
                    Thread.Sleep(200)
                End Using
                _Listener.Stop()
            End Sub

            Public Sub WaitDone()
                _Thread.Join(5000)
            End Sub
        End Class

        <Fact>
        Public Sub HttpClientPostsRequestAndReadsAnswer()
            Dim Body As String = "{""Result"":""ok"",""Nr"":7}"
            Dim Srv As New LoopbackServer("HTTP/1.1 201 Created" & vbCrLf &
                                          "Content-Type: application/json; charset=utf-8" & vbCrLf &
                                          "Server: LoopTest" & vbCrLf &
                                          "Content-Length: " & Encoding.UTF8.GetByteCount(Body) & vbCrLf &
                                          "Connection: close" & vbCrLf & vbCrLf & Body)

            ' Used as the fleet link uses it (TmxDallavel.SendRequestNew).
            Using Clt As New KsHttpClient2
                Clt.TcpReceiverVers = 1
                Clt.ConnTimeOut = 5000
                Clt.DataTimeOut = 5000
                Clt.RecvTimeOut = 5000
                Clt.SendTimeOut = 5000
                Clt.TcpLoopOkWaitTime = 1
                Clt.TcpLoopWaitTime = 50

                Dim Rqst As New KsHttpRequest
                With Rqst
                    .KeepAlive = True
                    .Method = KsHttpMethods.Post
                    .AddPayLoadAsUTF8("{""Command"":""LogIn""}", True)
                    .ContentType = "application/json; charset=utf-8"
                    .TotalURI = "http://127.0.0.1:" & Srv.Port & "/api/v1"
                End With
                Dim Resp As New KsHttpResponse
                Assert.True(Clt.SendRequest(Rqst, Resp), If(Clt.LastException Is Nothing, "", Clt.LastException.ToString))
                Resp = Clt.Response

                Srv.WaitDone()
                Assert.StartsWith("POST /api/v1 HTTP/1.1" & vbCrLf, Srv.Received)
                Assert.Contains("Content-Length: 19" & vbCrLf, Srv.Received)
                Assert.EndsWith(vbCrLf & vbCrLf & "{""Command"":""LogIn""}", Srv.Received)

                Assert.Equal(201, Resp.StatusCode)
                Assert.Equal("Created", Resp.StatusMsg)
                Assert.Equal("application/json; charset=utf-8", Resp.ContentType)
                Assert.Equal("LoopTest", Resp.HdrServer)
                Assert.False(Resp.KeepAlive)
                Dim Txt As String = String.Empty
                Assert.True(Resp.GetPayloadAsUTF8(Txt))
                Assert.Equal(Body, Txt)
            End Using
        End Sub

        <Fact>
        Public Sub HttpClientFailsWhenNothingListens()
            Dim Free As New TcpListener(IPAddress.Loopback, 0)
            Free.Start()
            Dim Port As Integer = CType(Free.LocalEndpoint, IPEndPoint).Port
            Free.Stop()
            Using Clt As New KsHttpClient2
                Clt.ConnTimeOut = 2000
                Dim Rqst As New KsHttpRequest
                Rqst.Method = KsHttpMethods.Get
                Rqst.TotalURI = "http://127.0.0.1:" & Port & "/"
                Dim Resp As KsHttpResponse = Nothing
                Assert.False(Clt.SendRequest(Rqst, Resp))
                Assert.True(Clt.HasException)
                Assert.False(Clt.IsServerReachable)
                Assert.Null(Resp)
            End Using
        End Sub

        Private Shared Sub AbortProgress(ByVal Sender As Object, ByRef e As KsHttpChnkPrgsEventArgs)
            e.Abort = True
        End Sub

        <Fact>
        Public Sub HttpClientSendsAgainAfterAbortedRequest()
            Dim Answer As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 2" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "ok"
            Dim Srv1 As New LoopbackServer(Answer)
            Dim Srv2 As New LoopbackServer(Answer)
            Using Clt As New KsHttpClient2
                Clt.FireEvents = True
                Dim Resp As KsHttpResponse = Nothing
                AddHandler Clt.Progress, AddressOf AbortProgress
                Dim Rqst As New KsHttpRequest
                Rqst.Method = KsHttpMethods.Get
                Rqst.TotalURI = "http://127.0.0.1:" & Srv1.Port & "/a"
                Assert.False(Clt.SendRequest(Rqst, Resp))
                Assert.Null(Resp)
                RemoveHandler Clt.Progress, AddressOf AbortProgress

                ' The next request is sent and answered, not skipped.
                Rqst = New KsHttpRequest
                Rqst.Method = KsHttpMethods.Get
                Rqst.TotalURI = "http://127.0.0.1:" & Srv2.Port & "/b"
                Assert.True(Clt.SendRequest(Rqst, Resp))
                Srv2.WaitDone()
                Assert.StartsWith("GET /b HTTP/1.1", Srv2.Received)
                Assert.Equal(200, Resp.StatusCode)
            End Using
        End Sub

        <Fact>
        Public Sub HttpLoggerWritesFailedRequestWithResponseLoggingOff()
            Dim Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "HttpLog" & Guid.NewGuid.ToString("N"))
            Dim Raw() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 404 Not Found" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
            Using Rqst As New KsHttpRequest, Resp As New KsHttpResponse
                Rqst.Method = KsHttpMethods.Get
                Rqst.TotalURI = "http://127.0.0.1/fzg"
                Assert.True(Resp.AddData(Raw, Raw.Length))
                Dim Log As New KsHttpLogger
                Log.DirectoryName = Dir
                Log.LogRequestItemsOnError = 1
                Log.LogResponseItems = False
                Assert.True(Log.WriteResponse(Resp, Rqst, Date.UtcNow))
                Dim Files() As String = IO.Directory.GetFiles(Dir)
                Assert.Single(Files)
                Assert.StartsWith("ERIN - ", IO.File.ReadAllText(Files(0)))
            End Using
            IO.Directory.Delete(Dir, True)
        End Sub

        <Fact>
        Public Sub TcpClientWithoutLoggerRejectsMissingHost()
            Using Clt As New KsTcpClient
                Assert.False(Clt.Start("", 80, False))
            End Using
        End Sub

        <Fact>
        Public Sub ResponseArrivingInPiecesIsParsed()
            Dim Raw() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 404 Not Found" & vbCrLf &
                                                        "content-type: text/plain" & vbCrLf &
                                                        "Content-Length: 10" & vbCrLf &
                                                        "Keep-Alive: timeout=5, max=100" & vbCrLf &
                                                        "Retry-After: 120" & vbCrLf & vbCrLf &
                                                        "0123456789")
            Using Resp As New KsHttpResponse
                ' Header split in the middle of a line, body partly in the header block.
                Dim Cut1 As Integer = 20
                Dim Cut2 As Integer = Raw.Length - 4
                Assert.True(Resp.AddData(Raw.Take(Cut1).ToArray, Cut1))
                Assert.False(Resp.CtrlHeaderReceived)
                Assert.True(Resp.AddData(Raw.Skip(Cut1).Take(Cut2 - Cut1).ToArray, Cut2 - Cut1))
                Assert.True(Resp.CtrlHeaderReceived)
                Assert.False(Resp.DataComplete)
                Assert.True(Resp.AddData(Raw.Skip(Cut2).ToArray, Raw.Length - Cut2))
                Assert.True(Resp.DataComplete)

                Assert.Equal(404, Resp.StatusCode)
                Assert.Equal("Not Found", Resp.StatusMsg)
                Assert.Equal("text/plain", Resp.ContentType)
                Assert.Equal(10L, Resp.ContentLenI64)
                Assert.Equal(5, Resp.KeepAliveTimeout)
                Assert.Equal(100, Resp.KeepAliveMaxRequests)
                Assert.True(Resp.RetryAfterSecsValid)
                Assert.Equal(120, Resp.RetryAfterSecs)
                Dim Txt As String = String.Empty
                Assert.True(Resp.GetPayloadAsAscii(Txt))
                Assert.Equal("0123456789", Txt)
            End Using
        End Sub

        <Fact>
        Public Sub ChunkedResponseIsJoined()
            Dim Raw() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf &
                                                        "Transfer-Encoding: chunked" & vbCrLf & vbCrLf &
                                                        "5" & vbCrLf & "Hello" & vbCrLf &
                                                        "7" & vbCrLf & ", Welt!" & vbCrLf &
                                                        "0" & vbCrLf & vbCrLf)
            Using Resp As New KsHttpResponse
                Assert.True(Resp.AddData(Raw, Raw.Length))
                Assert.True(Resp.DataComplete)
                Assert.True(Resp.HeaderHasChunked)
                Dim Txt As String = String.Empty
                Assert.True(Resp.GetPayloadAsAscii(Txt))
                Assert.Equal("Hello, Welt!", Txt)
            End Using
        End Sub

        <Fact>
        Public Sub RequestIsParsedAndMalformedOneRejected()
            Dim Raw() As Byte = Encoding.ASCII.GetBytes("GET /fzg/list?nr=7&art=Taxi+A HTTP/1.1" & vbCrLf &
                                                        "Host: 127.0.0.1:8080" & vbCrLf & vbCrLf)
            Using Rqst As New KsHttpRequest
                Assert.True(Rqst.AddData(Raw, Raw.Length))
                Assert.True(Rqst.DataComplete)
                Assert.False(Rqst.HasError)
                Assert.Equal(KsHttpMethods.Get, Rqst.Method)
                Assert.Equal("/fzg/list", Rqst.CtrlUri)
                Assert.Equal("nr=7&art=Taxi+A", Rqst.UriParamString)
                Assert.Equal("127.0.0.1:8080", Rqst.Host)
            End Using

            ' A request line without method, URI and protocol is not taken as a header.
            Dim Bad() As Byte = Encoding.ASCII.GetBytes("GARBAGE" & vbCrLf & "Host: x" & vbCrLf & vbCrLf)
            Using Rqst As New KsHttpRequest
                Rqst.AddData(Bad, Bad.Length)
                Assert.True(Rqst.HasError)
                Assert.False(Rqst.DataComplete)
            End Using

            ' A status line without a numeric code does not complete a response either.
            Dim BadResp() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 OK" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
            Using Resp As New KsHttpResponse
                Resp.AddData(BadResp, BadResp.Length)
                Assert.False(Resp.CtrlHeaderReceived)
                Assert.False(Resp.DataComplete)
            End Using
        End Sub

        <Fact>
        Public Sub NtpClientEncodesRequestAndDecodesTimeStamp()
            ' Transmit time stamp: 2024-03-01 12:00:00 UTC plus a half second.
            Dim Expected As New DateTime(2024, 3, 1, 12, 0, 0, 500)
            Dim Secs As Long = CLng((Expected.AddMilliseconds(-500) - New DateTime(1900, 1, 1)).TotalSeconds)
            Dim Request() As Byte = Nothing
            Using Srv As New UdpClient(New IPEndPoint(IPAddress.Loopback, 123))
                Dim Worker As New Thread(Sub()
                                             Dim From As New IPEndPoint(IPAddress.Any, 0)
                                             Request = Srv.Receive(From)
                                             Dim Answer(47) As Byte
                                             Answer(0) = &H1C
                                             For i As Integer = 0 To 3
                                                 Answer(40 + i) = CByte((Secs >> (8 * (3 - i))) And &HFF)
                                             Next
                                             Answer(44) = &H80
                                             Srv.Send(Answer, Answer.Length, From)
                                         End Sub)
                Worker.IsBackground = True
                Worker.Start()

                Dim Ntp As New KsNtpClient
                Ntp.StandardNtpServer = "127.0.0.1"
                Ntp.TimeoutReceive = 5000
                Ntp.TimeCorrection = False
                Dim IsOk As Boolean = False
                Dim Utc As DateTime = Ntp.GetNetworkTimeUTC(IsOk)
                Worker.Join(5000)

                Assert.True(IsOk, If(Ntp.LastException Is Nothing, "", Ntp.LastException.ToString))
                Assert.Equal(48, Request.Length)
                Assert.Equal(&H1B, CInt(Request(0)))
                Assert.True(Request.Skip(1).All(Function(b) b = 0))
                Assert.Equal(Expected, Utc)
            End Using
        End Sub

        <Fact>
        Public Sub NtpClientReportsUnreachableServer()
            Dim Ntp As New KsNtpClient
            Ntp.StandardNtpServer = "127.0.0.1"
            Ntp.TimeoutReceive = 500
            Dim IsOk As Boolean = True
            Ntp.GetNetworkTimeUTC(IsOk)
            Assert.False(IsOk)
            Assert.True(Ntp.HasLastException)
            Assert.Equal(0, Ntp.LastRequestDuration)
        End Sub

        <Fact>
        Public Sub TcpConnectionRefusesPortOutOfRangeInsteadOfReusingOldPort()
            Dim Listener As New TcpListener(IPAddress.Loopback, 0)
            Listener.Start()
            Try
                Using Conn As New KsTcpConnection
                    Assert.True(Conn.Connect("127.0.0.1", CType(Listener.LocalEndpoint, IPEndPoint).Port, False))
                    Conn.Disconnect()
                    Assert.False(Conn.Connect("127.0.0.1", 70000, False))
                    Assert.Equal("Port out of range!", Conn.LastException.Message)
                End Using
            Finally
                Listener.Stop()
            End Try
        End Sub

    End Class

End Namespace
