Imports System.Reflection
Imports System.Windows.Forms
Imports Tests.StandIn
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P019_IxnoRio

    ''' <summary>
    ''' "Fahrer / Abrechnung" (entry 1, behind the tariff) against the data-server stand-in, as a user goes through
    ''' its steps in the default (new) layout: driver, shifts, bookings of each shift, wage, summary and save.
    ''' </summary>
    Public Class AccountsTests

        Private Shared Function Money(ByVal Value As Decimal) As String
            Return Value.ToString("#,##0.00")
        End Function

        Private Shared Function Lst(ByVal Parent As Control, ByVal Name As String) As ccQuavitoList
            Return CType(Parent.Controls.Find(Name, True)(0), ccQuavitoList)
        End Function

        Private Shared Function Text(ByVal Parent As Control, ByVal Name As String) As String
            Return Parent.Controls.Find(Name, True)(0).Text
        End Function

        ''' <summary>A mouse click on the check box of a list row in the column Col.</summary>
        Private Shared Sub ClickCheck(ByVal S As ClientSession, ByVal L As ccQuavitoList, ByVal Row As Integer, Optional ByVal Col As Integer = 0)
            Dim X As Integer = L.Headers(Col).Start + L.ColumnSpace + 4, Y As Integer = L.DataRectangle.Y + Row * L.ItemHeight + L.ItemHeight \ 2
            GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(L, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
            S.Pump(200)
        End Sub

        ''' <summary>The driver chosen in step 1 by name, with Enter as the list takes it.</summary>
        Private Shared Sub ChooseDriver(ByVal S As ClientSession, ByVal Abr As Control, ByVal Name As String)
            Dim Pers As ccQuavitoList = Lst(Abr.Controls("ucPSel2a"), "lvwSel")
            Pers.SelectedIndex = Enumerable.Range(0, Pers.Rows.Count).First(Function(i) CStr(Pers.Rows(i).ListItem(1).Value).Trim = Name)
            S.Key(Pers, Keys.Enter)
            S.Pump(1500)
        End Sub

        ''' <summary>Step 3 for each shift ("nächste", at the last "Speichern &amp; weiter"), then on to the summary.</summary>
        Private Shared Sub ShiftPagesToSummary(ByVal S As ClientSession, ByVal Abr As Control, ByVal Shifts As Integer)
            For i As Integer = 1 To Shifts
                S.MouseClick(Abr.Controls.Find("quavitoNavNext", True)(0))
            Next
            S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
            S.Pump(500)
        End Sub

        ''' <summary>
        ''' Anna Becker's two open shifts of November 2026 (turnover 81.89 and 75.73) accounted: on the page of each
        ''' shift its card trip is marked "unbar" (29.73 and 36.11), the summary shows what the client works out,
        ''' 90.00 are given and the account is saved with its shifts and bookings. Her shifts are then no longer
        ''' open, her account list shows the account, and opening it brings back its shifts, bookings and sums.
        ''' </summary>
        <Fact>
        Public Sub FullAccountingOfTwoShifts_SavedAndReadBackWithItsSums()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Abr As Control = S.Open(1)
                        ChooseDriver(S, Abr, "Becker, Anna")
                        Dim Shifts As ccQuavitoList = Lst(Abr.Controls.Find("ShiftSel", True)(0), "lvwSel")
                        Assert.Equal({Money(81.89D), Money(75.73D)}, Enumerable.Range(0, Shifts.Rows.Count).Select(Function(i) Money(CDec(Shifts.Rows(i).ListItem(3).Value))).ToArray)
                        ClickCheck(S, Shifts, 0)
                        ClickCheck(S, Shifts, 1)
                        Assert.Equal("2 Schicht(en) gewählt, Umsatz: " & Money(157.62D), Text(Abr.Controls.Find("ShiftSel", True)(0), "lblSum"))
                        S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
                        S.Pump(500)

                        Dim Fares As ccQuavitoList = Lst(Abr, "lvwSelFare")
                        For Each Card As Decimal In {29.73D, 36.11D}
                            Assert.Equal(Money(Card), Money(CDec(Fares.Rows(2).ListItem("betr").Value)))
                            ClickCheck(S, Fares, 2, 8)
                            S.MouseClick(Abr.Controls.Find("quavitoNavNext", True)(0))
                        Next
                        S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
                        S.Pump(500)
                        Assert.Equal({Money(157.62D), Money(-65.84D), Money(91.78D)}, {Text(Abr, "lblUms"), Text(Abr, "lblProv"), Text(Abr, "lblTotal")})
                        Abr.Controls.Find("txtGiven", True)(0).Text = Money(90D)
                        Abr.Controls.Find("txtBem", True)(0).Text = "November"
                        S.Click(Abr.Controls.Find("btnSave", True)(0))
                        S.Pump(500)

                        Dim Acc As String() = Srv.Rows("accounts.txt").Single(Function(r) r(0) = "Test" AndAlso r(3) = "1")
                        Assert.Equal({"2026", "157.62", "-65.84", "91.78", "90.00", "1.78", "November", "5;8"}, {Acc(2), Acc(5), Acc(8), Acc(10), Acc(11), Acc(12), Acc(13), Acc(17)})
                        Assert.Equal({"5|1300|29.73", "8|1300|36.11"}, Srv.Rows("accountbooks.txt").Where(Function(r) r(1) = Acc(1)).Select(Function(r) r(2) & "|" & r(4) & "|" & r(11)).ToArray)

                        ChooseDriver(S, Abr, "Becker, Anna")
                        Assert.Equal(0, Shifts.Rows.Count)
                        Dim Accounts As ccQuavitoList = Lst(Abr.Controls.Find("AbrSel", True)(0), "lvwSel")
                        Assert.Equal({Money(157.62D), Money(1.78D)}, {Money(CDec(Accounts.Rows(0).ListItem(1).Value)), Money(CDec(Accounts.Rows(0).ListItem(2).Value))})
                        Accounts.SelectedIndex = 0
                        S.Key(Accounts, Keys.Enter)
                        S.Pump(1500)
                        Assert.Equal("2 Schicht(en) gewählt, Umsatz: " & Money(157.62D), Text(Abr.Controls.Find("ShiftSel", True)(0), "lblSum"))
                        S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
                        S.Pump(500)
                        Assert.True(Fares.Rows(2).ListItem(8).Checked)
                        ShiftPagesToSummary(S, Abr, 2)
                        Assert.Equal({Money(157.62D), Money(-65.84D), Money(91.78D), Money(90D), Money(1.78D), "November"},
                                     {Text(Abr, "lblUms"), Text(Abr, "lblProv"), Text(Abr, "lblTotal"), Text(Abr, "txtGiven"), Text(Abr, "lblRest"), Text(Abr, "txtBem")})
                    End Sub)
            End Using
        End Sub

        ''' <summary>
        ''' Anna Becker's first open shift of November 2026: its card trip (row 2) with the given columns ticked, then
        ''' opened, a text typed into the dialog's box and its OK pressed; gives the list of the shift's trips.
        ''' </summary>
        Private Shared Function ConfirmCardTrip(ByVal S As ClientSession, ByVal Cols As Integer(), ByVal Box As String, ByVal Value As String, ByVal OkName As String) As ccQuavitoList
            Dim Abr As Control = S.Open(1)
            ChooseDriver(S, Abr, "Becker, Anna")
            ClickCheck(S, Lst(Abr.Controls.Find("ShiftSel", True)(0), "lvwSel"), 0)
            S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
            S.Pump(500)
            Dim Fares As ccQuavitoList = Lst(Abr, "lvwSelFare")
            For Each Col As Integer In Cols
                ClickCheck(S, Fares, 2, Col)
            Next
            S.OnModal(Function(F As Form)
                          F.Controls.Find(Box, True)(0).Text = Value
                          CType(F.Controls.Find(OkName, True)(0), ccQuavitoButton).QuavitoClickExtern()
                          Return True
                      End Function)
            Fares.SelectedIndex = 2
            S.Key(Fares, Keys.Enter)
            S.OnModal(Nothing)
            Return Fares
        End Function

        ''' <summary>The card trip marked "unbar", then opened, a passenger named and OK pressed; it stays "unbar".</summary>
        <Fact>
        Public Sub CardTripMarkedUnbar_OpenedAndConfirmed_StaysUnbar()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Fares As ccQuavitoList = ConfirmCardTrip(S, {8}, "txtFG", "Meier", "quavitoOK")
                        Assert.True(Fares.Rows(2).ListItem(8).Checked)
                    End Sub)
            End Using
        End Sub

        ''' <summary>The card trip made a courier run ("Bote") and marked "unbar", then opened, a cost centre entered and
        ''' OK pressed; it stays "unbar".</summary>
        <Fact>
        Public Sub CourierTripMarkedUnbar_OpenedAndConfirmed_StaysUnbar()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Fares As ccQuavitoList = ConfirmCardTrip(S, {7, 8}, "txtKst", "4711", "tmxOK")
                        Assert.True(Fares.Rows(2).ListItem(7).Checked)
                        Assert.True(Fares.Rows(2).ListItem(8).Checked)
                    End Sub)
            End Using
        End Sub

        ''' <summary>
        ''' Jonas Schulz's shift of 03.11.2026 with a trip without taximeter of 23.40 that holds a tip of 2.00, fuel 45.60
        ''' for 24 l, a tip of 6.50, a car wash of 12.00 and his advance, 20.00 given, saved; opened again, the trip confirmed
        ''' unchanged and saved, it shows and keeps the same figures: each earlier booking is cancelled once and booked anew as it was.
        ''' </summary>
        <Fact>
        Public Sub AccountWithTipTrip_ReopenedAndSavedUnchanged_KeepsItsFiguresAndBookings()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Abr As Control = S.Open(1)
                        ChooseDriver(S, Abr, "Schulz, Jonas")
                        ClickCheck(S, Lst(Abr.Controls.Find("ShiftSel", True)(0), "lvwSel"), 0)
                        S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
                        S.Pump(500)
                        Dim Fares As ccQuavitoList = Lst(Abr, "lvwSelFare")
                        For Each Entry As String() In {({"P", "txtPrice=23.40", "txtTip=2.00"}), ({"T", "txtPrice=45.60", "txtLiter=24"}), ({"ShiftT", "txtPrice=6.50"}), ({"A", "txtBuch=Waschanlage", "txtPrice=12.00"})}
                            S.OnModal(Function(F As Form)
                                          For Each Field As String In Entry.Skip(1)
                                              F.Controls.Find(Field.Split("="c)(0), True)(0).Text = Field.Split("="c)(1).Replace(".", ",")
                                          Next
                                          CType(F.Controls.Find("quavitoOK", True)(0), ccQuavitoButton).QuavitoClickExtern()
                                          Return True
                                      End Function)
                            S.Key(Fares, If(Entry(0) = "ShiftT", Keys.T Or Keys.Shift, CType([Enum].Parse(GetType(Keys), Entry(0)), Keys)))
                        Next
                        S.OnModal(Nothing)
                        Assert.Equal(Money(23.4D), Money(CDec(Fares.Rows(Fares.Rows.Count - 1).ListItem("betr").Value)))
                        ShiftPagesToSummary(S, Abr, 1)
                        Dim Sums As String() = {Text(Abr, "lblUms"), Text(Abr, "lblTotal")}
                        Abr.Controls.Find("txtGiven", True)(0).Text = Money(20D)
                        S.Click(Abr.Controls.Find("btnSave", True)(0))
                        S.Pump(500)
                        Dim First As String() = Srv.Rows("accounts.txt").Single(Function(r) r(3) = "2" AndAlso r(2) = "2026")
                        Dim FirstBooks As String()() = Srv.Rows("accountbooks.txt").Where(Function(r) r(1) = First(1)).ToArray

                        ChooseDriver(S, Abr, "Schulz, Jonas")
                        Dim Accounts As ccQuavitoList = Lst(Abr.Controls.Find("AbrSel", True)(0), "lvwSel")
                        Accounts.SelectedIndex = 0
                        S.Key(Accounts, Keys.Enter)
                        S.Pump(1500)
                        S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
                        S.Pump(500)
                        Assert.Equal(Money(23.4D), Money(CDec(Fares.Rows(Fares.Rows.Count - 1).ListItem("betr").Value)))
                        ' The trip opened, only its passenger named and OK pressed: 23.40 = 21.40 + 2.00, the row keeps 23.40.
                        Dim Shown As String() = Nothing
                        S.OnModal(Function(F As Form)
                                      Shown = {Text(F, "txtPrice"), Text(F, "txtTourPrice"), Text(F, "txtTip")}
                                      F.Controls.Find("txtFG", True)(0).Text = "Meier"
                                      CType(F.Controls.Find("quavitoOK", True)(0), ccQuavitoButton).QuavitoClickExtern()
                                      Return True
                                  End Function)
                        Fares.SelectedIndex = Fares.Rows.Count - 1
                        S.Key(Fares, Keys.Enter)
                        S.OnModal(Nothing)
                        Assert.Equal({Money(23.4D), Money(21.4D), Money(2D)}, Shown)
                        Assert.Equal(Money(23.4D), Money(CDec(Fares.Rows(Fares.Rows.Count - 1).ListItem("betr").Value)))
                        ShiftPagesToSummary(S, Abr, 1)
                        Assert.Equal(Sums, {Text(Abr, "lblUms"), Text(Abr, "lblTotal")})
                        S.Click(Abr.Controls.Find("btnSave", True)(0))
                        S.Pump(500)
                        Dim Again As String() = Srv.Rows("accounts.txt").Single(Function(r) r(3) = "2" AndAlso r(2) = "2026")
                        Dim Books As String()() = Srv.Rows("accountbooks.txt").Where(Function(r) r(1) = First(1)).ToArray
                        Assert.Equal(First.Skip(5).Take(8), Again.Skip(5).Take(8))
                        ' In force: the bookings as first saved (type, date, label, amounts); no booking cancelled twice.
                        Dim InForce As Func(Of String()(), String()) = Function(Rows) Rows.Where(Function(r) r(16) = "0" AndAlso r(17) = "-1").Select(Function(r) String.Join("|", r.Skip(4).Take(12))).OrderBy(Function(x) x).ToArray
                        Assert.Equal(InForce(FirstBooks), InForce(Books))
                        Dim Cancelled As String() = Books.Where(Function(r) r(17) <> "-1").Select(Function(r) r(17)).ToArray
                        Assert.Equal(Cancelled.Distinct, Cancelled)
                    End Sub)
            End Using
        End Sub

        ''' <summary>
        ''' Jonas Schulz's advance of 50.00 (his wage data) is booked on the wage page of his shift (88.05) as it opens;
        ''' Anna Becker, accounted next in the same session, has no advance: her shift of 81.89 gets no deduction.
        ''' </summary>
        <Fact>
        Public Sub AdvanceOfOneDriver_NotBookedOnTheNextDriversShift()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Abr As Control = S.Open(1)
                        For Each Drv As String() In {({"Schulz, Jonas", "38.05"}), ({"Becker, Anna", "81.89"})}
                            ChooseDriver(S, Abr, Drv(0))
                            ClickCheck(S, Lst(Abr.Controls.Find("ShiftSel", True)(0), "lvwSel"), 0)
                            S.Click(Abr.Controls.Find("tmxBtnNext", True)(0))
                            S.Pump(500)
                            ShiftPagesToSummary(S, Abr, 1)
                            Assert.Equal(Money(Decimal.Parse(Drv(1), Globalization.CultureInfo.InvariantCulture)), Text(Abr, "lblTotal"))
                            Abr.Controls.Find("txtGiven", True)(0).Text = Money(20D)
                            S.Click(Abr.Controls.Find("btnSave", True)(0))
                            S.Pump(500)
                        Next
                    End Sub)
            End Using
        End Sub

        ''' <summary>
        ''' "Weiter" with no driver chosen is greyed and Ctrl+W leaves the driver page open (no step without a driver).
        ''' </summary>
        <Fact>
        Public Sub NoDriverChosen_WeiterLeavesTheDriverPageOpen()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Abr As Control = S.Open(1)
                        Assert.False(Abr.Controls.Find("tmxBtnNext", True)(0).Enabled)
                        S.Key(Abr.Controls("tmxMove"), Keys.Control Or Keys.W)
                        S.Pump(500)
                        Assert.True(Abr.Controls("ucPSel2a").Visible)
                        Assert.False(Abr.Controls.Find("ShiftSel", True)(0).Visible)
                    End Sub)
            End Using
        End Sub

        ''' <summary>
        ''' A shift chosen by mistake and unchosen again: with no shift chosen the shift page says so and refuses to go
        ''' on (Weiter greyed, Ctrl+W does nothing), and no account is written.
        ''' </summary>
        <Fact>
        Public Sub NoShiftChosen_ShiftPageRefusesToGoOn()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Abr As Control = S.Open(1)
                        ChooseDriver(S, Abr, "Schulz, Jonas")
                        Dim Shifts As ccQuavitoList = Lst(Abr.Controls.Find("ShiftSel", True)(0), "lvwSel")
                        ClickCheck(S, Shifts, 0)
                        Assert.True(Abr.Controls.Find("tmxBtnNext", True)(0).Enabled)
                        ClickCheck(S, Shifts, 0)
                        Assert.Equal("0 Schicht(en) gewählt, Umsatz: " & Money(0D), Text(Abr.Controls.Find("ShiftSel", True)(0), "lblSum"))
                        Assert.False(Abr.Controls.Find("tmxBtnNext", True)(0).Enabled)
                        S.Key(Abr.Controls("tmxMove"), Keys.Control Or Keys.W)
                        S.Pump(500)
                        Assert.True(Abr.Controls.Find("ShiftSel", True)(0).Visible)
                        Assert.False(Abr.Controls.Find("ucShtDta2", True)(0).Visible)
                    End Sub)
                Assert.DoesNotContain(Srv.Rows("accounts.txt"), Function(r) r(3) = "2" AndAlso r(2) = "2026")
            End Using
        End Sub

        ''' <summary>The bookings of a cash book that the server does not know: the refused request is reported as failed, not as a load without a list.</summary>
        <Fact>
        Public Sub CashBookBookings_UnknownBook_ReportedAsFailed()
            Using Srv As New StandInServer()
                Dim Loaded As Object = Nothing
                ClientSession.Run(Srv, Sub(S) Loaded = S.Gateway.GetType.GetMethod("QuavariaGetBuchList", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(S.Gateway, {4711}))
                Assert.False(CBool(Loaded))
            End Using
        End Sub

    End Class

End Namespace
