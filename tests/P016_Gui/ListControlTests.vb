Imports System.Drawing
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P016_Gui

    ''' <summary>
    ''' The list control of the client's screens (ccQuavitoList), its pop-up list (frmList) and the
    ''' message box, each shown in a real window on its own STA thread (the tests run under Xvfb).
    ''' </summary>
    ''' <summary>Mono's text drawing (Pango) is not safe for windows drawn on several threads at once:
    ''' these tests run alone, after the tests that run in parallel.</summary>
    <CollectionDefinition("P016 GUI", DisableParallelization:=True)>
    Public Class P016GuiCollection
    End Class

    <Collection("P016 GUI")>
    Public Class ListControlTests

        ''' <summary>The list as a screen holds it; Click/Key/Type act as the mouse and keyboard do.</summary>
        Private Class ScreenList
            Inherits ccQuavitoList

            Friend Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
                OnMouseClick(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            End Sub

            Friend Sub Key(ByVal k As Keys)
                OnKeyDown(New KeyEventArgs(k))
            End Sub

            Friend Sub Type(ByVal c As Char)
                OnKeyPress(New KeyPressEventArgs(c))
            End Sub

            Friend Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
                OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
            End Sub

            Friend Sub PointerLeaves()
                OnMouseLeave(EventArgs.Empty)
            End Sub

            ''' <summary>Y in the middle of displayed row n.</summary>
            Friend Function RowY(ByVal n As Integer) As Integer
                Return DataRectangle.Y + n * ItemHeight + ItemHeight \ 2
            End Function
        End Class

        Private Shared Sub OnUiThread(ByVal act As Action)
            UiThread.Run(act)
        End Sub

        ''' <summary>A shown form with a list of the columns Name (text, check box) and Nr, and one row per name.</summary>
        Private Shared Function ShowList(ByVal frm As Form, ByVal ParamArray names() As String) As ScreenList
            Dim lst As New ScreenList With {.Location = New Point(0, 0), .Size = New Size(300, 260)}
            lst.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Name", .Text = "Name", .ColumnWidth = 150,
                                                          .ColumnDataType = quavitoCciListDataTypes.Text,
                                                          .SortMode = QuavitoCcListSortMode.NoSort})
            lst.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Nr", .Text = "Nr", .ColumnWidth = 80,
                                                          .ColumnDataType = quavitoCciListDataTypes.Numeric})
            For i As Integer = 0 To names.Length - 1
                Dim row As QuavitoCcListRow = lst.Rows.Add()
                row.Add(names(i))
                row.Add(i + 1)
            Next
            frm.Controls.Add(lst)
            frm.Show()
            Application.DoEvents()
            lst.Refresh()
            Return lst
        End Function

        <Fact>
        Public Sub RowClickAndEnter_SelectRowAndRaiseItsEvents()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Anna", "Berta", "Carl")
                               Dim seen As New List(Of String)
                               AddHandler lst.QuavitoMarkingChanged, Sub(s, e) seen.Add("mark:" & e.Row.ListItem("Name").ToString)
                               AddHandler lst.QuavitoRowClicked, Sub(s, e) seen.Add("click:" & e.Row.ListItem("Name").ToString & "/" & e.Column.ColumnName)
                               AddHandler lst.QuavitoRowDoubleClicked, Sub(s, e) seen.Add("dbl:" & e.Row.ListItem(0).ToString)
                               AddHandler lst.QuavitoEnterPressed, Sub(s, e) seen.Add("enter")

                               lst.ClickAt(170, lst.RowY(1))
                               Assert.Equal(1, lst.SelectedIndex)
                               Assert.Same(lst.Rows(1), lst.SelectedRow)

                               lst.ClickAt(20, lst.RowY(1))  ' same row again: clicked, no new marking
                               lst.Key(Keys.Down)
                               lst.Key(Keys.Enter)
                               Assert.Equal({"mark:Berta", "click:Berta/Nr", "click:Berta/Name", "mark:Carl", "dbl:Carl", "enter"}, seen.ToArray)
                           End Using
                       End Sub)
        End Sub

        <Fact>
        Public Sub HoveredLastRowRemoved_PointerLeavingTheListRaisesNoError()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Anna", "Berta", "Carl")
                               lst.MoveTo(20, lst.RowY(2))
                               lst.Rows.Remove(lst.Rows(2))   ' the hovered last row, e.g. a booking deleted by key
                               lst.PointerLeaves()
                           End Using
                       End Sub)
        End Sub

        <Fact>
        Public Sub HeaderClick_OnSortMarkTakesHandlersSortMode_BesideItDoesNot()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Carl", "Anna", "Berta")
                               Dim clicked As New List(Of String)
                               AddHandler lst.QuavitoHeaderClicked, Sub(s As Object, ByRef e As QuavitoCcListHdrEventArgs)
                                                                        clicked.Add(e.Column.ColumnName)
                                                                        e.SortMode = QuavitoCcListSortMode.Ascending
                                                                    End Sub
                               Dim nameCol As QuavitoCcListColumn = lst.Headers("Name")
                               Dim headerY As Integer = lst.DataRectangle.Y - 3

                               lst.ClickAt(nameCol.Start + lst.ColumnSpace + 60, headerY)   ' on the caption
                               Assert.Equal(QuavitoCcListSortMode.NoSort, nameCol.SortMode)
                               lst.ClickAt(nameCol.Start + lst.ColumnSpace + 5, headerY)    ' on the sort mark
                               Assert.Equal(QuavitoCcListSortMode.Ascending, nameCol.SortMode)
                               lst.ClickAt(lst.Headers("Nr").Start + 20, headerY)
                               Assert.Equal({"Name", "Name", "Nr"}, clicked.ToArray)
                               Assert.Equal(-1, lst.SelectedIndex)
                           End Using
                       End Sub)
        End Sub

        <Fact>
        Public Sub TypeAhead_FindsNextRowOfSearchHeader_WrapsAndIgnoresCase()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Bernd", "anna", "Berta", "Carl")
                               Dim marked As New List(Of Integer)
                               AddHandler lst.QuavitoMarkingChanged, Sub(s, e) marked.Add(e.Row.Index)
                               lst.SearchHeader = lst.Headers(0)

                               lst.Type("b"c)
                               lst.Type("b"c)
                               lst.Type("b"c)     ' after the last B row the search wraps to the first
                               lst.Type("A"c)
                               lst.Type("x"c)     ' no match: the selection stays
                               Assert.Equal({0, 2, 0, 1}, marked.ToArray)
                               Assert.Equal(1, lst.SelectedIndex)
                           End Using
                       End Sub)
        End Sub

        <Fact>
        Public Sub Filtered_ClickSelectsTheDisplayedRow()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Anna", "Bernd", "Carl", "Berta")
                               Dim clicked As String = Nothing
                               AddHandler lst.QuavitoRowClicked, Sub(s, e) clicked = e.Row.ListItem("Name").ToString

                               lst.Filter("be", lst.Headers(0))
                               Assert.Equal(2, lst.DisplayedRows.Count)
                               lst.ClickAt(20, lst.RowY(1))
                               Assert.Equal("Berta", clicked)
                               Assert.Equal("Berta", lst.SelectedRow.ListItem(0).ToString)
                           End Using
                       End Sub)
        End Sub

        <Fact>
        Public Sub CheckBoxColumn_ClickTogglesOnlyOnTheBox_UnlessDisplayOnly_AndCountsCheckedRows()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Anna", "Berta", "Carl")
                               lst.Headers(0).ColumnChecked = True
                               lst.Refresh()
                               Dim changed As New List(Of Integer)
                               AddHandler lst.QuavitoRowCheckedChanged, Sub(s, e) changed.Add(e.Row.Index)
                               Dim boxX As Integer = lst.Headers(0).Start + lst.ColumnSpace + 3

                               lst.ClickAt(boxX, lst.RowY(0))
                               lst.ClickAt(boxX, lst.RowY(2))
                               lst.ClickAt(boxX + 60, lst.RowY(1))   ' on the text: selects, does not check
                               Assert.Equal(2, lst.GetCheckedRowCount)
                               lst.ClickAt(boxX, lst.RowY(0))
                               Assert.Equal({0, 2, 0}, changed.ToArray)
                               Assert.Equal(1, lst.GetCheckedRowCount)
                               Assert.True(lst.Rows(2).ListItem(0).Checked)
                               Assert.Equal(1, lst.SelectedIndex)

                               lst.Headers(0).ColumnCheckChangeByClick = False   ' a display-only check column
                               lst.ClickAt(boxX, lst.RowY(2))
                               Assert.True(lst.Rows(2).ListItem(0).Checked)
                               Assert.Equal(2, lst.SelectedIndex)
                               Assert.Equal(3, changed.Count)
                           End Using
                       End Sub)
        End Sub

        <Fact>
        Public Sub CheckBoxColumn_NotTheFirst_DrawsItsTextFromTheBoxToTheColumnEnd()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, "Anna", "Berta")
                               Dim nrCol As QuavitoCcListColumn = lst.Headers("Nr")
                               nrCol.ColumnChecked = True
                               lst.Refresh()
                               Dim item As QuavitoCcListItem = lst.Rows(1).ListItem("Nr")
                               Dim drawn As Rectangle = CType(item.GetType().GetProperty("DrawnRectangle", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(item), Rectangle)

                               Assert.True(drawn.Left > nrCol.Start + lst.ColumnSpace)   ' right of the box
                               Assert.Equal(nrCol.Start + nrCol.ColumnWidth - lst.ColumnSpace, drawn.Right)
                           End Using
                       End Sub)
        End Sub

        ''' <summary>The step bar of the wizard screens keeps a caption its screen sets before it is first shown.</summary>
        <Fact>
        Public Sub Mover_CaptionSetBeforeFirstShow_IsKept()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(1000, 80)}
                               Dim mover As New ucTmxMover With {.Text = "F3 = Speichern"}
                               frm.Controls.Add(mover)
                               frm.Show()
                               Application.DoEvents()
                               Assert.Equal("F3 = Speichern", mover.Text)
                           End Using
                       End Sub)
        End Sub

        ''' <summary>As the login dialog fills its year list in the designer and before it is shown: an early
        ''' window is never moved into the dialog under Mono, so the list would stay invisible.</summary>
        <Fact>
        Public Sub FilledAndSelectedBeforeItsForm_MakesNoWindowEarly()
            OnUiThread(Sub()
                           Dim lst As New ScreenList With {.Size = New Size(300, 120), .DisplayFromIndex = -1}
                           lst.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Jahr", .ColumnWidth = 100})
                           For y As Integer = 2027 To 2018 Step -1
                               lst.Rows.Add().Add(y)
                           Next
                           lst.SelectedIndex = 1
                           Assert.False(lst.IsHandleCreated)
                           Assert.False(lst.Controls("scrlBar").IsHandleCreated)
                           lst.Dispose()
                       End Sub)
        End Sub

        <Fact>
        Public Sub FrmList_EnterClosesThePopupWithTheChosenRow()
            OnUiThread(Sub()
                           Dim asm As Assembly = GetType(ccQuavitoList).Assembly
                           Dim frm As Form = CType(Activator.CreateInstance(asm.GetType("Weltenor.Common.Gui.frmList"), True), Form)
                           Dim lst As ccQuavitoList = CType(frm.GetType().GetProperty("ComboList", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), ccQuavitoList)
                           lst.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Jahr", .ColumnWidth = 100})
                           For Each y As Integer In {2024, 2025, 2026}
                               lst.Rows.Add().Add(y)
                           Next
                           Dim rowClicked As QuavitoCcListRow = Nothing
                           AddHandler lst.QuavitoRowClicked, Sub(s, e) rowClicked = e.Row
                           frm.Show()
                           Application.DoEvents()
                           Assert.False(lst.EnterIsDblClick)

                           lst.SelectedIndex = 1
                           GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lst, {New KeyEventArgs(Keys.Enter)})
                           Application.DoEvents()

                           Assert.False(frm.Visible)
                           Assert.Same(lst.Rows(1), rowClicked)
                           Assert.Equal(2025, lst.SelectedRow.ListItem(0).Value)
                           frm.Dispose()
                       End Sub)
        End Sub

        <Fact>
        Public Sub MsgBoxHint_ShowsTextAndTitle_OkClosesIt()
            OnUiThread(Sub()
                           Dim shownText As String = Nothing
                           Dim shownTitle As String = Nothing
                           Dim okText As String = Nothing
                           Dim tmr As New System.Windows.Forms.Timer With {.Interval = 200}
                           AddHandler tmr.Tick, Sub()
                                                    For Each f As Form In Application.OpenForms
                                                        If f.GetType().Name = "frmMsg" Then
                                                            tmr.Stop()
                                                            Dim msg As ucQuavitoMsg = CType(f.Controls("UcQuavitoMsg1"), ucQuavitoMsg)
                                                            shownText = msg.Text
                                                            shownTitle = f.Controls("CcTitleLable1").Text
                                                            okText = msg.Button2Text
                                                            Dim ok As Control = msg.Controls("btn2")
                                                            GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ok, {EventArgs.Empty})
                                                            Exit For
                                                        End If
                                                    Next
                                                End Sub
                           tmr.Start()
                           QuavitoMsgBox.ShowHint("Schicht gespeichert.", "Hinweis", ucQuavitoMsg.SymbolMode.AMPgruen)
                           tmr.Dispose()

                           Assert.Equal("Schicht gespeichert.", shownText)
                           Assert.Equal("Hinweis", shownTitle)
                           Assert.Equal("OK", okText)
                           Assert.Empty(Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "frmMsg"))
                       End Sub)
        End Sub

        ''' <summary>Presses a bar's slider at the track's start and drags it in small steps to the track's end.</summary>
        Private Shared Sub DragSlider(ByVal bar As Control, ByVal vertical As Boolean)
            Dim len As Integer = If(vertical, bar.ClientSize.Height, bar.ClientSize.Width)
            For p As Integer = 25 To len - 24 Step 4
                Dim e As New MouseEventArgs(MouseButtons.Left, 1, If(vertical, 5, p), If(vertical, p, 5), 0)
                GetType(Control).GetMethod(If(p = 25, "OnMouseDown", "OnMouseMove"), BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bar, {e})
            Next
        End Sub

        <Fact>
        Public Sub Scrollbar_UpClickAtTheTopKeepsTheFirstRow_DragReachesTheLastPage()
            OnUiThread(Sub()
                           Using frm As New Form With {.ClientSize = New Size(320, 280)}
                               Dim lst As ScreenList = ShowList(frm, Enumerable.Range(1, 50).Select(Function(i) "Fahrer " & i).ToArray())
                               Dim barV As ccQuavitoScrollbarV = CType(lst.Controls("scrlBar"), ccQuavitoScrollbarV)
                               GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(barV, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                               Assert.Equal(0, lst.DisplayFromIndex)
                               lst.ClickAt(20, lst.RowY(0))
                               Assert.Equal("Fahrer 1", lst.SelectedRow.ListItem(0).Value)

                               DragSlider(barV, True)
                               Assert.Equal(50 - barV.ShownItems, lst.DisplayFromIndex)

                               Dim barH As New ccQuavitoScrollbarH With {.Size = New Size(150, 25)}
                               Dim scrolledTo As Integer = -1
                               AddHandler barH.QuavitoScroll, Sub(s, e) scrolledTo = barH.Value
                               frm.Controls.Add(barH)
                               barH.Refresh()
                               DragSlider(barH, False)
                               Assert.Equal(100 - 33 + 1, scrolledTo)
                           End Using
                       End Sub)
        End Sub

    End Class

End Namespace
