Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.Security
Imports Weltenor.Common
Imports Weltenor.Common.Tools.Security
Imports Weltenor.Server.Clients

Namespace P014_ServerClients

    ''' <summary>
    ''' The data server's side of the login, as the test plays it: the request must decrypt with
    ''' the key made from the user's password hash, otherwise a gateway error is answered.
    ''' </summary>
    Public Class LoginWorker
        Inherits KsDexSvrClntStandardWorker

        Public Shared Function PwdKey(ByVal Pwd As String) As Byte()
            Dim Hsh As New QuavitoHashCodes
            Hsh.DataToHashUCString = Pwd
            Hsh.ComputeSHA1()
            Return KsSvrCrypt.KsSvrMakeKeyOfData(Convert.FromBase64String(Hsh.HashAsBase64), 32)
        End Function

        Protected Overrides Function ExtendedRequestHandle(ByVal Request As KsDexRequest) As KsDexResponse
            Dim Resp As New KsDexResponse With {.RequestID = Request.RequestID}
            If Request.Command <> "TmxFClt/1.0/User/?/LogIn" Then Return Resp
            Dim Key As Byte() = PwdKey("geheim")
            If Request.UserID = "fahrer@firma" AndAlso KsDexHelpers.DecryptData(Key, Request) Then
                Resp.ReturnCode = 1
                Resp.DataType = "LogIn"
                Resp.DataUTF8 = "willkommen"
                KsDexHelpers.EncryptData(Key, Resp)
            Else
                Dim Err As New TmxCommonRetCode(1001, "Anmeldung abgelehnt", "Benutzer oder Passwort falsch")
                Resp.ReturnCode = 403
                Resp.DataType = Err.DexDataType
                Resp.DataUTF8 = Convert.ToBase64String(Encoding.UTF8.GetBytes(Err.ToString(3)))
            End If
            Return Resp
        End Function
    End Class

    Public Class LoginWorkerFactory
        Implements IKsDexWorkerFactory

        Public Function CreateWorker() As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
            Return New LoginWorker
        End Function
        Public Function CreateWorker(ByRef IsOK As Boolean) As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
            IsOK = True
            Return New LoginWorker
        End Function
        Public Function CreateWorker(ByVal WorkerTypeID As String) As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
            Return New LoginWorker
        End Function
        Public Function CreateWorker(ByVal WorkerTypeID As String, ByRef IsOK As Boolean) As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
            IsOK = True
            Return New LoginWorker
        End Function
    End Class

    ''' <summary>A KsDexServer on a free loopback port whose connections get the LoginWorker.</summary>
    Public Class LoginServerFixture
        Implements IDisposable

        Public ReadOnly Server As New KsDexServer()
        Public ReadOnly Port As Integer
        Private ReadOnly _Dir As String

        Public Sub New()
            Dim Probe As New TcpListener(IPAddress.Loopback, 0)
            Probe.Start()
            Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
            Probe.Stop()

            _Dir = Path.Combine(Path.GetTempPath(), "P014_" & Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(_Dir)
            Dim UserFile As String = Path.Combine(_Dir, "users.dat")
            Dim Admin As New KsDexStandardUserAdmin()
            Admin.UserDataSource = UserFile
            Assert.True(Admin.WriteUserData(New Dictionary(Of String, IKsDexUserAdmin)))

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
                "B=MainChnl_RequiresLoggedInUser=0"})
            Server.MainConnWorkerFactory = New LoginWorkerFactory
            Assert.True(Server.StartServer(CnfFile))

            ' TmxDbSvrConn holds back a second connect for its retry interval, so wait for the listener.
            For Attempt As Integer = 1 To 40
                Try
                    Using Tcp As New TcpClient("127.0.0.1", Port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    System.Threading.Thread.Sleep(250)
                End Try
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Server.StopServer(10)
            Try
                Directory.Delete(_Dir, True)
            Catch ex As Exception
            End Try
        End Sub
    End Class

    Public Class DbSvrConnLoginTests
        Implements IClassFixture(Of LoginServerFixture)

        Private ReadOnly _Fx As LoginServerFixture

        Public Sub New(Fx As LoginServerFixture)
            _Fx = Fx
        End Sub

        Private Function NewConn() As TmxDbSvrConn
            Return New TmxDbSvrConn With {.RemoteIP = "127.0.0.1", .RemPort = _Fx.Port}
        End Function

        <Fact>
        Public Sub UserLogIn_OnLoopbackServer_LogsInAndDecryptsTheAnswer()
            Using Conn As TmxDbSvrConn = NewConn()
                Assert.True(Conn.UserLogIn("fahrer", "firma", "geheim"))
                Assert.True(Conn.UserLogedIn)
                Assert.True(Conn.ConnectionEstablished)
                Assert.Equal("LogIn", Conn.ResultDataType)
                Assert.Equal("willkommen", Encoding.UTF8.GetString(Convert.FromBase64String(Conn.ResultData)))
                Conn.Disconnect()
            End Using
        End Sub

        <Fact>
        Public Sub UserLogIn_WithWrongPassword_IsRefusedWithTheGatewayError()
            Using Conn As TmxDbSvrConn = NewConn()
                Assert.False(Conn.UserLogIn("fahrer", "firma", "falsch"))
                Assert.False(Conn.UserLogedIn)
                Assert.Equal("gwerror", Conn.ResultDataType.ToLower)
                Dim Err As New TmxCommonRetCode(Encoding.UTF8.GetString(Convert.FromBase64String(Conn.ResultData)))
                Assert.Equal(1001, Err.StatusCode)
                Conn.Disconnect()
            End Using
        End Sub

    End Class

End Namespace
