Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit
Imports Tests.StandIn

Namespace P019_IxnoRio

    ''' <summary>The DALLAVEL API of the stand-in as the client uses it: the gross wage (114) and the wage templates of
    ''' the driver data (104).</summary>
    Public Class DallavelTests

        ''' <summary>Fahrer / Stammdaten: the driver chosen in the list (Enter on the row), then the tab "Lohndaten".</summary>
        Private Shared Function OpenWageTab(ByVal S As ClientSession, ByVal Name As String) As Control
            Dim Scr As Control = S.Open(104)
            Dim Lst As ccQuavitoList = CType(Scr.Controls.Find("lvwSel", True)(0), ccQuavitoList)
            S.WaitFor(Function() Lst.Rows.Count > 0)
            Lst.SelectedIndex = Lst.Rows.Cast(Of QuavitoCcListRow).First(Function(r) CStr(r.ListItem(1).Value).StartsWith(Name)).Index
            S.Key(Lst, Keys.Enter)
            CType(Scr.Controls.Find("quavitoTab", True)(0), ccQuavitoTabBar).QuavitoSelectFunction(4)
            S.Pump(300)
            Return Scr.Controls.Find("PersBlData", True)(0)
        End Function

        Private Shared Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
            Return CType(Parent.Controls.Find(Name, True)(0), T)
        End Function

        Private Shared Function Rows(ByVal Lst As ccQuavitoList) As String()
            Return Lst.Rows.Cast(Of QuavitoCcListRow).Select(Function(r) String.Join("|", Enumerable.Range(0, r.Count).Select(Function(i) CStr(r.ListItem(i).Value)))).ToArray
        End Function

        Private Shared Function Num(ByVal Row As String(), ByVal Col As Integer) As Decimal
            Return Decimal.Parse(Row(Col), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Bruttolohnabrechnung: the month chosen with the arrows, the preview made ("Vorschau erstellen") and
        ''' saved; the drivers listed, the preview's text and the messages shown.</summary>
        Private Shared Sub GrossWageOfMonth(ByVal S As ClientSession, ByVal Month As Integer, ByRef Drivers As String(), ByRef Preview As String, ByRef Msgs As String())
            S.Open(114)
            Dim Lbl As Control = S.Find(Of Control)("lblMonth")
            For i As Integer = 1 To 12
                If Lbl.Text.StartsWith(MonthName(Month) & " ") Then Exit For
                S.MouseClick(S.Find(Of Control)("btnMonAb"))
            Next
            Dim Shifts As ccQuavitoList = S.Find(Of ccQuavitoList)("lvwShft")
            S.WaitFor(Function() Shifts.Rows.Count = 2)
            S.Messages.Clear()
            Drivers = S.Find(Of ccQuavitoList)("lvwDrvr").Rows.Cast(Of QuavitoCcListRow).Select(Function(r) CStr(r.ListItem(1).Value)).ToArray
            Dim Text As String = Nothing
            S.OnModal(Function(F As Form)
                          If Not TypeOf F Is IxnoRio.frmBLAprev Then Return False
                          Text = F.Controls.Find("txtPrev", True)(0).Text
                          S.MouseClick(F.Controls.Find("btnSave", True)(0))
                          Return True
                      End Function)
            S.MouseClick(S.Find(Of Control)("btnShowPrev"))
            S.WaitFor(Function() S.Messages.Count > 0)
            Preview = Text
            Msgs = S.Messages.ToArray
        End Sub

        ''' <summary>November 2026: Becker (driver 1) with her shifts 5 and 8 (each 8 h less 30 min pause, fares and
        ''' surcharges 81.89 and 75.73) and her template of 2026 (13.90 per hour, 10 % commission of the gross turnover):
        ''' 15 h x 13.90 = 208.50, 10 % of 157.62 = 15.76, no night or Sunday hours: 224.26.</summary>
        <Fact>
        Public Sub GrossWage_TwoShiftsOfTheMonth_PreviewedSavedAndWrittenBack()
            Using Srv As New StandInServer(GrantTariff:=True)
                Dim Preview As String = Nothing
                Dim Drivers As String() = Nothing, Msgs As String() = Nothing
                ClientSession.Run(Srv, Sub(S) GrossWageOfMonth(S, 11, Drivers, Preview, Msgs))

                Assert.Equal({"Becker, A."}, Drivers)
                Assert.Contains("Bruttolohn: 224,26 €", Preview)
                Assert.Equal({"Die Bruttolohnabrechnung Nr. 1 über 224,26 € wurde gespeichert."}, Msgs)
                Dim G As String() = Srv.Rows("gross_wages.txt").Single
                Assert.Equal({"Test", "1", "1", "2026"}, G.Take(4).ToArray)
                Assert.Equal("5,8", G(5))
                Assert.Equal({15D, 0D, 0D, 157.62D, 208.5D, 15.76D, 0D, 224.26D}, Enumerable.Range(6, 8).Select(Function(i) Num(G, i)).ToArray)
            End Using
        End Sub

        ''' <summary>November 2026 (Becker with her shifts), then October, which has no driver: the shifts are emptied and
        ''' "Vorschau erstellen" is disabled, as with no driver selected.</summary>
        <Fact>
        Public Sub GrossWage_EmptyMonthAfterFilledOne_PreviewDisabled()
            Using Srv As New StandInServer(GrantTariff:=True)
                Dim Drivers As Integer = -1, Shifts As Integer = -1, PrevEnabled As Boolean = True
                ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(114)
                        Dim Lst As ccQuavitoList = S.Find(Of ccQuavitoList)("lvwShft")
                        S.WaitFor(Function() Lst.Rows.Count = 2 AndAlso S.Find(Of Control)("lblMonth").Text = "November 2026")
                        S.MouseClick(S.Find(Of Control)("btnMonAb"))
                        S.WaitFor(Function() S.Find(Of Control)("lblMonth").Text = "Oktober 2026")
                        Drivers = S.Find(Of ccQuavitoList)("lvwDrvr").Rows.Count
                        Shifts = Lst.Rows.Count
                        PrevEnabled = S.Find(Of Control)("btnShowPrev").Enabled
                    End Sub)

                Assert.False(PrevEnabled)
                Assert.Equal({0, 0}, {Drivers, Shifts})
            End Using
        End Sub

        ''' <summary>March 2025: Becker's night shift 21 (Friday 18-02 h, 6 night hours from 20 h) and, after it, her day
        ''' shift 22 (Monday 06-14 h, none), each 7.50 h, with her template of 2025 (12.82 per hour, night 25 %, raised night
        ''' 40 % from 0 h after a start before midnight): each shift counts its own night hours; 15 h x 12.82 = 192.30,
        ''' (4 h x 25 % + 2 h x 40 %) x 12.82 = 23.08: 215.38.</summary>
        <Fact>
        Public Sub GrossWage_NightShiftThenDayShift_NightHoursOfEachShift()
            Using Srv As New StandInServer(GrantTariff:=True)
                Dim Preview As String = Nothing
                Dim Drivers As String() = Nothing, Msgs As String() = Nothing
                ClientSession.Run(Srv, Sub(S) GrossWageOfMonth(S, 3, Drivers, Preview, Msgs), WorkYear:=2025)

                Assert.Contains("Schicht 21  07.03.2025 18:00 - 02:00  7,50 Std. (Nacht 6,00, Sonn-/Feiertag 0,00)", Preview)
                Assert.Contains("Schicht 22  10.03.2025 06:00 - 14:00  7,50 Std. (Nacht 0,00, Sonn-/Feiertag 0,00)", Preview)
                Assert.Contains("Zuschläge: Nacht 4,00 Std. x 25 %, Nacht erhöht 2,00 Std. x 40 % = 23,08 €", Preview)
                Assert.Equal({"Die Bruttolohnabrechnung Nr. 1 über 215,38 € wurde gespeichert."}, Msgs)
                Dim G As String() = Srv.Rows("gross_wages.txt").Single
                Assert.Equal("21,22", G(5))
                Assert.Equal({15D, 6D, 0D, 60.1D, 192.3D, 0D, 23.08D, 215.38D}, Enumerable.Range(6, 8).Select(Function(i) Num(G, i)).ToArray)
            End Using
        End Sub

        ''' <summary>Fahrer / Stammdaten, driver Schulz (no template yet), tab "Lohndaten": the proposal (this month on,
        ''' open end) saved with an hourly wage of 14.50 is written back and listed.</summary>
        <Fact>
        Public Sub WageTemplate_SavedForADriver_WrittenBackAndListed()
            Using Srv As New StandInServer()
                Dim Listed As String() = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Tab As Control = OpenWageTab(S, "Schulz")
                        Find(Of ccQuavitoTextBoxDec)(Tab, "txtDecStdLhn").Value = 14.5D
                        S.MouseClick(Find(Of Control)(Tab, "tmxSave"))
                        Listed = Rows(Find(Of ccQuavitoList)(Tab, "LvwSel"))
                    End Sub)

                Dim Month As New Date(Date.Today.Year, Date.Today.Month, 1)
                Assert.Equal({"neuer Eintrag|", Month.ToString("dd.MM.yyyy") & "|offen"}, Listed)
                Dim T As String() = Srv.Rows("wage_templates.txt").Last
                Assert.Equal({"Test", "4", "2"}, T.Take(3).ToArray)
                Assert.Equal({Month.ToString("yyyy-MM-dd"), "2100-01-01"}, T.Skip(4).Take(2).ToArray)
                Assert.Equal(14.5D, Num(T, 6))
            End Using
        End Sub

        ''' <summary>Two template calls through the screen 20 s apart (an idle API connection is kept as long as the client
        ''' holds it): Schulz's list (none yet), then after the pause Becker's two templates, both answered.</summary>
        <Fact>
        Public Sub WageTemplates_TwoCallsTwentySecondsApart_BothAnswered()
            Using Srv As New StandInServer()
                Dim First As String() = Nothing, Second As String() = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        First = Rows(Find(Of ccQuavitoList)(OpenWageTab(S, "Schulz"), "LvwSel"))
                        S.Pump(20000)
                        Second = Rows(Find(Of ccQuavitoList)(OpenWageTab(S, "Becker"), "LvwSel"))
                    End Sub)

                Assert.Equal({"neuer Eintrag|"}, First)
                Assert.Equal({"neuer Eintrag|", "01.01.2026|offen", "01.01.2025|31.12.2025"}, Second)
            End Using
        End Sub

        ''' <summary>A template whose end lies before its begin is refused: the screen shows the server's reason and
        ''' nothing is written.</summary>
        <Fact>
        Public Sub WageTemplate_EndBeforeBegin_Refused()
            Using Srv As New StandInServer()
                Dim Msgs As String() = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Tab As Control = OpenWageTab(S, "Schulz")
                        S.Messages.Clear()
                        Find(Of ccQuavitoTextBoxDate)(Tab, "txtDteVon").Value = New Date(2026, 12, 1)
                        Find(Of ccQuavitoTextBoxDate)(Tab, "txtDteBis").Value = New Date(2026, 11, 30)
                        S.MouseClick(Find(Of Control)(Tab, "tmxSave"))
                        Msgs = S.Messages.ToArray
                    End Sub)

                Assert.Equal({"Fehlernummer: 2" & vbCrLf & vbCrLf & "Der Beginn (01.12.2026) liegt nach dem Ende (30.11.2026)."}, Msgs)
                Assert.Equal(3, Srv.Rows("wage_templates.txt").Length)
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
