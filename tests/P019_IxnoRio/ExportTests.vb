Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Tests.StandIn
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P019_IxnoRio

    ''' <summary>
    ''' "Datenexport" (110) and "Kassenexport" (116) against the data-server stand-in, as a user works them: the
    ''' vehicles and the month marked, the shifts listed and marked, an export tab chosen, its folder typed and its
    ''' button pressed. Work year 2026: vehicles 1 and 2 have the shifts 5 to 8 in November.
    ''' </summary>
    Public Class ExportTests

        Private Const All As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Private Const cSEL_SHT As Integer = 2, cSEL_PDF As Integer = 3, cSEL_BRK As Integer = 4, cSEL_ISK As Integer = 5, cSEL_CSV As Integer = 6
        Private Const November As Integer = 10

        <Fact>
        Public Sub CsvExport_UniversalWithChosenFormat_FileHoldsTheMarkedShifts()
            Dim Dir As String = NewFolder()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                           Dim Exp As Control = ShiftsOfNovember(S)
                                           Dim Shifts As ccQuavitoList = CType(Exp.Controls("ShiftDisp"), ccQuavitoList)
                                           Assert.Equal({5, 6, 7, 8}, Enumerable.Range(0, Shifts.Rows.Count).Select(Function(i) CType(Shifts.Rows(i).Tag, Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem).IDint32))
                                           CheckRow(Shifts, 0) : CheckRow(Shifts, 2)
                                           ClickTab(Exp, cSEL_CSV)
                                           Dim Other As Control = Exp.Controls("OtherExp")
                                           For Each Opt As String In {"chkQuavitoUniversal", "chkFmtSepK", "chkFmtNbrEng", "chkFmtDteAllg"}
                                               S.MouseClick(Other.Controls.Find(Opt, True)(0))
                                           Next
                                           Other.Controls.Find("quavitoTxtFile", True)(0).Text = Dir & "\"
                                           ConfirmExport(S)
                                           S.MouseClick(Other.Controls.Find("btnExport", True)(0))
                                           S.WaitFor(Function() Directory.GetFiles(Dir, "*_TRP.CSV").Length > 0)
                                       End Sub)
                Assert.Equal({"Schicht,Beginn,Ende,Konzession,Kennzeichen,Personalnr,Fahrer,km gesamt,km besetzt,Touren,Fahrpreis,Zuschlag,Umsatz,bar,Karte",
                              "5,2026-11-02 06:00,2026-11-02 14:00,1,B-TX 101,101,Becker Anna,50.00,31.10,3,80.39,1.50,81.89,52.16,29.73",
                              "7,2026-11-03 06:00,2026-11-03 13:00,1,B-TX 101,102,Schulz Jonas,71.00,33.90,3,86.55,1.50,88.05,58.98,29.07"},
                             File.ReadAllLines(Directory.GetFiles(Dir, "*_SHT.CSV").Single))
                Dim Trips As String() = File.ReadAllLines(Directory.GetFiles(Dir, "*_TRP.CSV").Single)
                Assert.Equal(7, Trips.Length)
                Assert.Equal("7,3,2026-11-03 09:25,2026-11-03 09:58,11.40,8.10,29.07,0.00,7,Karte", Trips(6))
                ' Exported shifts are marked, so that "only new data" leaves them out next time.
                Assert.Equal({"5", "7"}, Srv.Rows("exports.txt").Where(Function(r) r(0) = "Test").Select(Function(r) r(1)))
            End Using
        End Sub

        ''' <summary>Work year 2025, December: the unfinished shift 11 of B-TX 103 (no end) is neither listed, nor in the shift PDF (which counts 2 shifts), nor exported (all vehicles, as the CSV tab starts), nor marked as exported.</summary>
        <Fact>
        Public Sub Export_UnfinishedShift_LeftOutAndNotMarked()
            Dim Dir As String = NewFolder(), Pdf As String = Nothing
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                           Dim Exp As Control = S.Open(110)
                                           CheckRow(ListIn(Exp, "FzgSel"), 2)
                                           ClickRow(ListIn(Exp, "MonSel"), 11)
                                           ClickTab(Exp, cSEL_SHT)
                                           Dim Shifts As ccQuavitoList = CType(Exp.Controls("ShiftDisp"), ccQuavitoList)
                                           S.WaitFor(Function() Shifts.Rows.Count > 0)
                                           Assert.Equal({3, 12}, Enumerable.Range(0, Shifts.Rows.Count).Select(Function(i) CType(Shifts.Rows(i).Tag, Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem).IDint32))
                                           ConfirmExport(S)
                                           ClickTab(Exp, cSEL_PDF)
                                           Exp.Controls("CsvExp").Controls.Find("quavitoTxtFile", True)(0).Text = Dir & "\"
                                           S.MouseClick(Exp.Controls("CsvExp").Controls.Find("quavitoBtnExp", True)(0))
                                           S.WaitFor(Function() Directory.GetFiles(Dir, "FzgShts_*").Length > 0)
                                           Pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Directory.GetFiles(Dir, "FzgShts_*").Single))
                                           ClickTab(Exp, cSEL_CSV)
                                           Dim Other As Control = Exp.Controls("OtherExp")
                                           S.MouseClick(Other.Controls.Find("chkQuavitoUniversal", True)(0))
                                           S.MouseClick(Other.Controls.Find("chkFmtSepK", True)(0))
                                           Other.Controls.Find("quavitoTxtFile", True)(0).Text = Dir & "\"
                                           S.MouseClick(Other.Controls.Find("btnExport", True)(0))
                                           S.WaitFor(Function() Directory.GetFiles(Dir, "*_TRP.CSV").Length > 0)
                                       End Sub, WorkYear:=2025)
                Assert.Equal({"1", "2", "3", "4", "12"}, File.ReadAllLines(Directory.GetFiles(Dir, "*_SHT.CSV").Single).Skip(1).Select(Function(l) l.Split(","c)(0)))
                Assert.Equal({"1", "2", "3", "4", "12"}, Srv.Rows("exports.txt").Where(Function(r) r(0) = "Test").Select(Function(r) r(1)))
            End Using
            Assert.Contains("Schicht 3 ", Pdf) : Assert.Contains("Schicht 12 ", Pdf) : Assert.Contains("Schichten: 2 ", Pdf)
            Assert.DoesNotContain("Schicht 11 ", Pdf)
        End Sub

        <Fact>
        Public Sub InsikaExport_MarkedShifts_WritesTheirVerificationData()
            Dim Dir As String = NewFolder()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                           Dim Exp As Control = ShiftsOfNovember(S)
                                           Dim Shifts As ccQuavitoList = CType(Exp.Controls("ShiftDisp"), ccQuavitoList)
                                           CheckRow(Shifts, 1) : CheckRow(Shifts, 3)
                                           ClickTab(Exp, cSEL_ISK)
                                           Dim Isk As Control = Exp.Controls("InSkExp")
                                           Isk.Controls.Find("quavitoTxtFile", True)(0).Text = Dir & "\"
                                           S.MouseClick(Isk.Controls.Find("quavitoBtnExp", True)(0))
                                           S.WaitFor(Function() Directory.GetFiles(Dir).Length = 2)
                                       End Sub)
            End Using
            Assert.Equal({"INSIKA_2_20261102_1400_6.xml", "INSIKA_2_20261104_0700_8.xml"}, Directory.GetFiles(Dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Dim Shift As XElement = XDocument.Load(Path.Combine(Dir, "INSIKA_2_20261104_0700_8.xml")).Root
            Assert.Equal({"8", "B-TX 102", "101", "74.23", "39.62"}, {"ID", "Plate", "Driver", "Price", "Cash"}.Select(Function(a) Shift.Attribute(a).Value))
            Assert.Equal({"21.59", "16.53", "36.11"}, Shift.Elements("Trip").Select(Function(t) t.Attribute("Price").Value))
        End Sub

        <Fact>
        Public Sub CashExport_November_WritesTheDailyCashBookings()
            Dim Target As String = Path.Combine(NewFolder(), "Kasse.csv")
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                           Dim Lxw As Control = S.Open(116).Controls("QuavariaExp")
                                           ClickRow(ListIn(Lxw, "ctrlMonSel"), November)
                                           Lxw.Controls.Find("txtDteBDat", True)(0).Text = "2026-11-30"
                                           Lxw.Controls.Find("tmxTxtFile", True)(0).Text = Target
                                           S.MouseClick(Lxw.Controls.Find("btnExport", True)(0))
                                           S.WaitFor(Function() File.Exists(Target))
                                       End Sub)
            End Using
            Assert.Equal({"Belegdatum;Buchungsdatum;Belegnummer;Buchungstext;Betrag;Sollkonto;Habenkonto",
                          "02.11.2026;30.11.2026;1;Kasseneinnahmen 7 %;98,82;1600;4300",
                          "03.11.2026;30.11.2026;2;Kasseneinnahmen 7 %;58,98;1600;4300",
                          "04.11.2026;30.11.2026;3;Kasseneinnahmen 7 %;39,62;1600;4300"}, File.ReadAllLines(Target))
        End Sub

        ''' <summary>Work year 2025: the booking date of December 2025, typed and confirmed with Enter, is written as typed.</summary>
        <Fact>
        Public Sub CashExport_BookingDateOfTheWorkYear_WrittenAsTyped()
            Dim Target As String = Path.Combine(NewFolder(), "Kasse.csv")
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                           Dim Lxw As Control = S.Open(116).Controls("QuavariaExp")
                                           ListIn(Lxw, "ctrlMonSel").SelectedIndex = 11  ' December
                                           Dim BookDate As Control = Lxw.Controls.Find("txtDteBDat", True)(0)
                                           BookDate.Text = "31.12.2025"
                                           S.Key(BookDate, Keys.Enter)
                                           Lxw.Controls.Find("tmxTxtFile", True)(0).Text = Target
                                           S.MouseClick(Lxw.Controls.Find("btnExport", True)(0))
                                           S.WaitFor(Function() File.Exists(Target))
                                       End Sub, WorkYear:=2025)
            End Using
            Assert.StartsWith("01.12.2025;31.12.2025;1;", File.ReadAllLines(Target)(1))
        End Sub

        ''' <summary>The break sheets need marked shifts: without them the screen hints and sends the user to the shift list.</summary>
        <Fact>
        Public Sub BreakSheets_NoShiftMarked_RefusedWithHint()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                                           Dim Exp As Control = S.Open(110)
                                           CheckRow(ListIn(Exp, "FzgSel"), 0)
                                           ClickTab(Exp, cSEL_BRK)
                                           S.Pump(300)
                                           Assert.Contains(S.Messages, Function(m) m.StartsWith("Es sind keine Daten vorhanden und/oder ausgewählt."))
                                           Assert.True(Exp.Controls("ShiftDisp").Visible)
                                           Assert.False(Exp.Controls("CsvExp").Visible)
                                       End Sub)
            End Using
        End Sub

        ''' <summary>Datenexport with vehicles 1 and 2 and November marked, on the tab "Schichten".</summary>
        Private Shared Function ShiftsOfNovember(ByVal S As ClientSession) As Control
            Dim Exp As Control = S.Open(110)
            Dim Cars As ccQuavitoList = ListIn(Exp, "FzgSel")
            CheckRow(Cars, 0) : CheckRow(Cars, 1)
            ClickRow(ListIn(Exp, "MonSel"), November)
            ClickTab(Exp, cSEL_SHT)
            S.WaitFor(Function() CType(Exp.Controls("ShiftDisp"), ccQuavitoList).Rows.Count = 4)
            Return Exp
        End Function

        ''' <summary>Answers "Ja" to the export's warning that the export closes the shifts.</summary>
        Private Shared Sub ConfirmExport(ByVal S As ClientSession)
            S.OnModal(Function(F As Form)
                          If Not F.Text.Contains("SCHICHTABSCHLUSS") Then Return False
                          S.MouseClick(F.Controls.Find("btn1", True)(0))
                          Return True
                      End Function)
        End Sub

        Private Shared Function NewFolder() As String
            Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "Export_" & Guid.NewGuid.ToString("N"))).FullName
        End Function

        ''' <summary>The list (lvwSel) of a selection control of the screen.</summary>
        Private Shared Function ListIn(ByVal Screen As Control, ByVal Name As String) As ccQuavitoList
            Return CType(Screen.Controls(Name).Controls.Find("lvwSel", True)(0), ccQuavitoList)
        End Function

        ''' <summary>A mouse click on a row of the list: on its check box, or on its text.</summary>
        Private Shared Sub ClickRow(ByVal List As ccQuavitoList, ByVal Row As Integer, Optional ByVal OnCheck As Boolean = False)
            MouseClick(List, List.Headers(0).Start + List.ColumnSpace + If(OnCheck, 4, List.ItemHeight + 10),
                       List.DataRectangle.Y + Row * List.ItemHeight + List.ItemHeight \ 2)
        End Sub

        Private Shared Sub CheckRow(ByVal List As ccQuavitoList, ByVal Row As Integer)
            ClickRow(List, Row, True)
        End Sub

        ''' <summary>A mouse click on the tab of the screen's tab bar that has this function ID.</summary>
        Private Shared Sub ClickTab(ByVal Screen As Control, ByVal FctID As Integer)
            Dim Bar As Control = Screen.Controls("quavitoTab")
            Dim Items As IEnumerable = CType(Bar.GetType.GetProperty("_BtnCol", All).GetValue(Bar), IEnumerable)
            Dim Itm As Object = Items.Cast(Of Object).First(Function(i) CInt(i.GetType.GetProperty("FctID").GetValue(i)) = FctID)
            Dim R As Drawing.Rectangle = CType(Itm.GetType.GetProperty("MyRect", All).GetValue(Itm), Drawing.Rectangle)
            MouseClick(Bar, R.X + R.Width \ 2, R.Y + R.Height \ 2)
        End Sub

        Private Shared Sub MouseClick(ByVal Ctl As Control, ByVal X As Integer, ByVal Y As Integer)
            GetType(Control).GetMethod("OnMouseClick", All).Invoke(Ctl, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
            Application.DoEvents()
        End Sub

        ''' <summary>The other-formats tab set up with its export folders in place: its set-up reports success.</summary>
        <Fact>
        Public Sub OtherFormats_InitialisedWithItsFolders_ReportsSuccess()
            Using Srv As New StandInServer(GrantTariff:=True)
                Dim Done As Object = Nothing
                ClientSession.Run(Srv, Sub(S)
                                           Dim Other As Control = S.Open(110).Controls("OtherExp")
                                           Done = Other.GetType.GetMethod("QuavitoInitControl", All).Invoke(Other, {S.Gateway})
                                       End Sub)
                Assert.True(CBool(Done))
            End Using
        End Sub

    End Class

End Namespace
