Imports System.Globalization
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit
Imports Tests.StandIn

Namespace P019_IxnoRio

    ''' <summary>
    ''' "Fahrer / Stammdaten" (104, ucStdPers2 and its tabs) and "Fahrer-Webzugang" (115, ucPersWebAcc) against the
    ''' data-server stand-in, used through their own lists, fields and buttons. The client is a German program:
    ''' its date boxes read and write dates as the German culture does, so the screens run under it.
    ''' </summary>
    Public Class PersonalTests

        ''' <summary>Chooses the driver in a driver selection (ucPSel2a) as the user does: marks the row, Enter.</summary>
        Private Shared Sub ChooseDriver(ByVal S As ClientSession, ByVal Name As String)
            Dim Lst As ccQuavitoList = CType(S.Find(Of Control)("persSel").Controls.Find("lvwSel", True)(0), ccQuavitoList)
            Dim Row As Func(Of QuavitoCcListRow) = Function() Lst.DisplayedRows.Cast(Of QuavitoCcListRow).FirstOrDefault(Function(r) r.ListItem(1).Value.ToString.Trim = Name)
            S.WaitFor(Function() Row() IsNot Nothing)
            Lst.SelectedRow = Row()
            S.Key(Lst, Keys.Enter)
        End Sub

        ''' <summary>A mouse click on the tab with this number (the tabs lie in a row, 12 pixels apart).</summary>
        Private Shared Sub ClickTab(ByVal S As ClientSession, ByVal Nr As Integer)
            Dim Bar As ccQuavitoTabBar = S.Find(Of ccQuavitoTabBar)("quavitoTab")
            Dim X As Integer = (Nr - 1) * (Bar.ItemWidth + 12) + Bar.ItemWidth \ 2
            GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Bar, {New MouseEventArgs(MouseButtons.Left, 1, X, 30, 0)})
            S.Pump(300)
        End Sub

        Private Shared Function Driver(ByVal Srv As StandInServer, ByVal ID As String) As String()
            Return Srv.Rows("drivers.txt").First(Function(r) r(0) = "Test" AndAlso r(1) = ID)
        End Function

        <Fact>
        Public Sub Driver_ReadAndEdit_WrittenBackAndShownAfterNewLogin()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   ChooseDriver(S, "Becker, Anna")
                                   Assert.Equal("Becker", S.Find(Of Control)("txtNachname").Text)
                                   Assert.Equal("101", S.Find(Of Control)("txtPersNr").Text)
                                   S.Find(Of Control)("txtVornamen").Text = "Anna-Lena"
                                   S.Click(S.Find(Of Control)("PersMainData").Controls.Find("btnSave", True)(0))
                                   S.WaitFor(Function() S.Find(Of Control)("persSel").Visible)
                               End Sub)
                Assert.Equal({"Becker", "Anna-Lena", "2020-01-01"}, Driver(Srv, "1").Skip(3).Take(3))
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   ChooseDriver(S, "Becker, Anna-Lena")
                                   Assert.Equal("Anna-Lena", S.Find(Of Control)("txtVornamen").Text)
                               End Sub)
            End Using
        End Sub

        ''' <summary>The forms' font as fonts.conf maps it (FONTCONFIG_FILE): the screens keep their designed size, and
        ''' the "Termine" tab's save button lies inside the page, above the page's mover.</summary>
        <Fact>
        Public Sub Appointments_SaveButton_VisibleAboveTheMover()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                                   Dim Page As Control = S.Open(104)
                                   ChooseDriver(S, "Schulz, Jonas")
                                   ClickTab(S, 5)
                                   Dim Btn As Control = S.Find(Of Control)("PersTermData").Controls.Find("btnSave", True)(0)
                                   Dim Shown As Drawing.Rectangle = Btn.RectangleToScreen(Btn.ClientRectangle)
                                   Assert.True(Page.Parent.RectangleToScreen(Page.Parent.ClientRectangle).Contains(Shown), Shown.ToString)
                                   Assert.True(Shown.Bottom <= S.Find(Of Control)("quavitoMover").RectangleToScreen(Drawing.Rectangle.Empty).Top, Shown.ToString)
                               End Sub)
            End Using
        End Sub

        ''' <summary>The page's own check: without a last name nothing is sent and the record stays.</summary>
        <Fact>
        Public Sub Driver_EmptyLastName_RefusedBeforeSending()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   ChooseDriver(S, "Schulz, Jonas")
                                   S.Find(Of Control)("txtNachname").Text = ""
                                   S.Click(S.Find(Of Control)("PersMainData").Controls.Find("btnSave", True)(0))
                                   S.WaitFor(Function() S.Messages.Contains("Personaldaten"))
                                   Assert.True(S.Find(Of Control)("PersMainData").Visible)
                               End Sub)
                Assert.Equal("Schulz", Driver(Srv, "2")(3))
            End Using
        End Sub

        ''' <summary>"Abrechnung" tab (saving is behind the tariff): after an entry without payout of one driver is
        ''' looked at, the next driver's entry with a payout per shift, chosen and saved unchanged, keeps its payout type.</summary>
        <Fact>
        Public Sub Wage_EntryWithPayoutChosenAfterOneWithout_SavedWithItsPayoutType()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   Dim Page As Control = S.Find(Of Control)("PersLohnData")
                                   Dim Lst As ccQuavitoList = CType(Page.Controls.Find("LvwSel", True)(0), ccQuavitoList)
                                   Dim Payout As ccQuavitoTextBoxDec = CType(Page.Controls.Find("txtBetrAb", True)(0), ccQuavitoTextBoxDec)
                                   Dim ChooseEntry As Action = Sub()
                                                                   S.WaitFor(Function() Lst.Rows.Count = 1)
                                                                   GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Lst,
                                                                       {New MouseEventArgs(MouseButtons.Left, 1, Lst.Headers(0).Start + Lst.ColumnSpace + 20, Lst.DataRectangle.Y + Lst.ItemHeight \ 2, 0)})
                                                                   S.Pump(300)
                                                               End Sub
                                   ChooseDriver(S, "Becker, Anna")
                                   ClickTab(S, 3)
                                   ChooseEntry()
                                   ClickTab(S, 1)
                                   S.OnModal(Function(F As Form)
                                                 If Not F.Text.Contains("verworfen") Then Return False
                                                 S.MouseClick(F.Controls.Find("btn1", True)(0))
                                                 Return True
                                             End Function)
                                   ChooseDriver(S, "Schulz, Jonas")
                                   ClickTab(S, 3)
                                   ChooseEntry()
                                   Assert.Equal(50D, Payout.Value)
                                   S.MouseClick(Page.Controls.Find("btnOK", True)(0))
                                   S.WaitFor(Function() Payout.Value = 0D)
                               End Sub)
                Assert.Equal("2", Srv.Rows("driver_adddata.txt").Single(Function(r) r(0) = "Test" AndAlso r(1) = "2")(6))
            End Using
        End Sub

        ''' <summary>RFID tab: the driver's chip is listed; a new chip replaces it from now on.</summary>
        <Fact>
        Public Sub Rfid_NewChip_ListedFirstAndWrittenBack()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   ChooseDriver(S, "Becker, Anna")
                                   ClickTab(S, 6)
                                   Dim Lst As ccQuavitoList = CType(S.Find(Of Control)("PersRFIDData").Controls.Find("lvwSel", True)(0), ccQuavitoList)
                                   S.WaitFor(Function() Lst.Rows.Count = 2)
                                   Assert.Equal("00A1B2", Lst.Rows(1).ListItem(0).Value.ToString)
                                   S.Find(Of Control)("txtRfID").Text = "00ff01"
                                   S.Click(S.Find(Of Control)("PersRFIDData").Controls.Find("btnSave", True)(0))
                                   S.WaitFor(Function() Lst.Rows.Count = 3)
                                   Assert.Equal({"00FF01", "00A1B2"}, {Lst.Rows(1).ListItem(0).Value.ToString, Lst.Rows(2).ListItem(0).Value.ToString})
                               End Sub)
                Dim Chips As String()() = Srv.Rows("rfid.txt").Where(Function(r) r(2) = "1").ToArray
                Dim NewChip As String() = Chips.Single(Function(r) r(3) = "00FF01")
                Assert.Equal(Date.Today.ToString("yyyy-MM-dd"), NewChip(4).Substring(0, 10))
                Assert.Equal(NewChip(4), Chips.Single(Function(r) r(3) = "00A1B2")(5))
            End Using
        End Sub

        ''' <summary>RFID tab: a chip's start in next year, typed and confirmed with Enter, stays as typed.</summary>
        <Fact>
        Public Sub Rfid_StartInNextYear_KeptAsTyped()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   ChooseDriver(S, "Becker, Anna")
                                   ClickTab(S, 6)
                                   Dim Start As Control = S.Find(Of Control)("txtDteS")
                                   Dim Typed As String = "04.01." & (Date.Today.Year + 1)
                                   Start.Text = Typed
                                   S.Key(Start, Keys.Enter)
                                   Assert.Equal(Typed, Start.Text)
                               End Sub)
            End Using
        End Sub

        ''' <summary>"Termine" tab: the driver's appointment outside the work year (and not to handle) is shown in its slot;
        ''' saving another slot adds that one and keeps the shown one unchanged.</summary>
        <Fact>
        Public Sub Appointments_OutsideTheWorkYear_ShownAndKeptWhenAnotherSlotIsSaved()
            Using Srv As New StandInServer()
                Dim Licence As String() = Srv.Rows("appointments.txt").Single(Function(r) r(1) = "3")
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(104)
                                   ChooseDriver(S, "Schulz, Jonas")
                                   ClickTab(S, 5)
                                   Dim Term As Control = S.Find(Of Control)("PersTermData")
                                   Dim Box As Func(Of String, String, Control) = Function(Slot, Name) Term.Controls(Slot).Controls(Name)
                                   S.WaitFor(Function() Box("chldFS", "txtDte").Text = "30.06.2031")
                                   Box("chldFrei1", "txtDte").Text = "20.01.2027"
                                   Box("chldFrei1", "txtWrn1").Text = "30"
                                   Box("chldFrei1", "txtWrn2").Text = "7"
                                   S.Click(Term.Controls("btnSave"))
                                   S.WaitFor(Function() S.Messages.Contains("Termine gespeichert"))
                               End Sub)
                Dim Rows As String()() = Srv.Rows("appointments.txt").Where(Function(r) r(2) = "2").ToArray
                Assert.Equal(Licence, Rows.Single(Function(r) r(1) = "3"))
                Assert.Equal({"100", "Freier Termin 1", "2027-01-20", "2026-12-21", "2027-01-13", "1"}, Rows.Single(Function(r) r(5) = "100").Skip(5))
            End Using
        End Sub

        ''' <summary>Web access (behind the tariff): shown for the driver; an empty user name is refused, a new
        ''' name and password are stored.</summary>
        <Fact>
        Public Sub WebAccess_ShownRefusedEmptyAndSaved()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                                   S.Open(115)
                                   ChooseDriver(S, "Becker, Anna")
                                   Dim Usr As Control = S.Find(Of Control)("txtUsrNme"), Pwd As Control = S.Find(Of Control)("txtPwd")
                                   S.WaitFor(Function() Usr.Text = "abecker")
                                   Assert.Equal("Paßwort vorhanden", Pwd.Text)
                                   Usr.Text = ""
                                   S.Click(S.Find(Of Control)("chldWebAcc").Controls.Find("btnSave", True)(0))
                                   S.WaitFor(Function() S.Messages.Any(Function(m) m.EndsWith("Bitte geben Sie einen Benutzernamen an.")))
                                   Assert.Equal("abecker", Srv.Rows("webaccess.txt")(0)(3))
                                   Usr.Text = "anna.becker"
                                   Pwd.Text = "geheim1"
                                   S.Click(S.Find(Of Control)("chldWebAcc").Controls.Find("btnSave", True)(0))
                                   S.WaitFor(Function() Srv.Rows("webaccess.txt")(0)(3) = "anna.becker")
                               End Sub)
                Using Sha As SHA1 = SHA1.Create
                    Assert.Equal(Convert.ToBase64String(Sha.ComputeHash(Encoding.Unicode.GetBytes("geheim1"))), Srv.Rows("webaccess.txt")(0)(4))
                End Using
            End Using
        End Sub

    End Class

End Namespace
