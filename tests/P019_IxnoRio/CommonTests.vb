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

                        Assert.Equal({"Neues Personal anlegen", "Becker, Anna", "Schulz, Jonas", "Hoffmann, Marek"}, Before)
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
                Assert.Equal({"P-Schein | Becker, Anna | 2027-01-31", "Hauptuntersuchung | B-TX 102 | 2027-02-28"}, Rows)

                Dim Messages As List(Of String) = Nothing
                ClientSession.Run(Srv,
                    Sub(S)
                        S.Open(113)
                        Messages = S.Messages
                    End Sub, WorkYear:=2025)
                Assert.Contains("Derzeit liegen keine aktuellen Termine vor", Messages)
            End Using
        End Sub

    End Class

End Namespace
