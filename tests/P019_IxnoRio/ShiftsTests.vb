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
                        S.Open(108)
                        Pick(S.Find(Of Control)("PersSel"), "Becker")
                        Pick(S.Find(Of Control)("MonSel"), "November")
                        Dim Disp As ccQuavitoList = ShowShifts(S)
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
                        PressEnter(Disp)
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
                        S.Open(108)
                        Pick(S.Find(Of Control)("PersSel"), "Becker")
                        Pick(S.Find(Of Control)("MonSel"), "November")
                        Dim Disp As ccQuavitoList = ShowShifts(S)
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
                        PressEnter(Disp)
                        S.WaitFor(Function() Disp.Rows.Count = 1)
                        Left = Disp.Rows.Count
                    End Sub)
                Assert.Contains("Schulz", Asked)
                Assert.Equal(1, Left)
                Dim Shift5 As String() = Srv.Rows("shifts.txt").First(Function(r) r(0) = "Test" AndAlso r(1) = "5")
                Assert.Equal("2", Shift5(3))
            End Using
        End Sub

        ' ---- the user's moves ----

        ''' <summary>Marks the row of a selector's list (ucPSel2a, ucFzgSel, ucMonSel) that shows Text, as a click on it.</summary>
        Private Shared Sub Pick(ByVal Selector As Control, ByVal Text As String)
            Dim Lst As ccQuavitoList = If(TypeOf Selector Is ccQuavitoList, CType(Selector, ccQuavitoList), CType(Selector.Controls.Find("lvwSel", True)(0), ccQuavitoList))
            Dim Row As QuavitoCcListRow = Lst.Rows.Cast(Of QuavitoCcListRow).First(Function(r) RowText(r).Contains(Text))
            Lst.SelectedIndex = Row.Index
            Application.DoEvents()
        End Sub

        ''' <summary>The tab "Schichtanzeige" of the shift sheets; the list once it is filled.</summary>
        Private Shared Function ShowShifts(ByVal S As StandIn.ClientSession) As ccQuavitoList
            S.Find(Of ccQuavitoTabBar)("tmxTab").QuavitoSetToFunctionID(3)
            Dim Disp As ccQuavitoList = S.Find(Of ccQuavitoList)("ShiftDisp")
            S.WaitFor(Function() Disp.Rows.Count > 0)
            Return Disp
        End Function

        Private Shared Sub PressEnter(ByVal Ctl As Control)
            GetType(Control).GetMethod("OnKeyDown", All).Invoke(Ctl, {New KeyEventArgs(Keys.Enter)})
            Application.DoEvents()
        End Sub

        Private Shared Function RowText(ByVal Row As QuavitoCcListRow) As String
            Return String.Join(" | ", Row.Cast(Of QuavitoCcListItem).Select(Function(i) Convert.ToString(i.Value, Globalization.CultureInfo.InvariantCulture)))
        End Function

    End Class

End Namespace
