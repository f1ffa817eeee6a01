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

        ''' <summary>GetPersBLA's preview (mode 0) from the stand-in: Becker's March 2025 shifts 21 (20-24 night, 0-2 raised night)
        ''' and 22, each 7.50 h, at her 2025 rates (12.82 per hour, night 25 %, raised 40 %). "Arbeitsweg" 0:45 counts once per
        ''' shift: 16.50 h; "Zuschläge begrenzen" at 10 %, below both: 6 h x 12.82 x 10 % = 7.69 instead of 23.08.</summary>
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
                    Assert.Contains("Zuschläge: Nacht 4,00 Std. x 25 %, Nacht erhöht 2,00 Std. x 40 %, begrenzt auf 10 % = 7,69 €", Preview(False, True))
                End Using
            End Using
        End Sub

        ''' <summary>GetPersBLA's preview of Becker's own shifts at 10.00 per hour (night 25 %, raised night 40 %, Sunday 50 %,
        ''' holiday 125 %, Christmas / 1 May 150 %). Shift 901, Wed 24 Dec 2025 20:00 - Thu 25 Dec 06:00, pause 10 min: all
        ''' 10 h are Christmas (150 %), 20-24 and 4-6 night (25 %), 0-4 raised night (40 %). Added up: 6 x 25 + 4 x 40 +
        ''' 10 x 150 = 1810 %-h = 181.00; not added up each hour takes the higher: 10 x 150 = 150.00. The 10-minute pause
        ''' counts as working time (10.00 h = 100.00) unless "Kurze Pausen" takes it off (9.83 h = 98.30). Shift 902, Mon
        ''' 15 Dec 07:00 - 21:00, pause 45 min: 13.25 h, 1 night hour, which "min. 2 Std." drops (901's 10 stay); 14 hours
        ''' earn the stored template's 14.00 of meal allowance ("MvA"), 901's 10 hours its 8-hour 0.00, though the call sends
        ''' 0 for both: 232.50 + 181.00 + 14.00 = 427.50.</summary>
        <Fact>
        Public Sub GrossWagePreview_HolidayNightAllowanceAndPause_Computed()
            Using Srv As New StandInServer(GrantTariff:=True)
                Dim Shifts As DataServer.DataFile = DataServer.DataStore.Table("shifts.txt")
                Shifts.Rows.Add(New DataServer.DataRecord(Shifts, "Test|901|1|1|2025-12-24 20:00|2025-12-25 06:00|0|0|0|0|0|0|0|0|10|0|1|0".Split("|"c)))
                Shifts.Rows.Add(New DataServer.DataRecord(Shifts, "Test|902|1|1|2025-12-15 07:00|2025-12-15 21:00|0|0|0|0|0|0|0|0|45|0|1|0".Split("|"c)))
                Using Clt As TmxDallavel = NewClient("http://127.0.0.1:" & Srv.ApiPort & "/Api/Extern")
                    Clt.UserName = "chef" : Clt.UserCompany = "Test" : Clt.UserPwd = "taxi"
                    Assert.True(Clt.LogIn())
                    Dim Preview = Function(Add As Boolean, Min2 As Boolean, MvA As Boolean, ShortBreak As Boolean, IDs As List(Of Integer)) As String
                                      Assert.True(Clt.GenEmplGrossPym(5000, 0, 0, New Date(2025, 12, 1), New Date(2025, 12, 31), 10D, 0D, False, False, 25D, 40D, 50D,
                                                                      125D, 150D, 300D, MvA, 0D, 0D, False, False, Min2, False, 0, Add, ShortBreak, IDs, 0))
                                      Assert.Equal(999, Clt.LastDbResult.DbRetVal)
                                      Return Clt.LastDbResult.DbMessage
                                  End Function
                    Dim Xmas As String = "Zuschläge: Nacht 6,00 Std. x 25 %, Nacht erhöht 4,00 Std. x 40 %, Weihnachten/1. Mai 10,00 Std. x 150 % = "
                    Dim Added As String = Preview(True, False, False, False, New List(Of Integer) From {901})
                    Assert.Contains("Stundenlohn: 10,00 Std. x 10,00 € = 100,00 €", Added)
                    Assert.Contains(Xmas & "181,00 €", Added)
                    Assert.Contains("Bruttolohn: 281,00 €", Added)
                    Dim Higher As String = Preview(False, False, False, True, New List(Of Integer) From {901})
                    Assert.Contains("Stundenlohn: 9,83 Std. x 10,00 € = 98,30 €", Higher)
                    Assert.Contains(Xmas & "150,00 €", Higher)
                    Assert.Contains("Bruttolohn: 248,30 €", Higher)
                    Dim Both As String = Preview(True, True, True, False, New List(Of Integer) From {901, 902})
                    Assert.Contains("Stundenlohn: 23,25 Std. x 10,00 € = 232,50 €", Both)
                    Assert.Contains(Xmas & "181,00 €", Both)
                    Assert.Contains("Mehrverpflegung: 1 x 0,00 € (ab 8 Std.) + 1 x 14,00 € (ab 14 Std.) = 14,00 €", Both)
                    Assert.Contains("Bruttolohn: 427,50 €", Both)
                End Using
            End Using
        End Sub

    End Class

End Namespace
