Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit
Imports Tests.StandIn

Namespace P019_IxnoRio

    ''' <summary>
    ''' The cash book (entry 3, ucQuavariaMain) against the data-server stand-in, as a user works it: its tabs, their
    ''' fields and buttons. Sample data (work year 2026): cash book 1000 of customer Test with 276.20 carried over
    ''' from 2025 and 17.00 paid out on 2026-11-02, so 259.20 in hand.
    ''' </summary>
    Public Class QuavariaTests

        ''' <summary>A new account on "Konten", then a payment against it on "Buchen": both written back, the account
        ''' offered as contra account, the booking saved once, and the list shows it on top with the new balance.</summary>
        <Fact>
        Public Sub AccountAndBooking_Saved_ListShowsNewBalance()
            Using Srv As New StandInServer()
                Dim Top As QuavitoCcListRow = Nothing
                Run(Srv,
                    Sub(S)
                        Dim Scr As Control = S.Open(3)
                        Dim Kto As Control = ShowTab(S, Scr, 6, "QuavariaKto")
                        Part(Of ccQuavitoTextBoxInt32)(Kto, "txtKtoNr").Value = 4650
                        Part(Of ccQuavitoTextBox)(Kto, "txtKtoBez").Text = "Bewirtung"
                        S.MouseClick(Part(Of ccQuavitoButton)(Kto, "quavitoBtnOk"))
                        Assert.Contains(Part(Of ccQuavitoList)(Kto, "lvwSel").Rows.Cast(Of QuavitoCcListRow), Function(r) CStr(r("Bez").Value) = "Bewirtung")

                        Dim Man As Control = ShowTab(S, Scr, 1, "QuavariaMan")
                        Enter(S, Man, #11/20/2026#, "Kaffee für Gäste", 0D, 12.5D, 4650)
                        S.MouseClick(Part(Of ccQuavitoButton)(Man, "tmxBtnOK"))
                        Top = Part(Of ccQuavitoList)(Man, "lvwSel").Rows(0)
                    End Sub)

                Assert.Equal("Kaffee für Gäste", Top("Txt").Value)
                Assert.Equal(12.5D, CDec(Top("Ausg").Value))
                Assert.Equal(246.7D, CDec(Top("Best").Value))
                Assert.Equal("04650 Bewirtung", Top("Konto").Value)
                Dim Acc As String() = Srv.Rows("quavaria_accounts.txt").Single(Function(r) r(4) = "Bewirtung")
                Dim Bk As String() = Srv.Rows("quavaria_bookings.txt").Single(Function(r) r(5) = "Kaffee für Gäste")
                Assert.Equal({"Test", "4650"}, {Acc(0), Acc(2)})
                Assert.Equal({"Test", "1", "2026-11-20", "1", Acc(1)}, {Bk(0), Bk(2), Bk(3), Bk(6), Bk(7)})
                Assert.Equal({0D, 12.5D}, {Num(Bk(8)), Num(Bk(9))})
            End Using
        End Sub

        ''' <summary>"Abschlüsse": the month closing of November is made and listed, the bookings list starts from it;
        ''' a second closing for the same day is refused with the server's reason.</summary>
        <Fact>
        Public Sub Closing_MadeAndListed_SameDayAgainRefused()
            Using Srv As New StandInServer()
                Dim Closing As QuavitoCcListRow = Nothing, Carry As QuavitoCcListRow = Nothing, BookRows As Integer = 0
                Dim Messages As List(Of String) = Nothing
                Run(Srv,
                    Sub(S)
                        S.OnModal(Function(F) F.Text = "Abschluss erstellen" AndAlso Answer(F, "Yes", "Ja"))
                        Dim Scr As Control = S.Open(3)
                        Dim Abs As Control = ShowTab(S, Scr, 3, "QuavariaAbschl")
                        Part(Of DateTimePicker)(Abs, "dtpClose").Value = #11/30/2026#
                        S.MouseClick(Part(Of ccQuavitoButton)(Abs, "btnClose"))
                        Closing = Part(Of ccQuavitoList)(Abs, "lvwSel").Rows(0)
                        S.MouseClick(Part(Of ccQuavitoButton)(Abs, "btnClose"))
                        Messages = S.Messages
                        Dim Man As Control = ShowTab(S, Scr, 1, "QuavariaMan")
                        BookRows = Part(Of ccQuavitoList)(Man, "lvwSel").Rows.Count
                        Carry = Part(Of ccQuavitoList)(Man, "lvwSel").Rows(0)
                    End Sub)

                Assert.Equal({#11/30/2026#, "Monatsabschluss", 259.2D}, {Closing("Datum").Value, Closing("Abschluss").Value, CDec(Closing("Saldo").Value)})
                Dim Made As String() = Srv.Rows("quavaria_closings.txt").Last
                Assert.Equal(2, Srv.Rows("quavaria_closings.txt").Length)
                Assert.Contains("Fehler beim Erstellen des Abschlusses", Messages)
                Assert.Equal({"Test", "1", "2026-11-30", "2111"}, {Made(0), Made(2), Made(3), Made(4)})
                Assert.Equal({300D, 40.8D}, {Num(Made(5)), Num(Made(6))})
                Assert.Equal(1, BookRows)
                Assert.Equal("Übertrag aus Monatsabschluss vom 30.11.2026", Carry("Txt").Value)
                Assert.Equal(259.2D, CDec(Carry("Best").Value))
            End Using
        End Sub

        ''' <summary>"Datenübernahme": a driver account that the driver accounting saved is listed, taken over into the
        ''' cash book as one booking of the cash handed over, and then no longer offered.</summary>
        <Fact>
        Public Sub DriverAccount_TakenOver_BookedOnce()
            Using Srv As New StandInServer()
                ' A driver account as the driver accounting (entry 1) saves it.
                Dim Accounts As DataServer.DataFile = DataServer.DataStore.Table("accounts.txt")
                Dim Saved As DataServer.DataRecord = Accounts.AddNew("Test")
                Saved("year") = "2026" : Saved("driver") = "1" : Saved("date") = "2026-11-03 10:00:00"
                Saved("turnover") = "150.40" : Saved("total") = "100.00" : Saved("given") = "98.60" : Saved("rest") = "1.40"
                Accounts.Save()
                Dim Offered As QuavitoCcListRow = Nothing, LeftOver As Integer = -1, Top As QuavitoCcListRow = Nothing
                Run(Srv,
                    Sub(S)
                        Dim Scr As Control = S.Open(3)
                        Dim Xchg As Control = ShowTab(S, Scr, 2, "QuavariaXchg")
                        Offered = Part(Of ccQuavitoList)(Xchg, "LvwSel").Rows.Cast(Of QuavitoCcListRow).Single
                        S.MouseClick(Part(Of ccQuavitoButton)(Xchg, "quavitoBtnOK"))
                        LeftOver = Part(Of ccQuavitoList)(Xchg, "LvwSel").Rows.Count
                        Top = Part(Of ccQuavitoList)(ShowTab(S, Scr, 1, "QuavariaMan"), "lvwSel").Rows(0)
                    End Sub)

                Assert.Equal("Becker, Anna", Offered("Pnme").Value)
                Assert.Equal({150.4D, 1.4D}, {CDec(Offered("Betr").Value), CDec(Offered("Rest").Value)})
                Assert.Equal(0, LeftOver)
                Assert.Equal("Fahrerabrechnung Becker, Anna", Top("Txt").Value)
                Assert.Equal(357.8D, CDec(Top("Best").Value))
                Dim Bk As String() = Srv.Rows("quavaria_bookings.txt").Single(Function(r) r(16) = Saved("id"))
                Assert.Equal({"2026-11-03", "1", "2"}, {Bk(3), Bk(6), Bk(7)})
                Assert.Equal(98.6D, Num(Bk(8)))
            End Using
        End Sub

        ''' <summary>A booking text saved on "Buchungstexte" with the cursor on "Konto", then called up with "/2" on
        ''' "Buchen": the cursor goes to the contra account, so the number typed next books the payment on that account.</summary>
        <Fact>
        Public Sub BookingText_CursorOnAccount_TypedNumberIsContraAccount()
            Using Srv As New StandInServer()
                Dim Typed As Control = Nothing
                Run(Srv,
                    Sub(S)
                        Dim Scr As Control = S.Open(3)
                        Dim Txt As Control = ShowTab(S, Scr, 5, "QuavariaBtxt")
                        Part(Of ccQuavitoTextBoxInt32)(Txt, "txtNr").Value = 2
                        Part(Of ccQuavitoTextBox)(Txt, "txtBTxt").Text = "Toner"
                        Part(Of ccQuavitoTextBoxDec)(Txt, "txtAusg").Value = 8.9D
                        S.MouseClick(Part(Of ccQuavitoCheck)(Txt, "CcQuavitoCheck6"))
                        S.MouseClick(Part(Of ccQuavitoButton)(Txt, "btnQuavitoOk"))

                        Dim Man As Control = ShowTab(S, Scr, 1, "QuavariaMan")
                        Part(Of ccQuavitoTextBoxDate)(Man, "tmxTxtDte").Value = #11/20/2026#
                        Dim BTxt As ccQuavitoTextBox = Part(Of ccQuavitoTextBox)(Man, "tmxTxtBTxt")
                        BTxt.Text = "/2"
                        Leave(BTxt)
                        S.Pump(100)
                        Typed = BTxt.Parent.Controls.Cast(Of Control).Single(Function(c) c.Focused)
                        Typed.Text = "4930"
                        Leave(Typed)
                        S.MouseClick(Part(Of ccQuavitoButton)(Man, "tmxBtnOK"))
                    End Sub)

                Assert.Equal("tmxIntGKTO", Typed.Name)
                Dim Bk As String() = Srv.Rows("quavaria_bookings.txt").Single(Function(r) r(5) = "Toner")
                Assert.Equal({"1", "3"}, {Bk(6), Bk(7)})
                Assert.Equal({8.9D, 0D}, {Num(Bk(9)), Num(Bk(10))})
            End Using
        End Sub

        ''' <summary>"Buchen" without an amount: the screen refuses it and nothing is written.</summary>
        <Fact>
        Public Sub Booking_WithoutAmount_Refused()
            Using Srv As New StandInServer()
                Dim Before As Integer = Srv.Rows("quavaria_bookings.txt").Length
                Dim Messages As List(Of String) = Nothing
                Run(Srv,
                    Sub(S)
                        Dim Man As Control = ShowTab(S, S.Open(3), 1, "QuavariaMan")
                        Enter(S, Man, #11/20/2026#, "Porto", 0D, 0D, 4930)
                        S.MouseClick(Part(Of ccQuavitoButton)(Man, "tmxBtnOK"))
                        Messages = S.Messages
                    End Sub)

                Assert.Contains("Buchen nicht möglich!", Messages)
                Assert.Equal(Before, Srv.Rows("quavaria_bookings.txt").Length)
            End Using
        End Sub

        ''' <summary>Work year 2025 (its closing taken back): a booking dated in it, the date confirmed with Enter, is saved
        ''' on that day, and the date field keeps the day for the next booking.</summary>
        <Fact>
        Public Sub Booking_InOtherWorkYear_SavedAndDateCarriedOver()
            Using Srv As New StandInServer()
                Dim Closings As DataServer.DataFile = DataServer.DataStore.Table("quavaria_closings.txt")
                Closings.Rows.Clear()
                Closings.Save()
                Dim Carried As String = Nothing
                Run(Srv,
                    Sub(S)
                        Dim Man As Control = ShowTab(S, S.Open(3), 1, "QuavariaMan")
                        Enter(S, Man, #12/20/2025#, "Wagenwäsche", 0D, 15D, 4930)
                        S.Key(Part(Of ccQuavitoTextBoxDate)(Man, "tmxTxtDte"), Keys.Enter)
                        S.MouseClick(Part(Of ccQuavitoButton)(Man, "tmxBtnOK"))
                        Carried = Part(Of ccQuavitoTextBoxDate)(Man, "tmxTxtDte").Text
                    End Sub, WorkYear:=2025)

                Assert.Equal("20.12.2025", Carried)
                Assert.Equal("2025-12-20", Srv.Rows("quavaria_bookings.txt").Single(Function(r) r(5) = "Wagenwäsche")(3))
            End Using
        End Sub

#Region " Helpers "

        Private Shared Function Num(ByVal Text As String) As Decimal
            Return Decimal.Parse(Text, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Part(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
            Return CType(Parent.Controls.Find(Name, True).First(Function(c) TypeOf c Is T), T)
        End Function

        ''' <summary>Selects a tab of the cash book as its tab bar does on a click; the page shown.</summary>
        Private Shared Function ShowTab(ByVal S As ClientSession, ByVal Screen As Control, ByVal Id As Integer, ByVal Page As String) As Control
            Part(Of ccQuavitoTabBar)(Screen, "quavitoTab").QuavitoSetToFunctionID(Id)
            S.Pump(300)
            Dim Shown As Control = Part(Of Control)(Screen, Page)
            Assert.True(Shown.Visible)
            Return Shown
        End Function

        ''' <summary>Fills the booking fields and leaves the contra account number, as the user does.</summary>
        Private Shared Sub Enter(ByVal S As ClientSession, ByVal Man As Control, ByVal Day As Date, ByVal Text As String, ByVal [In] As Decimal, ByVal Out As Decimal, ByVal Contra As Integer)
            Part(Of ccQuavitoTextBoxDate)(Man, "tmxTxtDte").Value = Day
            Part(Of ccQuavitoTextBox)(Man, "tmxTxtBTxt").Text = Text
            Part(Of ccQuavitoTextBoxDec)(Man, "tmxDecEin").Value = [In]
            Part(Of ccQuavitoTextBoxDec)(Man, "tmxDecAus").Value = Out
            Dim Gkto As ccQuavitoTextBoxInt32 = Part(Of ccQuavitoTextBoxInt32)(Man, "tmxIntGKTO")
            Gkto.Value = Contra
            Leave(Gkto)
            S.Pump(100)
        End Sub

        ''' <summary>Leaving a field: its Validating and Validated, as the focus moving on raises them (a window under
        ''' Xvfb without a window manager never gets the focus).</summary>
        Private Shared Sub Leave(ByVal Ctl As Control)
            GetType(Control).GetMethod("OnValidating", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Ctl, {New System.ComponentModel.CancelEventArgs})
            GetType(Control).GetMethod("OnValidated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Ctl, {EventArgs.Empty})
        End Sub

        ''' <summary>
        ''' Runs Body in a client logged in to Srv and goes back to the overview before the client closes.
        ''' </summary>
        Private Shared Sub Run(ByVal Srv As StandInServer, ByVal Body As Action(Of ClientSession), Optional ByVal WorkYear As Integer = 2026)
            ClientSession.Run(Srv,
                Sub(S)
                    Body(S)
                    S.Open(0)
                End Sub, WorkYear)
        End Sub

        ''' <summary>Presses the button of a message box whose text is one of these.</summary>
        Private Shared Function Answer(ByVal F As Form, ParamArray Texts As String()) As Boolean
            Dim Btn As Button = F.Controls.OfType(Of Button).FirstOrDefault(Function(b) Texts.Contains(b.Text.Replace("&", "")))
            If Btn Is Nothing Then Return False
            Btn.PerformClick()
            Return True
        End Function

#End Region

        ''' <summary>A saved payment chosen from the list on "Buchen" and its amount moved to income: the saved booking
        ''' carries the income alone, no longer the payment.</summary>
        <Fact>
        Public Sub Booking_EditedFromPaymentToIncome_OldAmountCleared()
            Using Srv As New StandInServer()
                Run(Srv,
                    Sub(S)
                        Dim Man As Control = ShowTab(S, S.Open(3), 1, "QuavariaMan")
                        Dim Lst As ccQuavitoList = Part(Of ccQuavitoList)(Man, "lvwSel")
                        Lst.SelectedIndex = Lst.Rows.Cast(Of QuavitoCcListRow).First(Function(r) CStr(r("Txt").Value) = "Briefmarken").Index
                        S.Key(Lst, Keys.Enter)
                        Part(Of ccQuavitoTextBoxDec)(Man, "tmxDecEin").Value = 17D
                        S.MouseClick(Part(Of ccQuavitoButton)(Man, "tmxBtnOK"))
                    End Sub)

                Dim Bk As String() = Srv.Rows("quavaria_bookings.txt").Single(Function(r) r(5) = "Briefmarken")
                Assert.Equal({17D, 0D}, {Num(Bk(8)), Num(Bk(9))})
            End Using
        End Sub

    End Class

End Namespace
