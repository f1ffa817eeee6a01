Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit
Imports Tests.StandIn

Namespace P019_IxnoRio

    ''' <summary>The DALLAVEL API of the stand-in as the client uses it: the gross wage (114) and the wage templates of
    ''' the driver data (104).</summary>
    Public Class DallavelTests

        Private Shared Function Num(ByVal Row As String(), ByVal Col As Integer) As Decimal
            Return Decimal.Parse(Row(Col), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>November 2026: Becker (driver 1) with her shifts 5 and 8 (each 8 h less 30 min pause, fares and
        ''' surcharges 81.89 and 75.73) and her template of 2026 (13.90 per hour, 10 % commission of the gross turnover):
        ''' 15 h x 13.90 = 208.50, 10 % of 157.62 = 15.76, no night or Sunday hours: 224.26.</summary>
        <Fact>
        Public Sub GrossWage_TwoShiftsOfTheMonth_PreviewedSavedAndWrittenBack()
            Using Srv As New StandInServer(GrantTariff:=True)
                Dim Preview As String = Nothing
                Dim Drivers As String() = Nothing, Msgs As String() = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(114)
                        Dim Shifts As ccQuavitoList = S.Find(Of ccQuavitoList)("lvwShft")
                        S.WaitFor(Function() Shifts.Rows.Count = 2)
                        Drivers = S.Find(Of ccQuavitoList)("lvwDrvr").Rows.Cast(Of QuavitoCcListRow).Select(Function(r) CStr(r.ListItem(1).Value)).ToArray
                        S.OnModal(Function(F As Form)
                                      If Not TypeOf F Is IxnoRio.frmBLAprev Then Return False
                                      Preview = F.Controls.Find("txtPrev", True)(0).Text
                                      S.MouseClick(F.Controls.Find("btnSave", True)(0))
                                      Return True
                                  End Function)
                        S.MouseClick(S.Find(Of Control)("btnShowPrev"))
                        S.WaitFor(Function() S.Messages.Count > 0)
                        Msgs = S.Messages.ToArray
                    End Sub)

                Assert.Equal({"Becker, A."}, Drivers)
                Assert.Contains("Bruttolohn: 224,26 €", Preview)
                Assert.Equal({"Die Bruttolohnabrechnung Nr. 1 über 224,26 € wurde gespeichert."}, Msgs)
                Dim G As String() = Srv.Rows("gross_wages.txt").Single
                Assert.Equal({"Test", "1", "1", "2026"}, G.Take(4).ToArray)
                Assert.Equal("5,8", G(5))
                Assert.Equal({15D, 0D, 0D, 157.62D, 208.5D, 15.76D, 0D, 224.26D}, Enumerable.Range(6, 8).Select(Function(i) Num(G, i)).ToArray)
            End Using
        End Sub

        ''' <summary>The API's own login refuses a wrong password with the DEX login's code (1009) and takes the right one.</summary>
        <Fact>
        Public Sub ApiLogIn_WrongPassword_Refused()
            Using Srv As New StandInServer()
                Using Clt As New Weltenor.Comm.DALLAVEL.TmxDallavel("http://127.0.0.1:" & Srv.ApiPort & "/Api/Extern", 5000, "P019", False, "chef")
                    Clt.UseOldVersion = False
                    Clt.UserCompany = "Test"
                    Clt.UserPwd = "falsch"
                    Assert.False(Clt.LogIn())
                    Assert.Equal(1009, Clt.LastDallavelError.ErrCode)
                    Clt.UserPwd = "taxi"
                    Assert.True(Clt.LogIn())
                End Using
            End Using
        End Sub

    End Class

End Namespace
