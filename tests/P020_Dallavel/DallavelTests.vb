Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit
Imports ObleZa.Common.Json
Imports Weltenor.Comm.DALLAVEL
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api
Imports Tests.StandIn

Namespace P020_Dallavel

    ''' <summary>
    ''' The DALLAVEL service on loopback: answers one request with the given JSON response and
    ''' keeps the body it received.
    ''' </summary>
    Public Class DallavelListener
        Implements IDisposable

        Private ReadOnly _Http As New HttpListener
        Private ReadOnly _Worker As Task
        Public ReadOnly Port As Integer
        Private _Body As String = String.Empty

        Public Sub New(ByVal Answer As TmxDallavelResponse)
            Dim Probe As New TcpListener(IPAddress.Loopback, 0)
            Probe.Start()
            Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
            Probe.Stop()

            Dim Json As String = String.Empty
            Assert.True(Answer.ToJsonText(Json, False))
            _Http.Prefixes.Add("http://127.0.0.1:" & Port.ToString & "/")
            _Http.Start()
            _Worker = Task.Run(Sub()
                                   Dim Ctx As HttpListenerContext = _Http.GetContext()
                                   Using Rd As New StreamReader(Ctx.Request.InputStream, Encoding.UTF8)
                                       _Body = Rd.ReadToEnd()
                                   End Using
                                   Dim Body() As Byte = Encoding.UTF8.GetBytes(Json)
                                   Ctx.Response.ContentType = "application/json; charset=utf-8"
                                   Ctx.Response.ContentLength64 = Body.Length
                                   Ctx.Response.OutputStream.Write(Body, 0, Body.Length)
                                   Ctx.Response.Close()
                               End Sub)
        End Sub

        ''' <summary>Where the program's login points the client: the server address from its settings.</summary>
        Public ReadOnly Property BaseURI() As String
            Get
                Return "http://127.0.0.1:" & Port.ToString & "/Api/Extern"
            End Get
        End Property

        ''' <summary>The body of the request, once it has been answered.</summary>
        Public Function Received() As String
            Assert.True(_Worker.Wait(5000))
            Return _Body
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Worker.Wait(5000)
            _Http.Close()
        End Sub
    End Class

    Public Class DallavelTests

        Private Shared Function NewClient(ByVal BaseURI As String) As TmxDallavel
            Dim Clt As New TmxDallavel(BaseURI, 5000, "P020", True, "fahrer")
            Clt.UseOldVersion = False
            Clt.UserCompany = "firma"
            Clt.UserPwd = "geheim"
            Return Clt
        End Function

        <Fact>
        Public Sub LogIn_AgainstLoopbackService_SendsTheCommandAndTakesTheSession()
            Dim Lgn As New TmxDallavelRespLogIn With {.SID = "S-123", .UID = 7, .UpTo = New DateTime(2030, 1, 1)}
            Dim Answer As New TmxDallavelResponse With {.Command = "LogIn", .Type = TmxDallavelRespLogIn.MyType}
            Assert.True(Answer.SetValue(CType(Lgn, IKsJsnConvert)))

            Using Svc As New DallavelListener(Answer)
                Using Clt As TmxDallavel = NewClient(Svc.BaseURI)
                    Assert.True(Clt.LogIn())
                    Assert.False(Clt.HasApiError)
                End Using
                Assert.Contains("""LogIn""", Svc.Received())
                Assert.Contains("fahrer", Svc.Received())
            End Using
        End Sub

        <Fact>
        Public Sub LogIn_AnsweredWithServerError_RaisesTheErrorEvent()
            Dim Answer As New TmxDallavelResponse With {.Command = "LogIn", .Type = TmxDallavelErrorObj.MyType}
            Assert.True(Answer.SetValue(CType(New TmxDallavelErrorObj(1013, "Benutzer unbekannt"), IKsJsnConvert)))

            Using Svc As New DallavelListener(Answer)
                Using Clt As TmxDallavel = NewClient(Svc.BaseURI)
                    Dim Raised As TmxDallavelErrorObj = Nothing
                    AddHandler Clt.TmxApiError, Sub(Sender As Object, ByRef e As TmxDallavelErrorEventArgs) Raised = e.DallavelError

                    Assert.False(Clt.LogIn())
                    Assert.True(Clt.HasApiError)
                    Assert.NotNull(Raised)
                    Assert.Equal(1013, Raised.ErrCode)
                    Assert.Equal("Benutzer unbekannt", Clt.LastDallavelError.ErrMessage)
                End Using
            End Using
        End Sub

        ''' <summary>GetPersBLA's preview (mode 0) from the stand-in: Becker's March 2025 shifts 21 (6 night hours) and 22, each
        ''' 7.50 h, at her 2025 rates (12.82 per hour, night 25 %). "Arbeitsweg" 0:45 counts once per shift: 16.50 h; "Zuschläge
        ''' begrenzen" at 10 %, below the night's 25 %: 6 h x 12.82 x 10 % = 7.69 instead of 19.23.</summary>
        <Fact>
        Public Sub GrossWagePreview_CommuteAndSurchargeCap_Computed()
            Using Srv As New StandInServer(GrantTariff:=True)
                Using Clt As TmxDallavel = NewClient("http://127.0.0.1:" & Srv.ApiPort & "/Api/Extern")
                    Clt.UserName = "chef" : Clt.UserCompany = "Test" : Clt.UserPwd = "taxi"
                    Assert.True(Clt.LogIn())
                    Dim Preview = Function(ArbWeg As Boolean, Cap As Boolean) As String
                                      Assert.True(Clt.GenEmplGrossPym(5000, 0, 0, New Date(2025, 3, 1), New Date(2025, 3, 31), 12.82D, 0D, False, False, 25D, 40D, 50D,
                                                                      125D, 150D, 10D, False, 0D, 14D, Cap, False, False, ArbWeg, 2700, True, False, New List(Of Integer) From {21, 22}, 0))
                                      Assert.Equal(999, Clt.LastDbResult.DbRetVal)
                                      Return Clt.LastDbResult.DbMessage
                                  End Function
                    Assert.Contains("Stundenlohn: 16,50 Std. (inkl. Arbeitsweg 2 x 0,75 Std.) x 12,82 € = 211,53 €", Preview(True, False))
                    Assert.Contains("Zuschläge: Nacht 6,00 Std. x 25 %, Sonntag 0,00 Std. x 50 %, begrenzt auf 10 % = 7,69 €", Preview(False, True))
                End Using
            End Using
        End Sub

    End Class

End Namespace
