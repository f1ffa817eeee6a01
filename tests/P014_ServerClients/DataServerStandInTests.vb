Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit
Imports Weltenor.Common
Imports Weltenor.Server.Clients

Namespace P014_ServerClients

    ''' <summary>The gateway's own calls, as the client's gateway (019, QuavitoGateWayAccess) inherits them.</summary>
    Public Class StandInGateway
        Inherits TmxGatewayAccessBaseClass
        Public Sub New(ByVal Conn As TmxDbSvrConn)
            MyBase.New(Conn)
        End Sub
    End Class

    ''' <summary>
    ''' IxnoRio's DEX connection against the data-server stand-in (stubs/DataServer), started on a free loopback
    ''' port with a data folder written here, logging in as frmLogIn does.
    ''' </summary>
    Public Class DataServerStandInTests
        Implements IDisposable

        Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "P014ds_" & Guid.NewGuid.ToString("N"))
        Private ReadOnly _Port As Integer
        Private ReadOnly _Server As Process

        Public Sub New()
            Directory.CreateDirectory(_Dir)
            Dim Hsh As String = New TmxDbSvrConn().GenPwdHsh("geheim")
            File.WriteAllText(Path.Combine(_Dir, "users.txt"), "Firma1|fahrer|" & Hsh & "|7" & vbCrLf)
            File.WriteAllText(Path.Combine(_Dir, "rights.txt"), "Firma1|fahrer|FtClt\1.0\Drv\Account" & vbCrLf)
            File.WriteAllText(Path.Combine(_Dir, "servers.txt"), "TDB;|127.0.0.1|1||dex|DataServer|")

            Dim Probe As New TcpListener(IPAddress.Loopback, 0)
            Probe.Start()
            _Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
            Probe.Stop()

            Dim D As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do While D IsNot Nothing AndAlso Not File.Exists(Path.Combine(D.FullName, "stubs", "DataServer", "DataServer.vbproj"))
                D = D.Parent
            Loop
            Assert.True(D IsNot Nothing, "stubs/DataServer not found")
            Dim Exe As String = Path.Combine(D.FullName, "stubs", "DataServer", "bin", "Debug", "DataServer.exe")
            Dim Args As String = """" & _Dir & """ --port " & _Port.ToString
            Dim Psi As ProcessStartInfo = If(Type.GetType("Mono.Runtime") IsNot Nothing,
                New ProcessStartInfo("mono", """" & Exe & """ " & Args), New ProcessStartInfo(Exe, Args))
            Psi.UseShellExecute = False
            Psi.RedirectStandardOutput = True
            _Server = Process.Start(Psi)
            Dim Until As Date = Date.Now.AddSeconds(20)
            Do
                Try
                    Using C As New TcpClient("127.0.0.1", _Port)
                    End Using
                    Exit Do
                Catch ex As SocketException
                    If Date.Now > Until OrElse _Server.HasExited Then Throw New Exception("stand-in did not start")
                    Thread.Sleep(100)
                End Try
            Loop
        End Sub

        Private Function NewConn() As TmxDbSvrConn
            ' As frmLogIn sets it up (without the settings file).
            Return New TmxDbSvrConn With {.RemoteIP = "127.0.0.1", .RemPort = _Port, .WaitForReadyTime = 5, .WaitForRespTime = 10, .ConnectionRetryIntervall = 5}
        End Function

        <Fact>
        Public Sub LogIn_ThenTheGatewaysFirstCalls_AreAnsweredForTheUser()
            Using Conn As TmxDbSvrConn = NewConn()
                Assert.True(Conn.UserLogIn("fahrer", "Firma1", "geheim"))
                Assert.True(Conn.UserLogedIn)
                Assert.True(Conn.IsReadyForData)

                Dim Gtw As New StandInGateway(Conn)
                Assert.True(Gtw.GetOK(True))
                Dim SvrTime As DateTime
                Assert.True(Gtw.GetServerTime(SvrTime))
                Assert.True(Math.Abs(SvrTime.Subtract(Now).TotalMinutes) < 1)
                Conn.Disconnect()
            End Using
        End Sub

        <Fact>
        Public Sub LogIn_WithWrongPassword_IsRefusedWithThePasswordError()
            Using Conn As TmxDbSvrConn = NewConn()
                Assert.False(Conn.UserLogIn("fahrer", "Firma1", "falsch"))
                Assert.False(Conn.UserLogedIn)
                Assert.Equal("gwerror", Conn.ResultDataType.ToLower)
                ' frmLogIn reads the error from ResultData as it is and puts the focus on the password for 1009.
                Assert.Equal(1009, New TmxCommonRetCode(Conn.ResultData).StatusCode)
                Conn.Disconnect()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If Not _Server.HasExited Then _Server.Kill()
                _Server.WaitForExit(5000)
            Catch
            End Try
            Try
                Directory.Delete(_Dir, True)
            Catch
            End Try
        End Sub

    End Class

End Namespace
