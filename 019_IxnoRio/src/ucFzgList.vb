' Shows a list of selection items fetched through a QuavitoGateWayAccess in a three-column
' ListView that this code paints itself, and reports the user's picks back to the host.
' QuavitoInitControl must be called first: it stores the gateway, and FillListView then asks that
' gateway for the list in the order held in _CrntSort. Clicking a column header changes that order
' and reloads the list. Each row's Tag carries its item, which QuavitoGetSelectedItem,
' QuavitoGetCheckedItems and the QuavitoSelectionChanged event hand back. The draw handlers share
' the colour fields and the _TxtAligment array, and the MouseMove and Invalidated handlers share
' SubItems(0).Tag as a flag, so each row is invalidated once when the pointer reaches it.
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports QuavitoGlobalDTC

Public Class ucFzgList
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld
    ''' <summary>
    ''' Set only by QuavitoInitControl. FillListView reads it on every load, so until that call it
    ''' is Nothing and every load fails inside FillListView's catch.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region "IQuavitoGuiControl methods"
    ''' <summary>
    ''' Raised only when the newly selected row carries a QuavitoSelectionItem, which is passed in
    ''' the event args.
    ''' </summary>
    Public Event QuavitoSelectionChanged As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld
    ''' <summary>
    ''' Raised after a row's check state changes while CheckBoxes is on. lvwSel_ItemChecked raises
    ''' it behind a re-entry guard.
    ''' </summary>
    Public Event QuavitoCheckChanged As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld

    ''' <summary>
    ''' Implements the interface's TmxCtrlEvent under this name.
    ''' </summary>
    Public Event QuavitoCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent

#End Region

#Region "ControlMembers"

#Region "WinFormStuff"
    ''' <summary>
    ''' Created in code rather than in the designer. The constructor configures it through
    ''' LvwInitialize and then adds it to Controls, and WithEvents lets the Handles clauses below
    ''' attach to it.
    ''' </summary>
    Private WithEvents lvwSel As ListView = New ListView

#End Region    '### lokale Controls

#Region "Properties"

    ''' <summary>
    ''' The draw handlers read lvwSel.CheckBoxes on every paint. It decides whether they draw the
    ''' check images and shift the row text 16 pixels to the right.
    ''' </summary>
    Public Property QuavitoCheckBoxes() As Boolean
        Get
            Return lvwSel.CheckBoxes
        End Get
        Set(ByVal value As Boolean)
            lvwSel.CheckBoxes = value
        End Set
    End Property

#End Region

#Region "public Control Methods"

    ''' <summary>
    ''' Returns the selected row's QuavitoSelectionItem, or Nothing if no row is selected or its
    ''' Tag is another type.
    ''' </summary>
    Public Function QuavitoGetSelectedItem() As QuavitoSelectionItem

        Try
            Dim itm As ListViewItem = lvwSel.SelectedItems(0)
            If TypeOf itm.Tag Is QuavitoSelectionItem Then
                Return CType(itm.Tag, QuavitoSelectionItem)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Collects only checked rows whose Tag is a QuavitoSelectionItem.
    ''' </summary>
    Public Function QuavitoGetCheckedItems() As QuavitoSelectionItemCollection

        Try
            ' If no tagged row is checked, this returns an empty collection. Nothing is returned
            ' only when an exception is caught.
            Dim SelItms As New QuavitoSelectionItemCollection

            For Each itm As ListViewItem In lvwSel.Items
                If itm.Checked Then
                    If TypeOf itm.Tag Is QuavitoSelectionItem Then
                        SelItms.Add(CType(itm.Tag, QuavitoSelectionItem))
                    End If
                End If
            Next
            Return SelItms

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#Region "Overloaded Control Methods"

    ''' <summary>
    ''' Stores the gateway and loads the list at once. FillListView catches its own exceptions, so a
    ''' failed load still returns True here.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess) As Boolean

        Try
            _GtwAcc = xGtwAcc
            FillListView()
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

    ''' <summary>
    ''' The values equal the column indices 0, 1 and 2 set up in LvwInitialize. That lets
    ''' ColumnClick cast e.Column straight to a SortMode and lets DrawColumnHeader compare
    ''' e.ColumnIndex with _CrntSort. Example: clicking the third header gives 2, which is TimID,
    ''' and FillListView maps that to SortByTim.
    ''' </summary>
    Private Enum SortMode As Integer
        KonzNr = 0
        Kennz = 1
        TimID = 2
    End Enum

#End Region    '### Control-Funktionen

#Region "Membervariable"

    ''' <summary>
    ''' Starts on the first column. FillListView reads it to choose the gateway sort order, and
    ''' DrawColumnHeader paints that column's header green.
    ''' </summary>
    Private _CrntSort As SortMode = SortMode.KonzNr

    ''' <summary>
    ''' Green marks the selected row and the sorted header. Blue is the text colour on unselected
    ''' rows. Gray is the text on the selected row and the start of the odd-row background.
    ''' </summary>
    Private _QuavitoGreen As Color = Color.FromArgb(142, 189, 67)
    Private _QuavitoBlue As Color = Color.FromArgb(12, 67, 122)
    Private _QuavitoGray As Color = Color.FromArgb(197, 197, 197)

    ''' <summary>
    ''' Holds one text alignment per column and is filled in LvwInitialize. DrawSubItem indexes it
    ''' by e.ColumnIndex and DrawItem uses entry 0, so it needs an entry for every column.
    ''' </summary>
    Private _TxtAligment(2) As StringAlignment

    Private _SelItemsChk As QuavitoSelectionItemCollection
    Private _SelItemsLst As QuavitoSelectionItemCollection

#End Region

#Region "Ctor"

    Public Sub New()

        InitializeComponent()

        ' Runs before the ListView is placed on the control, so the first column widths come from
        ' the ListView's own size. lvwSel_Resize recalculates them when docking changes that size.
        LvwInitialize()

        Me.Controls.Add(lvwSel)
        Me.ClientSize = New System.Drawing.Size(325, 200)
        Me.MinimumSize = New System.Drawing.Size(325, 200)

    End Sub

#End Region

#Region "Private Methods"

    Private Sub LvwInitialize()

        With lvwSel
            .BackColor = MyBase.BackColor
            .BackColor = SystemColors.Control
            .ForeColor = Color.Blue
            .Dock = DockStyle.Fill
            .View = View.Details
            .FullRowSelect = True
            ' With OwnerDraw on, the three Draw handlers below paint the headers, rows and cells,
            ' and they draw the check images themselves.
            .OwnerDraw = True
            .Font = New Font("Arial", 14, FontStyle.Bold)
            .ForeColor = _QuavitoGray
            .BorderStyle = BorderStyle.FixedSingle
            .Dock = DockStyle.Fill
            .GridLines = False
            .View = View.Details
            .MultiSelect = False

            'ClmnWidht = 33% vom Control
            Dim ClmnWidht() As Integer = CalcClmWidth()

            ' Each Add is paired with the _TxtAligment entry of the same index. A new column needs
            ' both, plus a SortMode value and a case in FillListView.
            With .Columns
                .Add("Konz.-Nr", ClmnWidht(0), HorizontalAlignment.Left)
                _TxtAligment(0) = StringAlignment.Near

                .Add("Kennzeichen", ClmnWidht(1), HorizontalAlignment.Left)
                _TxtAligment(1) = StringAlignment.Near

                .Add("Tim-ID", ClmnWidht(2), HorizontalAlignment.Left)
                _TxtAligment(2) = StringAlignment.Near
            End With
        End With

    End Sub

    ''' <summary>
    ''' Splits the client width, less 25 pixels, into three columns. The first two get the integer
    ''' third and the last takes what is left, so the three always add up to width minus 25.
    ''' Example: width 326 gives 301, so the widths are 100, 100 and 101.
    ''' </summary>
    Private Function CalcClmWidth() As Integer()
        Try
            Dim ClmnWidht(2) As Integer

            Dim MinClmnWidht As Integer = (CInt(lvwSel.ClientSize.Width) - 25) \ 3

            ClmnWidht(0) = MinClmnWidht
            ClmnWidht(1) = MinClmnWidht
            ClmnWidht(2) = (CInt(lvwSel.ClientSize.Width) - 25) - (2 * MinClmnWidht)

            Return ClmnWidht

        Catch ex As Exception
            ' These fallback widths are used if anything in the calculation throws.
            Return New Integer() {100, 100, 100}
        End Try
    End Function

#End Region

#Region "ListView Events"

    Private Sub lvwSel_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSel.ColumnClick
        ' The column index becomes the sort mode directly (see SortMode).
        _CrntSort = CType(e.Column, SortMode)
        FillListView() ' puts the ListItems back int the right order


        ' Repaints so that DrawColumnHeader moves the green highlight to the clicked header.
        lvwSel.Refresh()
    End Sub

    Private Sub lvwSel_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles lvwSel.ColumnWidthChanged

        ' Redraws the whole list so the painted rows and headers match the new widths. The call
        ' also raises Invalidated, which clears the hover flags.
        lvwSel.Invalidate()

    End Sub

    Private Sub lvwSel_DrawColumnHeader(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles lvwSel.DrawColumnHeader

        Using sf As New StringFormat
            ' Header alignment follows each column's TextAlign. All three columns are added as
            ' Left, which gives Near.
            Select Case e.Header.TextAlign
                Case HorizontalAlignment.Center : sf.Alignment = StringAlignment.Center
                Case HorizontalAlignment.Right : sf.Alignment = StringAlignment.Far
                Case HorizontalAlignment.Left : sf.Alignment = StringAlignment.Near
            End Select

            ' create brush and draw background
            Dim brush As System.Drawing.Drawing2D.LinearGradientBrush
            ' _CrntSort is compared by its integer value, so the header whose index equals the
            ' sort mode gets the green gradient and the others get the dark control gradient.
            If e.ColumnIndex = _CrntSort Then
                brush = New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, _QuavitoGreen, Color.DarkGreen, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            Else
                brush = New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, SystemColors.ControlDark, SystemColors.ControlDarkDark, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            End If
            Try
                e.Graphics.FillRectangle(brush, e.Bounds)
            Finally
                brush.Dispose()
            End Try

            ' draw caption
            Dim font As Font = New Font("Arial", 14, FontStyle.Bold)
            Try
                e.Graphics.DrawString(e.Header.Text, font, Brushes.Black, e.Bounds, sf)
            Finally
                font.Dispose()
            End Try
        End Using
    End Sub

    Private Sub lvwSel_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles lvwSel.DrawItem

        Using sf As New StringFormat()
            ' Any exception while painting is swallowed by the outer catch. The row is then left
            ' partly painted and painting carries on.
            Try
                ' The row text is column 0, so entry 0 sets its alignment.
                sf.Alignment = _TxtAligment(0)

                ' There are three paint schemes. A selected row gets the green gradient with gray
                ' text. Unselected rows alternate by index: even ones go from white to silver and
                ' odd ones from gray to dark gray, both with blue text. Example: unselected row 3
                ' gives 3 Mod 2 = 1 and takes the last branch.
                If e.State And ListViewItemStates.Selected Then ' selected

                    Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, _QuavitoGreen, Color.DarkGreen, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Try
                        e.Graphics.FillRectangle(brush, e.Bounds)
                    Finally
                        brush.Dispose()
                    End Try

                    If lvwSel.CheckBoxes Then
                        ' Checkbox images are drawn at the left edge and centred vertically for a
                        ' 16-pixel image. A 24-pixel row gives y = 4 below the row's top.
                        Dim BMP_Pnt As New Point((e.Bounds.X), e.Bounds.Y + (e.Bounds.Height - 16) \ 2)
                        ' A checked row shows the Control_Checkbox resource image and an unchecked
                        ' row shows the FullScreen image.
                        If e.Item.Checked Then
                            e.Graphics.DrawImage(My.Resources.Control_Checkbox, BMP_Pnt)
                        Else
                            e.Graphics.DrawImage(My.Resources.FullScreen, BMP_Pnt)
                        End If
                    End If

                    Dim font As Font = New Font("Arial", 14, FontStyle.Bold)
                    Dim sb As New SolidBrush(_QuavitoGray)
                    Try
                        If lvwSel.CheckBoxes Then
                            ' The text starts 16 pixels in so it does not overlap the 16-pixel
                            ' check image drawn at the left edge.
                            Dim rct As New Rectangle((e.Bounds.X + 16), e.Bounds.Y, e.Bounds.Width - (16), e.Bounds.Height)
                            e.Graphics.DrawString(e.Item.Text, font, sb, rct, sf)
                        Else
                            e.Graphics.DrawString(e.Item.Text, font, sb, e.Bounds, sf)
                        End If
                    Catch ex As Exception

                    Finally
                        font.Dispose()
                        sb.Dispose()
                    End Try

                ElseIf e.ItemIndex Mod 2 = 0 Then ' unselected rows

                    ' Even-indexed unselected row: a light gradient, with the same check image and
                    ' text offset as the selected branch.
                    Dim brush1 As New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, Color.White, Color.Silver, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Try
                        e.Graphics.FillRectangle(brush1, e.Bounds)
                    Finally
                        brush1.Dispose()
                    End Try

                    If lvwSel.CheckBoxes Then
                        Dim BMP_Pnt As New Point((e.Bounds.X), e.Bounds.Y + (e.Bounds.Height - 16) \ 2)
                        If e.Item.Checked Then
                            e.Graphics.DrawImage(My.Resources.Control_Checkbox, BMP_Pnt)
                        Else
                            e.Graphics.DrawImage(My.Resources.FullScreen, BMP_Pnt)
                        End If
                    End If

                    Dim font As Font = New Font("Arial", 14, FontStyle.Bold)
                    Dim sb As New SolidBrush(_QuavitoBlue)
                    Try
                        If lvwSel.CheckBoxes Then
                            Dim rct As New Rectangle((e.Bounds.X + 16), e.Bounds.Y, e.Bounds.Width - (16), e.Bounds.Height)
                            e.Graphics.DrawString(e.Item.Text, font, sb, rct, sf)
                        Else
                            e.Graphics.DrawString(e.Item.Text, font, sb, e.Bounds, sf)
                        End If
                    Catch ex As Exception

                    Finally
                        font.Dispose()
                        sb.Dispose()
                    End Try

                Else ' background for unselected rows

                    ' Odd-indexed unselected row: a gray gradient, so that adjacent rows differ.
                    Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, _QuavitoGray, Color.DarkGray, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Try
                        e.Graphics.FillRectangle(brush, e.Bounds)
                    Finally
                        brush.Dispose()
                    End Try

                    If lvwSel.CheckBoxes Then
                        Dim BMP_Pnt As New Point((e.Bounds.X), e.Bounds.Y + (e.Bounds.Height - 16) \ 2)
                        If e.Item.Checked Then
                            e.Graphics.DrawImage(My.Resources.Control_Checkbox, BMP_Pnt)
                        Else
                            e.Graphics.DrawImage(My.Resources.FullScreen, BMP_Pnt)
                        End If
                    End If

                    Dim font As Font = New Font("Arial", 14, FontStyle.Bold)
                    Dim sb As New SolidBrush(_QuavitoBlue)
                    Try
                        If lvwSel.CheckBoxes Then
                            Dim rct As New Rectangle((e.Bounds.X + 16), e.Bounds.Y, e.Bounds.Width - (16), e.Bounds.Height)
                            e.Graphics.DrawString(e.Item.Text, font, sb, rct, sf)
                        Else
                            e.Graphics.DrawString(e.Item.Text, font, sb, e.Bounds, sf)
                        End If
                    Catch ex As Exception

                    Finally
                        font.Dispose()
                        sb.Dispose()
                    End Try

                End If
            Catch ex As Exception

            End Try

        End Using '  sf
    End Sub

    Private Sub lvwSel_DrawSubItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles lvwSel.DrawSubItem

        Using sf As New StringFormat()
            ' e.ColumnIndex must stay within the bounds of _TxtAligment, which has three entries.
            sf.Alignment = _TxtAligment(e.ColumnIndex)

            ' Uses the same three schemes and the same index test as DrawItem, but the cell text
            ' is drawn in a regular font instead of bold.
            If e.ItemState And ListViewItemStates.Selected Then ' selected
                Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, _QuavitoGreen, Color.DarkGreen, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                Try
                    e.Graphics.FillRectangle(brush, e.Bounds)
                Finally
                    brush.Dispose()
                End Try

                Dim font As Font = New Font("Arial", 14, FontStyle.Regular)
                Dim sb As New SolidBrush(_QuavitoGray)
                Try
                    e.Graphics.DrawString(e.SubItem.Text, font, sb, e.Bounds, sf)
                Finally
                    font.Dispose()
                    sb.Dispose()
                End Try
            ElseIf e.Item.Index Mod 2 = 0 Then ' unselected rows
                Dim brush1 As New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, Color.White, Color.Silver, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                Try
                    e.Graphics.FillRectangle(brush1, e.Bounds)
                Finally
                    brush1.Dispose()
                End Try

                Dim font As Font = New Font("Arial", 14, FontStyle.Regular)
                Dim sb As New SolidBrush(_QuavitoBlue)
                Try
                    e.Graphics.DrawString(e.SubItem.Text, font, sb, e.Bounds, sf)
                Finally
                    font.Dispose()
                    sb.Dispose()
                End Try
            Else ' background for unselected rows
                Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, _QuavitoGray, Color.DarkGray, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                Try
                    e.Graphics.FillRectangle(brush, e.Bounds)
                Finally
                    brush.Dispose()
                End Try

                Dim font As Font = New Font("Arial", 14, FontStyle.Regular)
                Dim sb As New SolidBrush(_QuavitoBlue)
                Try
                    e.Graphics.DrawString(e.SubItem.Text, font, sb, e.Bounds, sf)
                Finally
                    font.Dispose()
                    sb.Dispose()
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Clears the MouseMove flag on every row whenever the list is invalidated. Each row can then
    ''' trigger one more repaint when the pointer next reaches it.
    ''' </summary>
    Private Sub lvwSel_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles lvwSel.Invalidated
        ' withdraw "tagging" on Paint event
        For Each itm As ListViewItem In lvwSel.Items
            If itm Is Nothing Then
                ' The loop ends at the first Nothing entry.
                Exit Sub
            Else
                itm.SubItems(0).Tag = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-entry guard for lvwSel_ItemChecked.
    ''' </summary>
    Private _Internal As Boolean = False

    Private Sub lvwSel_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwSel.ItemChecked
        Try
            ' While the event is being raised, _Internal is True. An ItemChecked caused by a
            ' handler changing a check state therefore skips the raise. The Finally clears the
            ' flag even when a handler throws.
            If Not _Internal Then
                _Internal = True
                ' Repaints only the toggled row so its check image changes.
                lvwSel.Invalidate(e.Item.Bounds)
                ' The event args carry no item, so handlers read the checked rows with
                ' QuavitoGetCheckedItems.
                RaiseEvent QuavitoCheckChanged(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld())
            End If
        Finally
            _Internal = False
        End Try
    End Sub

    Private Sub lvwSel_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvwSel.ItemSelectionChanged

        Try
            Dim DoCheckChange As Boolean = lvwSel.CheckBoxes
            ' On deselection SelectedItems is empty and this throws. The catch swallows it, so
            ' QuavitoSelectionChanged is raised only when a tagged row becomes selected.
            Dim SelItem As ListViewItem = lvwSel.SelectedItems(0)

            If TypeOf SelItem.Tag Is QuavitoSelectionItem Then ' This Item can be checked
                ' The args carry the row's Tag as their payload, so handlers get the item without
                ' calling QuavitoGetSelectedItem.
                Dim QuavitoArgs As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld = New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld("SelectionChanged", Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.DataChanged_SelectionChanged, SelItem.Tag)
                RaiseEvent QuavitoSelectionChanged(Me, QuavitoArgs)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvwSel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseMove
        ' GetItemAt returns Nothing over empty space, and that case is skipped.
        Dim itm As ListViewItem = lvwSel.GetItemAt(e.X, e.Y)
        If itm IsNot Nothing AndAlso itm.SubItems(0).Tag Is Nothing Then
            ' tag the item to ensure that this block is not entered twice
            lvwSel.Invalidate(itm.Bounds)
            ' The flag is set after Invalidate because Invalidate raises Invalidated, which clears
            ' every flag, so setting it earlier would be wiped at once. Further moves inside the
            ' same row then do nothing until another invalidation clears the flag.
            itm.SubItems(0).Tag = "tagged"
        End If
    End Sub

    Private Sub lvwSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.Resize
        Try
            ' Keeps the columns filling the width on every resize. The catch covers a Resize
            ' raised before the three columns exist, when Columns(i) throws.
            Dim ClmnWidht() As Integer = CalcClmWidth()
            lvwSel.Columns(0).Width = ClmnWidht(0)
            lvwSel.Columns(1).Width = ClmnWidht(1)
            lvwSel.Columns(2).Width = ClmnWidht(2)


        Catch ex As Exception

        End Try
    End Sub

#End Region    '### ControlMethoden

#Region "Weitere Methoden"

    Private Sub FillListView()

        Try
            ' Defaults to SortByKonzNr, and the Select maps each SortMode to the gateway's sort
            ' value.
            Dim QuavitoSortOrder = QuavitoFzgSortMode.SortByKonzNr
            Select Case _CrntSort
                Case ucFzgList.SortMode.Kennz : QuavitoSortOrder = QuavitoFzgSortMode.SortByKennz
                Case ucFzgList.SortMode.KonzNr : QuavitoSortOrder = QuavitoFzgSortMode.SortByKonzNr
                Case ucFzgList.SortMode.TimID : QuavitoSortOrder = QuavitoFzgSortMode.SortByTim
            End Select

            With _GtwAcc
                ' If the call fails or has no result, _SelItemsLst keeps the last list and the
                ' rows are rebuilt from it in its old order. If no list was ever loaded, it is
                ' Nothing, the loop below throws after Clear, and the list stays empty.
                If .GetFzgList(QuavitoSortOrder, False) Then
                    If .HasResult Then
                        _SelItemsLst = .Result
                    End If
                End If
            End With

            Dim lvwit As ListViewItem = Nothing
            Dim KeySplit() As String = Nothing

            With lvwSel
                .BeginUpdate()        ' avoids listview's flickering
                ' Liste löschen

                .Items.Clear()
                For Each SelItm As QuavitoSelectionItem In _SelItemsLst
                    Try
                        ' ValueString holds the three column values separated by a vertical bar.
                        ' Example: 7|AB-123 gives 7 and AB-123, and ??? fills the missing third
                        ' part. A Nothing ValueString throws here, and that item is skipped.
                        KeySplit = SelItm.ValueString.Split("|".ToCharArray)
                    Catch ex As Exception
                        KeySplit = Nothing
                    End Try

                    If Not KeySplit Is Nothing Then
                        ' The first part becomes the row text shown in column 0.
                        lvwit = New ListViewItem(KeySplit(0))

                        Try             ' try: SubItem#1 wird sorgfältig eingefüllt
                            lvwit.SubItems.Add(KeySplit(1))         'Kennz
                        Catch ex As Exception
                            ' An index past the end of the split array lands here.
                            lvwit.SubItems.Add("???")
                        End Try
                        Try             ' try: SubItem#2 wird sorgfältig eingefüllt
                            lvwit.SubItems.Add(KeySplit(2))         'TIM-ID
                        Catch ex As Exception
                            lvwit.SubItems.Add("???")
                        End Try
                        ' The Tag is what QuavitoGetSelectedItem and QuavitoGetCheckedItems
                        ' return, and rows without a QuavitoSelectionItem tag are ignored there.
                        lvwit.Tag = SelItm.MyClone        ' Datensatz selbst: QuavitoSelectionItem
                        lvwSel.Items.Add(lvwit)
                    End If

                Next
            End With        ' WITH lvwSel

        Catch ex As Exception
        Finally
            ' Runs even when an exception ends the fill, so the list resumes painting.
            lvwSel.EndUpdate()      ' reset flickering
        End Try
    End Sub

#End Region    '### Private Methoden

End Class
