Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P019_IxnoRio

    ''' <summary>
    ''' The repair of an unfinished shift (shift sheets, 108, behind the tariff that the test grants): Elif Wagner's
    ''' December 2025 shift 11 of vehicle 3 lacks its end; frmShiftRepair shows its start from the taximeter's totals
    ''' and the end from the report at the start of the vehicle's next shift (12), which the user corrects.
    ''' </summary>
    Public Class ShiftRepairTests

        ''' <summary>The repair screen of the unfinished shift: Change sets the end's date and odometer as the user
        ''' types them, then "Übernehmen" is pressed and the question answered Yes; Shown gets both sides as shown
        ''' first (date, km, occupied km, hirings, fares, supplements, turnover at 7 %), After the list's rows once
        ''' the screen is closed.</summary>
        Private Shared Sub Repair(ByVal Srv As StandIn.StandInServer, ByVal EndDate As String, ByVal EndKm As String, ByVal Shown As List(Of String), ByVal After As List(Of String), ByVal Messages As List(Of String))
            StandIn.ClientSession.Run(Srv,
                Sub(S)
                    Dim Disp As ccQuavitoList = ShiftsTests.ShiftList(S, "Wagner", "Dezember")
                    Dim Done As Boolean = False
                    S.OnModal(Function(F As Form)
                                  If TypeOf F Is IxnoRio.frmShiftRepair Then
                                      F.BeginInvoke(Sub()
                                                        Dim Box As Func(Of String, Control) = Function(n) F.Controls.Find(n, True)(0)
                                                        S.WaitFor(Function() CType(Box("txtKmTe"), ccQuavitoTextBoxDec).Value > 0)
                                                        For Each Side As String In {"S", "E"}
                                                            Shown.Add(String.Join(" | ", {"txtDat", "txtKmT", "txtKmB", "txtTour", "TxtUms", "TxtZu", "txtTim2"}.Select(Function(n) Box(n & Side).Text)))
                                                        Next
                                                        Box("txtDatE").Text = EndDate
                                                        Box("txtKmTe").Text = EndKm
                                                        S.Click(Box("quavitoBtnOk"))
                                                        If F.Visible Then S.Click(Box("quavitoBtnClose"))
                                                        Done = True
                                                    End Sub)
                                  ElseIf F.Text.StartsWith("ACHTUNG:") Then
                                      F.BeginInvoke(Sub() S.MouseClick(F.Controls.Find("btn1", True)(0)))
                                  Else
                                      Return False
                                  End If
                                  Return True
                              End Function)
                    Disp.SelectedIndex = Enumerable.Range(0, Disp.Rows.Count).First(Function(i) ShiftsTests.RowText(Disp.Rows(i)).StartsWith("!"))
                    S.Messages.Clear()
                    S.Key(Disp, Keys.Enter)
                    S.WaitFor(Function() Done)
                    Messages.AddRange(S.Messages)
                    After.AddRange(Disp.Rows.Cast(Of QuavitoCcListRow).Select(AddressOf ShiftsTests.RowText))
                End Sub, WorkYear:=2025)
        End Sub

        ''' <summary>Both sides filled from the taximeter's reports; the end corrected to 14:30 and 20.160 km is
        ''' written back with the shift's own figures (the end's totals less the start's), and the list shows the
        ''' shift as complete.</summary>
        <Fact>
        Public Sub UnfinishedShift_RepairedFromTheReports_WrittenBackAndComplete()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Shown As New List(Of String), After As New List(Of String), Messages As New List(Of String)
                Repair(Srv, "04.12.2025 14:30", "20160", Shown, After, Messages)
                Assert.Equal({"04.12.2025 06:00 | 20.110,000 | 30,600 | 3 | 79,29 | 1,50 | 80,79",
                              "05.12.2025 06:00 | 20.185,000 | 60,200 | 6 | 156,58 | 3,00 | 159,58"}, Shown)
                Assert.Equal({"Die Schichtreparatur wurde durchgeführt"}, Messages)
                Dim Shift11 As String() = Srv.Rows("shifts.txt").First(Function(r) r(0) = "Test" AndAlso r(1) = "11")
                Assert.Equal("2025-12-04 14:30:00", Shift11(5))
                Assert.Equal({20110D, 20160D, 29.6D, 3D, 77.29D, 1.5D}, Shift11.Skip(6).Take(6).Select(Function(v) Decimal.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray)
                Assert.Equal("1", Shift11(16))
                Assert.Equal(3, After.Count)
                Assert.Contains(After, Function(r) r.StartsWith(" | 12/04/2025") AndAlso r.Contains("| 78.79 | 78.79 | 50 |"))
                Assert.DoesNotContain(After, Function(r) r.StartsWith("!"))
            End Using
        End Sub

        ''' <summary>An end typed before the shift's start is refused by the server with its message; the shift stays
        ''' unfinished.</summary>
        <Fact>
        Public Sub UnfinishedShift_EndBeforeStart_Refused()
            Using Srv As New StandIn.StandInServer(GrantTariff:=True)
                Dim Shown As New List(Of String), After As New List(Of String), Messages As New List(Of String)
                Repair(Srv, "03.12.2025 14:00", "20160", Shown, After, Messages)
                Assert.Equal(2, Shown.Count)
                Assert.Equal({"Das Schichtende muss nach dem Beginn und der km-Stand nicht unter dem des Beginns liegen."}, Messages)
                Assert.DoesNotContain("Die Schichtreparatur wurde durchgeführt", Messages)
                Dim Shift11 As String() = Srv.Rows("shifts.txt").First(Function(r) r(0) = "Test" AndAlso r(1) = "11")
                Assert.Equal({"", "0"}, {Shift11(5), Shift11(16)})
                Assert.Contains(After, Function(r) r.StartsWith("!"))
            End Using
        End Sub

    End Class

End Namespace
