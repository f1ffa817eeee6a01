Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.DEX2
Imports ObleZa.Common.Server.Security

Namespace P008_Server

    ''' <summary>
    ''' A KsDexServer on a free loopback port, configured with the standard loop worker, the
    ''' standard client worker and a user database written by KsDexStandardUserAdmin.
    ''' </summary>
    Public Class DexServerFixture
        Implements IDisposable

        Public ReadOnly Server As New KsDexServer()
        Public ReadOnly Port As Integer
        Private ReadOnly _Dir As String

        Public Sub New()
            Dim Probe As New TcpListener(IPAddress.Loopback, 0)
            Probe.Start()
            Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
            Probe.Stop()

            _Dir = Path.Combine(Path.GetTempPath(), "P008_" & Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(_Dir)
            Dim UserFile As String = Path.Combine(_Dir, "users.dat")

            Dim Admin As New KsDexStandardUserAdmin()
            Admin.UserDataSource = UserFile
            Dim Usr As IKsDexUserAdmin = Admin.CreateNewUserAdmin()
            Usr.UserID = "fahrer"
            Usr.UserName = "Fahrer Eins"
            Usr.UserPwd = Convert.ToBase64String(KsSvrCrypt.KsSvrMakeKeyS("geheim"))
            Dim Users As New Dictionary(Of String, IKsDexUserAdmin)
            Users.Add(Usr.UserID, Usr)
            Assert.True(Admin.WriteUserData(Users))

            Dim CnfFile As String = Path.Combine(_Dir, "dexserver.cnf")
            File.WriteAllLines(CnfFile, New String() {
                "B=ServerIsBackgroundWork=1",
                "I=ServerLoopInterval=50",
                "S=Main_LocalIP=127.0.0.1",
                "I=Main_LocalPort=" & Port.ToString,
                "S=WorkerObject=standard",
                "S=UserDataBaseFile=" & UserFile,
                "I=MainChnl_SleepTime=5",
                "I=MainChnl_ActionTimeOut=60",
                "I=MainChnl_MaxConnDruation=600",
                "I=MainChnl_ExternWorkerTimeOut=30",
                "I=MainChnl_AsyncMode=2",
                "B=MainChnl_RequiresLoggedInUser=1"})
            Assert.True(Server.StartServer(CnfFile))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Server.StopServer(10)
            Try
                Directory.Delete(_Dir, True)
            Catch ex As Exception
            End Try
        End Sub
    End Class

    Public Class DexLoopbackTests
        Implements IClassFixture(Of DexServerFixture)

        Private ReadOnly _Fx As DexServerFixture

        Public Sub New(Fx As DexServerFixture)
            _Fx = Fx
        End Sub

        ''' <summary>The server opens its listener a moment after StartServer, so a refused connect is retried.</summary>
        Private Function Connect() As KsDexClientSync
            For Attempt As Integer = 1 To 20
                Dim Clt As New KsDexClientSync(10, 15)
                If Clt.ConnectToServer("127.0.0.1", _Fx.Port) Then Return Clt
                Clt.Dispose()
                Threading.Thread.Sleep(250)
            Next
            Throw New Xunit.Sdk.XunitException("no DEX connection to the server")
        End Function

        <Fact>
        Public Sub Client_LogsIn_SendsEcho_AndReadsAnswer()
            Using Clt As KsDexClientSync = Connect()
                Assert.True(Clt.UserLogIn("fahrer", "geheim"), "login: " & Clt.LastRetCode & " " & Clt.LastRetMessage)

                Dim Req As New KsDexRequest
                Req.Command = DexCommands.DCMD_Echo
                Req.UserID = "fahrer"
                Req.DataType = "ddt_req"
                Req.DataUnicode = "Schicht 4711 – Grüße"
                Assert.True(Clt.SendData(Req), "send: " & Clt.LastRetCode & " " & Clt.LastRetMessage)

                Dim Resp As KsDexResponse = Clt.LastResponse
                Assert.Equal(1, Resp.ReturnCode)
                Assert.Equal("OK", Resp.ReturnMessage)
                Assert.Equal(Req.RequestID, Resp.RequestID)
                Assert.Equal(DexDataTypes.DDT_Request, Resp.DataType)
                ' The standard worker echoes the whole request in its transfer form.
                Dim Echo As New KsDexRequest
                Assert.True(Echo.FromTransferString(Resp.DataIso8859))
                Assert.Equal(DexCommands.DCMD_Echo, Echo.Command)
                Assert.Equal("Schicht 4711 – Grüße", Echo.DataUnicode)
            End Using
        End Sub

        <Fact>
        Public Sub Login_WithWrongPassword_IsRefused()
            Using Clt As KsDexClientSync = Connect()
                Assert.False(Clt.UserLogIn("fahrer", "falsch"))
                Assert.NotEqual(1, Clt.LastRetCode)
                Assert.True(Clt.LastRetCode > 0, "the server answered: " & Clt.LastRetCode & " " & Clt.LastRetMessage)
            End Using
        End Sub

        <Fact>
        Public Sub UnknownCommand_IsAnsweredWithBadRequest()
            Using Clt As KsDexClientSync = Connect()
                Assert.True(Clt.UserLogIn("fahrer", "geheim"))
                Dim Req As New KsDexRequest With {.Command = "tmx_unknown", .UserID = "fahrer"}
                Assert.False(Clt.SendData(Req))
                Assert.Equal(400, Clt.LastRetCode)
            End Using
        End Sub

    End Class

    Public Class DexMessageTests

        <Fact>
        Public Sub Dx2Request_EncodesAndDecodes()
            Dim Req As New KsDx2Request
            Req.TaskID = "T-17"
            Req.UserId = "fahrer@firma"
            Req.ContentDataType = "TmxShift"
            Req.ContentData = "Zeile 1" & vbCrLf & "Zeile 2 §"
            Req.DataPosStart = 0UL
            Req.DataPosEnd = 17UL
            Req.DataComplete = True
            Dim Wire As String = String.Empty
            Assert.True(Req.ToSendData(Wire))

            ' The receiver gets the text in two reads.
            Dim Got As New KsDx2Request
            Assert.True(Got.AddReceivedData(Wire.Substring(0, 20)))
            Assert.False(Got.IsComplete)
            Assert.True(Got.AddReceivedData(Wire.Substring(20)))
            Assert.True(Got.IsComplete)
            Assert.Equal("T-17", Got.TaskID)
            Assert.Equal("fahrer@firma", Got.UserId)
            Assert.Equal("TmxShift", Got.ContentDataType)
            Assert.Equal(Req.ContentData, Got.ContentData)
            Assert.Equal(17UL, Got.DataPosEnd)
            Assert.True(Got.DataComplete)
            Assert.False(Got.IsCrypted)
        End Sub

        <Fact>
        Public Sub Dx2Response_IsRefusedByRequestReceiver()
            Dim Resp As New KsDx2Response With {.Status = 200, .StatusMsg = "OK"}
            Dim Wire As String = String.Empty
            Assert.True(Resp.ToSendData(Wire))
            Dim Got As New KsDx2Request
            Assert.False(Got.AddReceivedData(Wire))
            Assert.True(Got.FormatErr)
        End Sub

        <Fact>
        Public Sub DexResponse_ArrivesInPieces_AndReportsItsStates()
            Dim Resp As New KsDexResponse With {.RequestID = "R1", .ReturnCode = 204, .ReturnMessage = "Zeile: eins" & vbCrLf & "zwei"}
            Resp.DataBinary = New Byte() {0, 1, 2, 250}
            Dim Wire As String = Text.Encoding.GetEncoding(1252).GetString(Resp.ToTransportData)
            Dim HdrEnd As Integer = Wire.IndexOf(vbCrLf & vbCrLf)

            Dim Got As New KsDexResponse
            Assert.Equal(KsMsgReceiveState.Receiving, Got.AddReceivedData(Wire.Substring(0, 10)))
            Assert.Equal(KsMsgReceiveState.ReadyHeader, Got.AddReceivedData(Wire.Substring(10, HdrEnd + 4 - 10)))
            Assert.Equal(KsMsgReceiveState.Ready, Got.AddReceivedData(Wire.Substring(HdrEnd + 4)))
            Assert.Equal("R1", Got.RequestID)
            Assert.Equal(204, Got.ReturnCode)
            Assert.Equal(Resp.ReturnMessage, Got.ReturnMessage)
            Assert.Equal(New Byte() {0, 1, 2, 250}, Got.DataBinary)

            ' A response is no request.
            Assert.Equal(KsMsgReceiveState.Exception, New KsDexRequest().AddReceivedData(Wire))
        End Sub

    End Class

    Public Class HttpPeerTests

        <Fact>
        Public Sub TcpClient2_ServerClosesBeforeAnswer_ReturnsFailure()
            Dim Lsn As New TcpListener(IPAddress.Loopback, 0)
            Lsn.Start()
            ' The server reads the request and closes without an answer.
            Threading.Tasks.Task.Run(Sub()
                                         Using Peer As TcpClient = Lsn.AcceptTcpClient()
                                             Peer.GetStream().Read(New Byte(4095) {}, 0, 4096)
                                         End Using
                                         Lsn.Stop()
                                     End Sub)
            Dim Clt As New Http.KsHttpTcpClient2(5000, 5000)
            Dim Resp As Http.KsHttpResponse = Nothing
            Dim Url As String = "http://127.0.0.1:" & CType(Lsn.LocalEndpoint, IPEndPoint).Port & "/schicht"
            Dim Sending = Threading.Tasks.Task.Run(Function() Clt.SendRequest(Url, Resp))
            Dim Done As Boolean = Sending.Wait(10000)
            Clt.StopWork = True
            Assert.True(Done, "SendRequest did not return after the server closed")
            Assert.False(Sending.Result)
            Assert.Equal(-102, Clt.ReturnCode)
        End Sub

        <Fact>
        Public Sub HttpResponse_KeepsAHeaderSetByField()
            Dim Resp As New Http.KsHttpResponse
            Resp.Headers(Http.KsHttpHeaderFields.XKeyHeader) = "Zentrale"
            Assert.Equal("Zentrale", Resp.Headers(Http.KsHttpHeaderFields.XKeyHeader))
        End Sub

        <Fact>
        Public Sub Http2wConn_AnswersACompleteRequest()
            Dim Lsn As New TcpListener(IPAddress.Loopback, 0)
            Lsn.Start()
            Using Clt As New TcpClient("127.0.0.1", CType(Lsn.LocalEndpoint, IPEndPoint).Port)
                Dim Params As New KsSvrConnParams With {.GenActionTimeOut = 10, .GenMaxConnDuration = 10}
                Dim Conn As New Http2w.KsHttp2wConn(Params, Lsn.AcceptTcpClient(), New Dictionary(Of String, Http2w.KsHttp2wConn), Nothing, Nothing, "", False)
                Lsn.Stop()
                Dim Strm As NetworkStream = Clt.GetStream()
                Strm.ReadTimeout = 5000
                Dim Req As Byte() = Text.Encoding.ASCII.GetBytes("GET /KsHttp2w/PING/ HTTP/1.1" & vbCrLf & "Host: a" & vbCrLf & vbCrLf)
                Strm.Write(Req, 0, Req.Length)
                Dim Buf(4095) As Byte
                Dim Got As Integer = Strm.Read(Buf, 0, Buf.Length)
                Conn.Stop()
                Assert.StartsWith("HTTP/1.1 200", Text.Encoding.ASCII.GetString(Buf, 0, Got))
            End Using
        End Sub

        <Fact>
        Public Sub ProxyWorker_TaskAbortLost_IsSentAgain()
            Dim Lsn As New TcpListener(IPAddress.Loopback, 0)
            Lsn.Start()
            Dim ReadRequest = Function(Strm As NetworkStream) As String
                                  Dim Req As New Http.KsHttpRequest, Buf(4095) As Byte, Got As Integer
                                  Do
                                      Got = Strm.Read(Buf, 0, Buf.Length)
                                  Loop Until Got = 0 OrElse Req.AddReceivedData(Convert.ToBase64String(Buf, 0, Got)) = KsMsgReceiveState.Ready
                                  Return Req.URI
                              End Function
            ' The server opens the DEX-2 session, then reads the TaskAbort and closes without an answer.
            Dim Srv = Threading.Tasks.Task.Run(Function()
                                                   Using Peer As TcpClient = Lsn.AcceptTcpClient()
                                                       ReadRequest(Peer.GetStream())
                                                       Dim Wire As String = String.Empty
                                                       Dim Dx As New KsDx2Response With {.Status = 200, .StatusMsg = "OK"}
                                                       Dx.ToSendData(Wire)
                                                       Dim Ans As Byte() = New Http.KsHttpResponse With {.ContentUTF8 = Wire}.ToTransportData()
                                                       Peer.GetStream().Write(Ans, 0, Ans.Length)
                                                       Lsn.Stop()
                                                       Return ReadRequest(Peer.GetStream())
                                                   End Using
                                               End Function)
            Dim Wrk As New Http.KsDex2SvrPrxyCltStdWorker("w1", "http://127.0.0.1:" & CType(Lsn.LocalEndpoint, IPEndPoint).Port, "", "")
            Dim Task As New KsDx2TaskObjProxy(300, "t1") With {.SentToServer = True, .SendAbortRqstToServer = True}
            Wrk.TaskObjectProxy = Task
            Wrk.HasExtraThread = False
            Assert.True(Wrk.StartWork())
            Assert.True(Srv.Wait(10000))
            Assert.EndsWith("/DEX2/TaskAbort", Srv.Result)
            Assert.True(Task.SendAbortRqstToServer)
            Assert.False(Task.AbortSentToServer)
        End Sub

    End Class

End Namespace
