Imports System.Windows.Forms
Imports Tests.StandIn
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P019_IxnoRio

    ''' <summary>
    ''' The general jobs of the overview against the data-server stand-in: work year, password, communication data
    ''' and current appointments, as a user goes through them.
    ''' </summary>
    Public Class CommonTests

        ''' <summary>The names in the driver selection of "Fahrer / Stammdaten" (entry 104).</summary>
        Private Shared Function DriverNames(ByVal S As ClientSession) As String()
            S.Open(104)
            Dim Lst As ccQuavitoList = CType(S.Find(Of Control)("persSel").Controls.Find("lvwSel", True)(0), ccQuavitoList)
            Return Enumerable.Range(0, Lst.Rows.Count).Select(Function(i) CStr(Lst.Rows(i).ListItem(1).Value).Trim).ToArray
        End Function

        <Fact>
        Public Sub Year_ChangedTo2025_DriverSelectionShowsThatYearsDrivers()
            Using Srv As New StandInServer
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Before As String() = DriverNames(S)
                        S.OnModal(Function(F As Form)
                                      If Not TypeOf F Is IxnoRio.frmYearChnge Then Return False
                                      Dim Years As ccQuavitoList = CType(F.Controls("lstYear"), ccQuavitoList)
                                      For I As Integer = 0 To Years.Rows.Count - 1
                                          If CStr(Years.Rows(I).ListItem(0).Value) = "2025" Then Years.SelectedIndex = I
                                      Next
                                      S.MouseClick(F.Controls("btnOK"))
                                      Return True
                                  End Function)
                        S.Open(109)
                        Dim After As String() = DriverNames(S)

                        Assert.Equal({"Neues Personal anlegen", "Becker, Anna", "Hoffmann, Marek", "Schulz, Jonas"}, Before)
                        Assert.Equal({"Neues Personal anlegen", "Becker, Anna", "Schulz, Jonas", "<- Wagner, Elif"}, After)
                    End Sub)
            End Using
        End Sub

        ''' <summary>Entry 113 after "Fahrer / Stammdaten" (which has the appointments read again, TerminLists): frmTermin
        ''' lists the appointments due in the work year; in 2025 there are none and the overview says so.</summary>
        <Fact>
        Public Sub Appointments_ListedForTheWorkYear_NoneIn2025GivesHint()
            Using Srv As New StandInServer
                Dim Rows As New List(Of String)
                ClientSession.Run(Srv,
                    Sub(S)
                        S.OnModal(Function(F As Form)
                                      If Not TypeOf F Is IxnoRio.frmTermin Then Return False
                                      Dim Lst As ccQuavitoList = CType(F.Controls.Find("lvwSel", True)(0), ccQuavitoList)
                                      For I As Integer = 0 To Lst.Rows.Count - 1
                                          With Lst.Rows(I)
                                              Rows.Add(.ListItem(0).Value & " | " & .ListItem(1).Value & " | " & CDate(.ListItem(2).Value).ToString("yyyy-MM-dd"))
                                          End With
                                      Next
                                      S.Click(F.Controls.Find("btnClose", True)(0))
                                      Return True
                                  End Function)
                        S.Open(104)
                        S.Open(113)
                        S.WaitFor(Function() Rows.Count > 0)
                    End Sub)
                ' Birthdays of the next 30 days (Geburtstag) come and go with the calendar.
                Assert.Equal({"P-Schein | Becker, Anna | 2027-01-31", "Hauptuntersuchung | B-TX 102 | 2027-02-28"}, Rows.Where(Function(r) Not r.StartsWith("Geburtstag")))

                Dim Messages As List(Of String) = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(113)
                        Messages = S.Messages
                    End Sub, WorkYear:=2025)
                Assert.Contains("Derzeit liegen keine aktuellen Termine vor", Messages)
            End Using
        End Sub

        ''' <summary>Entry 112: the customer's entries are shown by type; a changed and a new entry are saved to
        ''' comms.txt and shown again after a new login.</summary>
        <Fact>
        Public Sub CommData_ChangedAndAdded_WrittenBackAndShownAfterNewLogin()
            Using Srv As New StandInServer
                Dim Shown As String() = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(112)
                        Shown = {S.Find(Of Control)("quavitoTxtTel1").Text, S.Find(Of Control)("quavitoTxtMail1").Text, S.Find(Of Control)("quavitoTxtFax1").Text}
                        S.Find(Of Control)("quavitoTxtTel1").Text = "030 1111111"
                        S.Find(Of Control)("quavitoTxtFax1").Text = "030 2222222"
                        S.Click(S.Find(Of Control)("btnSave"))
                    End Sub)
                Assert.Equal({"030 9876543", "buero@taxi-test.example", ""}, Shown)
                Dim Saved As String() = Srv.Rows("comms.txt").Where(Function(r) r(0) = "Test").Select(Function(r) String.Join("|", r.Skip(2).Take(3))).ToArray
                Assert.Equal({"1|Telefon 1|030 1111111", "9|eMail 1|buero@taxi-test.example", "2|Telefax 1|030 2222222"}, Saved)

                ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(112)
                        Shown = {S.Find(Of Control)("quavitoTxtTel1").Text, S.Find(Of Control)("quavitoTxtFax1").Text}
                    End Sub)
                Assert.Equal({"030 1111111", "030 2222222"}, Shown)
            End Using
        End Sub

        ''' <summary>
        ''' Entry 111: the new password is confirmed and stored (its hash in users.txt); the client logs out and asks for
        ''' the new login, where the old password is refused (1009, the dialog stays open) and the new one taken.
        ''' </summary>
        <Fact>
        Public Sub Password_Changed_OldOneRefusedAtNextLogin_NewOneTaken()
            Using Srv As New StandInServer
                Dim LogIns As Integer = 0
                Dim Relogged As Boolean = False
                Dim Messages As List(Of String) = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        S.OnModal(Function(F As Form)
                                      Select Case True
                                          Case TypeOf F Is IxnoRio.frmPwdChange
                                              F.Controls("txtPwd1").Text = "neues1234"
                                              F.Controls("txtPwd2").Text = "neues1234"
                                              F.BeginInvoke(Sub() S.MouseClick(F.Controls("btnSave")))
                                          Case F.Text = "Möchten Sie das neue Passwort endgültig übernehmen?"
                                              F.BeginInvoke(Sub() S.MouseClick(F.Controls.Find("btn1", True)(0)))
                                          Case TypeOf F Is IxnoRio.frmPwdWait
                                          Case TypeOf F Is IxnoRio.frmLogIn
                                              F.Controls("txtUsrNme").Text = "chef"
                                              F.BeginInvoke(Sub()
                                                                F.Controls("txtPwd").Text = "taxi"
                                                                S.Click(F.Controls("BtnLogIn"))
                                                                LogIns += 1
                                                                F.Controls("txtPwd").Text = "neues1234"
                                                                S.Click(F.Controls("BtnLogIn"))
                                                                LogIns += 1
                                                            End Sub)
                                          Case Else
                                              Return False
                                      End Select
                                      Return True
                                  End Function)
                        S.Open(111)
                        S.WaitFor(Function() LogIns = 2 AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(F) F.Modal))
                        Relogged = S.Gateway IsNot Nothing
                        Messages = S.Messages
                    End Sub)
                Assert.Contains(Messages, Function(M) M.StartsWith("Das neue Passwort wurde übernommen."))
                Assert.Contains(Messages, Function(M) M.Contains("1009") AndAlso M.Contains("Das Passwort ist falsch."))
                Assert.True(Relogged)
                Dim Hash As String = New Weltenor.Server.Clients.TmxDbSvrConn().GenPwdHsh("neues1234")
                Assert.Equal({"Test", "chef", Hash, "1"}, Srv.Rows("users.txt")(0))
            End Using
        End Sub

        ''' <summary>Entry 105: the port emptied on "Netzwerk" and the settings saved there are written, the empty port
        ''' as the 0 that the port box itself makes of it.</summary>
        <Fact>
        Public Sub Settings_PortEmptied_SavedAsZero()
            Using Srv As New StandInServer
                Dim Written As String() = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        Dim Nw As Control = S.Open(105).Controls("NwSets")
                        Nw.Controls.Find("txtPort", True)(0).Text = ""
                        Nw.Controls.Find("txtClt", True)(0).Text = "Zweit"
                        S.Click(Nw.Controls.Find("quavitoBtnOK", True)(0))
                        Written = IO.File.ReadAllLines(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "NwSetts.txt"))
                    End Sub)
                Assert.Equal({"xS = 127.0.0.1:0", "Zweit"}, Written.Take(2))
            End Using
        End Sub

    End Class

End Namespace
