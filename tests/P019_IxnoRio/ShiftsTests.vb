Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P019_IxnoRio

    ''' <summary>
    ''' Shift sheets (108), vehicle evaluation (5) and driver evaluation (4), all behind the tariff (granted by the
    ''' test), used as a user would against the data-server stand-in and its sample data (work year 2026, November).
    ''' </summary>
    Public Class ShiftsTests

        Private Const All As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

        ''' <summary>Shift sheets: Anna Becker's November shifts listed with their sums, the first one opened.</summary>
        <Fact>
        Public Sub ShiftSheets_DriverAndMonth_ListsShiftsAndShowsOne()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Rows As New List(Of String), Sums As String = Nothing, Shown As New List(Of String)
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        Dim Disp As ccQuavitoList = ShiftList(S, "Becker", "November")
                        Rows.AddRange(Disp.Rows.Cast(Of QuavitoCcListRow).Select(AddressOf RowText))
                        Sums = String.Join(" ", Disp.Footers.Cast(Of QuavitoCcListColumn).Select(Function(c) c.Text))
                        S.OnModal(Function(F As Form)
                                      If Not TypeOf F Is IxnoRio.frmShiftInfo_02 Then Return False
                                      For Each n As String In {"lblKennz", "lblFhr", "lblKmTot", "lblUms"}
                                          Shown.Add(F.Controls.Find(n, True)(0).Text)
                                      Next
                                      Dim Trips As ccQuavitoList = CType(F.Controls.Find("lvwSel", True)(0), ccQuavitoList)
                                      Shown.Add(Trips.Rows.Count.ToString & " " & Trips.Footers(7).Text)
                                      F.Close()
                                      Return True
                                  End Function)
                        Disp.SelectedIndex = 0
                        S.Key(Disp, Keys.Enter)
                        S.WaitFor(Function() Shown.Count > 0)
                    End Sub)
                Assert.Equal(2, Rows.Count)
                Assert.Contains("B-TX 101 / 1", Rows(0))
                Assert.Contains("B-TX 102 / 2", Rows(1))
                Assert.Contains("157.62", Sums.Replace(",", "."))
                Assert.Equal("Becker, Anna", Shown(1))
                Assert.Equal({"B-TX 101", "50.0", "81.89", "5 80.39"}, {Shown(0), Shown(2), Shown(3), Shown(4)}.Select(Function(t) t.Replace(",", ".")).ToArray)
            End Using
        End Sub

        ''' <summary>Shift sheets: Anna Becker's first November shift handed to Jonas Schulz (frmChngDrv from the shown
        ''' shift, confirmed); the shift is written back with the new driver and leaves her list.</summary>
        <Fact>
        Public Sub ShiftSheets_ChangeDriver_WrittenBack()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Left As Integer = -1, Asked As String = Nothing
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        Dim Disp As ccQuavitoList = ShiftList(S, "Becker", "November")
                        S.OnModal(Function(F As Form)
                                      If TypeOf F Is IxnoRio.frmShiftInfo_02 Then
                                          F.BeginInvoke(Sub() S.Click(F.Controls.Find("btnChngeDrv", True)(0)))
                                      ElseIf TypeOf F Is IxnoRio.frmChngDrv Then
                                          Pick(F.Controls.Find("PersSel", True)(0), "Schulz")
                                          F.BeginInvoke(Sub() S.Click(F.Controls.Find("btnOK", True)(0)))
                                      ElseIf Asked Is Nothing Then
                                          Asked = F.Text
                                          F.BeginInvoke(Sub() GetType(Control).GetMethod("OnClick", All).Invoke(F.Controls.Find("btn1", True)(0), {EventArgs.Empty}))
                                      Else
                                          Return False
                                      End If
                                      Return True
                                  End Function)
                        Disp.SelectedIndex = 0
                        S.Key(Disp, Keys.Enter)
                        S.WaitFor(Function() Disp.Rows.Count = 1)
                        Left = Disp.Rows.Count
                    End Sub)
                Assert.Contains("Schulz", Asked)
                Assert.Equal(1, Left)
                Dim Shift5 As String() = Srv.Rows("shifts.txt").First(Function(r) r(0) = "Test" AndAlso r(1) = "5")
                Assert.Equal("2", Shift5(3))
            End Using
        End Sub

        ''' <summary>Shift sheets: in "Fahrer ändern" with no driver marked, Return keeps to the disabled OK: the dialog
        ''' stays open, nothing is asked, and the shift keeps its driver.</summary>
        <Fact>
        Public Sub ShiftSheets_ChangeDriver_ReturnWithNoDriverMarked_ChangesNothing()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim StillOpen As Boolean = False, Done As Boolean = False, Asked As New List(Of String)
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        Dim Disp As ccQuavitoList = ShiftList(S, "Becker", "November")
                        S.Messages.Clear()
                        S.OnModal(Function(F As Form)
                                      If TypeOf F Is IxnoRio.frmShiftInfo_02 Then
                                          F.BeginInvoke(Sub()
                                                            S.Click(F.Controls.Find("btnChngeDrv", True)(0))
                                                            F.Close()
                                                            Done = True
                                                        End Sub)
                                      ElseIf TypeOf F Is IxnoRio.frmChngDrv Then
                                          F.BeginInvoke(Sub()
                                                            S.Key(F, Keys.Enter)
                                                            StillOpen = F.Visible
                                                            S.Click(F.Controls.Find("btnCancel", True)(0))
                                                        End Sub)
                                      Else
                                          Return False
                                      End If
                                      Return True
                                  End Function)
                        Disp.SelectedIndex = 0
                        S.Key(Disp, Keys.Enter)
                        S.WaitFor(Function() Done)
                        Asked.AddRange(S.Messages)
                    End Sub)
                Assert.True(StillOpen)
                Assert.Empty(Asked)
                Assert.Equal("1", Srv.Rows("shifts.txt").First(Function(r) r(0) = "Test" AndAlso r(1) = "5")(3))
            End Using
        End Sub

        ''' <summary>Shift sheets: from the shift's dialog "Nächste Schicht" on to the unfinished shift after it, its repair
        ''' dialog closed; then "Pausenzettel für alle" from the list's context menu writes the break sheets of the
        ''' complete shifts and leaves the unfinished one out.</summary>
        <Fact>
        Public Sub ShiftSheets_NextToAnUnfinishedShift_ThenBreakSheetsForAll()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Repair As Boolean = False, Pdf As String = Nothing
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        Dim Disp As ccQuavitoList = ShiftList(S, "Wagner", "Dezember")
                        S.OnModal(Function(F As Form)
                                      If TypeOf F Is IxnoRio.frmShiftInfo_02 Then
                                          F.BeginInvoke(Sub() S.Click(F.Controls.Find("tmxBtnNext", True)(0)))
                                      ElseIf TypeOf F Is IxnoRio.frmShiftRepair Then
                                          Repair = True
                                          F.BeginInvoke(Sub() S.Click(F.Controls.Find("quavitoBtnClose", True)(0)))
                                      Else
                                          Return False
                                      End If
                                      Return True
                                  End Function)
                        Disp.SelectedIndex = 0
                        S.Key(Disp, Keys.Enter)
                        S.WaitFor(Function() Repair AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(F) F.Modal))
                        Dim Dir As String = CStr(Gateway(S, "DirPdfOutShifts"))
                        Disp.ContextMenuStrip.Show(Disp, New Drawing.Point(20, 40))
                        S.Pump(200)
                        CType(Disp.ContextMenuStrip.Items("tsmiBreakAll"), ToolStripMenuItem).PerformClick()
                        S.WaitFor(Function() Directory.Exists(Dir) AndAlso Directory.GetFiles(Dir, "Pausenzettel*").Length > 0)
                        Pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Directory.GetFiles(Dir, "Pausenzettel*")(0)))
                    End Sub, WorkYear:=2025)
                Assert.Contains("Pausenzettel Schicht 3 ", Pdf)
                Assert.Contains("Pausenzettel Schicht 12 ", Pdf)
                Assert.DoesNotContain("Pausenzettel Schicht 11 ", Pdf)
            End Using
        End Sub

        ''' <summary>Shift sheets: the counters screen (frmShtZhlr) of a shift whose trips all have the reduced VAT rate
        ''' shows its turnover under "erm. (7 %)".</summary>
        <Fact>
        Public Sub ShiftSheets_Counters_TurnoverByVatRate()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Shown As New List(Of String)
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        Dim Disp As ccQuavitoList = ShiftList(S, "Becker", "November")
                        S.OnModal(Function(F As Form)
                                      If TypeOf F Is IxnoRio.frmShiftInfo_02 Then
                                          F.BeginInvoke(Sub()
                                                            S.Click(F.Controls.Find("tmxBtnZhl", True)(0))
                                                            F.Close()
                                                        End Sub)
                                      ElseIf TypeOf F Is IxnoRio.frmShtZhlr Then
                                          Shown.AddRange({"lblTimUst1", "lblTimUst2", "lblTimUst4"}.Select(Function(n) F.Controls.Find(n, True)(0).Text.Replace(",", ".")))
                                          F.Close()
                                      Else
                                          Return False
                                      End If
                                      Return True
                                  End Function)
                        Disp.SelectedIndex = 0
                        S.Key(Disp, Keys.Enter)
                        S.WaitFor(Function() Shown.Count > 0 AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(F) F.Modal))
                    End Sub)
                Assert.Equal({"0.00", "81.89", "0.00"}, Shown)
            End Using
        End Sub

        ''' <summary>Vehicle evaluation: the shift turnover report of vehicle 1 for November, written where the screen
        ''' puts it; its text holds the month's sums of that vehicle's shifts.</summary>
        <Fact>
        Public Sub VehicleEvaluation_ShiftReport_HoldsTheMonthsSums()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Text As String = Nothing
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(5)
                        Check(S.Find(Of Control)("FzgSel"), "B-TX 101")
                        Pick(S.Find(Of Control)("MonSel"), "November")
                        Text = Report(S, "tmxBtnDetail", "DirPdfOutCars", "FzgUmsEinzel_")
                    End Sub)
                Assert.Contains("Fahrzeug-Schichtumsätze November 2026", Text)
                Assert.Contains("Summe B-TX 101 / 1   Schichten 2   km 121,0   besetzt 65,0   Touren 6   Fahrpreis 166,94   Zuschläge 3,00   Umsatz 169,94", Text)
                Assert.DoesNotContain("B-TX 102", Text)
            End Using
        End Sub

        ''' <summary>Vehicle evaluation: the check of the kilometres between shifts for November, shown in frmEmptKmSht.</summary>
        <Fact>
        Public Sub VehicleEvaluation_KmBetweenShifts_ShowsTheGaps()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Rows As New List(Of String)
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(5)
                        Check(S.Find(Of Control)("FzgSel"), "B-TX 101")
                        Check(S.Find(Of Control)("FzgSel"), "B-TX 102")
                        Pick(S.Find(Of Control)("MonSel"), "November")
                        S.OnModal(Function(F As Form)
                                      If Not TypeOf F Is IxnoRio.frmEmptKmSht Then Return False
                                      Rows.AddRange(CType(F.Controls.Find("lvwSel", True)(0), ccQuavitoList).Rows.Cast(Of QuavitoCcListRow).Select(AddressOf RowText))
                                      F.Close()
                                      Return True
                                  End Function)
                        S.Click(S.Find(Of Control)("tmxBtnZwSht"))
                        S.WaitFor(Function() Rows.Count > 0)
                    End Sub)
                Assert.Equal(2, Rows.Count)
                Assert.Contains(Rows, Function(r) r.StartsWith("1 | B-TX 101 | 140 |") AndAlso r.Contains("Becker, Anna") AndAlso r.Contains("Schulz, Jonas"))
                Assert.Contains(Rows, Function(r) r.StartsWith("2 | B-TX 102 | 115 |") AndAlso r.Contains("Hoffmann, Marek"))
            End Using
        End Sub

        ''' <summary>The same check left from the keyboard: Escape, pressed while its list has focus, cancels the dialog.</summary>
        <Fact>
        Public Sub VehicleEvaluation_KmBetweenShifts_EscapeInTheListCloses()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Seen As Boolean = False, Result As DialogResult = DialogResult.None
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(5)
                        Check(S.Find(Of Control)("FzgSel"), "B-TX 101")
                        Pick(S.Find(Of Control)("MonSel"), "November")
                        S.OnModal(Function(F As Form)
                                      If Not TypeOf F Is IxnoRio.frmEmptKmSht Then Return False
                                      Dim Lst As Control = F.Controls.Find("lvwSel", True)(0)
                                      Lst.Focus()
                                      ' The key's messages as the keyboard sends them to the focused list.
                                      For Each Msg As Integer In {&H100, &H101}
                                          GetType(Control).GetMethod("WndProc", All).Invoke(Lst, {Message.Create(Lst.Handle, Msg, New IntPtr(Keys.Escape), IntPtr.Zero)})
                                      Next
                                      Result = F.DialogResult
                                      F.Close()
                                      Seen = True
                                      Return True
                                  End Function)
                        S.Click(S.Find(Of Control)("tmxBtnZwSht"))
                        S.WaitFor(Function() Seen)
                    End Sub)
                Assert.Equal(DialogResult.Cancel, Result)
            End Using
        End Sub

        ''' <summary>Driver evaluation: the shift turnover report of Anna Becker for November; its text holds her sums.</summary>
        <Fact>
        Public Sub DriverEvaluation_ShiftReport_HoldsTheMonthsSums()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Text As String = Nothing
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(4)
                        Check(S.Find(Of Control)("UcPSel2a1"), "Becker")
                        Pick(S.Find(Of Control)("UcMonSel1"), "November")
                        Text = Report(S, "quavitoBtnDetail", "DirPdfOutEmploy", "PersEinzelUms_")
                    End Sub)
                Assert.Contains("Personal-Schichtumsätze November 2026", Text)
                Assert.Contains("Summe Becker, Anna   Schichten 2   km 108,0   besetzt 59,4   Touren 6   Fahrpreis 154,62   Zuschläge 3,00   Umsatz 157,62", Text)
                Assert.DoesNotContain("Schulz", Text)
            End Using
        End Sub

        ''' <summary>Driver evaluation: the working-time record asked for a quarter is refused with the screen's hint,
        ''' and no report is written.</summary>
        <Fact>
        Public Sub DriverEvaluation_WorkingTimeForAQuarter_Refused()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Messages As New List(Of String), Written As Boolean = True
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(4)
                        Check(S.Find(Of Control)("UcPSel2a1"), "Becker")
                        Pick(S.Find(Of Control)("UcMonSel1"), "Viertes Quartal")
                        S.Messages.Clear()
                        S.Click(S.Find(Of Control)("quavitoBtnArbZt"))
                        S.WaitFor(Function() S.Messages.Count > 0)
                        Messages.AddRange(S.Messages)
                        Dim Dir As String = CStr(Gateway(S, "DirPdfOutEmploy"))
                        Written = Directory.Exists(Dir) AndAlso Directory.GetFiles(Dir, "PersArbZtNw_*").Length > 0
                    End Sub)
                Assert.Equal({"Für diese Funktion können nur Monate, jedoch keine Zeiträume ausgewählt werden"}, Messages)
                Assert.False(Written)
            End Using
        End Sub

        ' ---- the user's moves ----

        ''' <summary>The list of a selector (ucPSel2a, ucFzgSel, ucMonSel) or the list itself.</summary>
        Private Shared Function ListOf(ByVal Selector As Control) As ccQuavitoList
            Return If(TypeOf Selector Is ccQuavitoList, CType(Selector, ccQuavitoList), CType(Selector.Controls.Find("lvwSel", True)(0), ccQuavitoList))
        End Function

        ''' <summary>The index among the shown rows of the row that shows Text.</summary>
        Private Shared Function RowIndex(ByVal Lst As ccQuavitoList, ByVal Text As String) As Integer
            Return Enumerable.Range(0, Lst.DisplayedRows.Count).First(Function(i) RowText(Lst.DisplayedRows(i)).Contains(Text))
        End Function

        ''' <summary>Marks the row that shows Text, as the keyboard does.</summary>
        Private Shared Sub Pick(ByVal Selector As Control, ByVal Text As String)
            Dim Lst As ccQuavitoList = ListOf(Selector)
            Lst.SelectedIndex = RowIndex(Lst, Text)
            Application.DoEvents()
        End Sub

        ''' <summary>Ticks the check box of the row that shows Text with a mouse click on it.</summary>
        Private Shared Sub Check(ByVal Selector As Control, ByVal Text As String)
            Dim Lst As ccQuavitoList = ListOf(Selector)
            Dim Col As QuavitoCcListColumn = Lst.Headers.Cast(Of QuavitoCcListColumn).First(Function(c) c.ColumnChecked)
            Dim Y As Integer = Lst.DataRectangle.Y + (RowIndex(Lst, Text) - Lst.DisplayFromIndex) * Lst.ItemHeight + Lst.ItemHeight \ 2
            GetType(Control).GetMethod("OnMouseClick", All).Invoke(Lst, {New MouseEventArgs(MouseButtons.Left, 1, Col.Start + Lst.ColumnSpace + 2, Y, 0)})
            Application.DoEvents()
        End Sub

        ''' <summary>A member of the client's gateway (its output folders).</summary>
        Private Shared Function Gateway(ByVal S As StandIn.ClientSession, ByVal Name As String) As Object
            Return S.Gateway.GetType.GetProperty(Name, All).GetValue(S.Gateway)
        End Function

        ''' <summary>Clicks a report button and reads the PDF that the screen writes to its folder (Folder: the gateway's
        ''' property) under a name that starts with Prefix: the text lines of its pages.</summary>
        Private Shared Function Report(ByVal S As StandIn.ClientSession, ByVal Button As String, ByVal Folder As String, ByVal Prefix As String) As String
            Dim Dir As String = CStr(Gateway(S, Folder))
            S.Click(S.Find(Of Control)(Button))
            S.WaitFor(Function() Directory.Exists(Dir) AndAlso Directory.GetFiles(Dir, Prefix & "*").Length > 0)
            Dim Pdf As String = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Directory.GetFiles(Dir, Prefix & "*")(0)))
            Assert.StartsWith("%PDF-", Pdf)
            Return String.Join(vbLf, Text.RegularExpressions.Regex.Matches(Pdf, "\((.*?)\) '").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value))
        End Function

        ''' <summary>The shift sheets (108) of a driver and a month (the rows that show them), on the tab
        ''' "Schichtanzeige"; the list once it is filled.</summary>
        Friend Shared Function ShiftList(ByVal S As StandIn.ClientSession, ByVal Driver As String, ByVal Month As String) As ccQuavitoList
            S.Open(108)
            Pick(S.Find(Of Control)("PersSel"), Driver)
            Pick(S.Find(Of Control)("MonSel"), Month)
            S.Find(Of ccQuavitoTabBar)("tmxTab").QuavitoSetToFunctionID(3)
            Dim Disp As ccQuavitoList = S.Find(Of ccQuavitoList)("ShiftDisp")
            S.WaitFor(Function() Disp.Rows.Count > 0)
            Return Disp
        End Function

        Friend Shared Function RowText(ByVal Row As QuavitoCcListRow) As String
            Return String.Join(" | ", Row.Cast(Of QuavitoCcListItem).Select(Function(i) Convert.ToString(i.Value, Globalization.CultureInfo.InvariantCulture)))
        End Function

        ''' <summary>Driver accounting (1): Anna Becker's first November shift saved with its first trip marked "Fehlfahrt"
        ''' and fuel of 45.60 (bookings 1 and 2); reopened, the mark taken off and saved again: each is cancelled once, the
        ''' fuel, which belongs to no trip, not a second time with the trip's booking, nor the trip's booking twice.</summary>
        <Fact>
        Public Sub Accounting_FailureMarkTakenOffInAReopenedAccount_EachBookingCancelledOnce()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                StandIn.ClientSession.Run(Srv,
                    Sub(S)
                        Dim Abr As Control = S.Open(1)
                        Dim Find As Func(Of String, Control) = Function(n) Abr.Controls.Find(n, True)(0)
                        Dim Tick As Action(Of Control, Integer, Integer) =
                            Sub(Sel, Row, Col)
                                Dim L As ccQuavitoList = ListOf(Sel)
                                GetType(Control).GetMethod("OnMouseClick", All).Invoke(L, {New MouseEventArgs(MouseButtons.Left, 1, L.Headers(Col).Start + L.ColumnSpace + 4, L.DataRectangle.Y + Row * L.ItemHeight + L.ItemHeight \ 2, 0)})
                                S.Pump(200)
                            End Sub
                        For Each Reopen As Boolean In {False, True}
                            Pick(Abr.Controls("ucPSel2a"), "Becker")
                            S.Key(ListOf(Abr.Controls("ucPSel2a")), Keys.Enter)
                            S.Pump(1500)
                            If Reopen Then
                                ListOf(Find("AbrSel")).SelectedIndex = 0
                                S.Key(ListOf(Find("AbrSel")), Keys.Enter)
                                S.Pump(1500)
                            Else
                                Tick(Find("ShiftSel"), 0, 0)
                            End If
                            S.Click(Find("tmxBtnNext"))
                            S.Pump(500)
                            Tick(Find("lvwSelFare"), 0, 3)
                            If Not Reopen Then
                                S.OnModal(Function(F As Form)
                                              F.Controls.Find("txtPrice", True)(0).Text = "45,60"
                                              F.Controls.Find("txtLiter", True)(0).Text = "24"
                                              CType(F.Controls.Find("quavitoOK", True)(0), ccQuavitoButton).QuavitoClickExtern()
                                              Return True
                                          End Function)
                                S.Key(Find("lvwSelFare"), Keys.T)
                                S.OnModal(Nothing)
                            End If
                            S.MouseClick(Find("quavitoNavNext"))
                            S.Click(Find("tmxBtnNext"))
                            S.Pump(500)
                            Find("txtGiven").Text = "20,00"
                            S.Click(Find("btnSave"))
                            S.Pump(500)
                        Next
                    End Sub)
                Dim Acc As String = Srv.Rows("accounts.txt").Single(Function(r) r(0) = "Test" AndAlso r(3) = "1")(1)
                Dim Books As String()() = Srv.Rows("accountbooks.txt").Where(Function(r) r(1) = Acc).ToArray
                Dim Cancelled As String() = Books.Where(Function(r) r(17) <> "-1").Select(Function(r) r(17)).ToArray
                Assert.Equal({"1", "2"}, Cancelled.OrderBy(Function(x) x))
            End Using
        End Sub

    End Class

End Namespace
