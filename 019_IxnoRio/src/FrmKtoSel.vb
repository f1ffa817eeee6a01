' Shows a modal account picker: QuavitoShowDialog copies the given accounts into a private list
' and calls InitList, which builds the three list columns once and then refills the rows. Each
' row's Tag carries its account, and the OK button and the Return and Execute keys copy the chosen
' row's Tag into _Result for the caller to read through QuavitoKtoResult. A header click stores a
' new sort field and direction in _SortMode and _SortAsc, then calls InitList again to re-sort and
' refill. The account number passed to QuavitoShowDialog filters rows by prefix.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses

Public Class FrmKtoSel

    Private _FirstCall As Boolean = True
    Private _IsIntern As Boolean = False

    ''' <summary>
    ''' Stays Nothing after Cancel or Escape, and also after OK when the list has no rows.
    ''' </summary>
    Private _Result As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto
    Friend ReadOnly Property QuavitoKtoResult() As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto
        Get
            Return _Result
        End Get
    End Property

    ''' <summary>
    ''' A private copy of the caller's accounts, so sorting never reorders the caller's collection.
    ''' </summary>
    Private _KtoLst As New List(Of Kasse.TmxQuavariaKonto)
    ''' <summary>
    ''' Prefix filter used by InitList; 0 or a negative value shows every account that passes the ID
    ''' and IsBook checks.
    ''' </summary>
    Private _KtoNr As Integer = 0

    ''' <summary>
    ''' Sort field and direction read by InitList; only the header click handler changes them.
    ''' </summary>
    Private _SortMode As Kasse.TmxQuavariaKontenCol.TmxQuavariaKtoSortModes
    Private _SortAsc As Boolean = True

    Public Function QuavitoShowDialog(ByVal Owner As IWin32Window, _
                                  ByVal KtoList As Kasse.TmxQuavariaKontenCol, _
                                  ByVal KtoNr As Integer) As System.Windows.Forms.DialogResult
        ' A new list on each call, so a form shown again does not keep accounts from an earlier
        ' call.
        _KtoLst = New List(Of Kasse.TmxQuavariaKonto)
        _KtoNr = KtoNr

        ' With no collection the list stays empty, the dialog opens with no rows and OK returns
        ' Nothing.
        If Not KtoList Is Nothing Then
            Dim Cnt As Kasse.TmxQuavariaKonto
            For Each Cnt In KtoList
                _KtoLst.Add(Cnt)
            Next
            _KtoLst.Sort(New Kasse.TmxQuavariaKontenCol.SortAsc(Kasse.TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoNr))
        End If

        ' Must run before ShowDialog so the rows are already filled when the form opens.
        Call InitList()

        Me.StartPosition = FormStartPosition.CenterParent
        QuavitoShowDialog = Me.ShowDialog(Owner)
    End Function


    Private Sub FrmKtoSel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' SuppressKeyPress stops the Escape key from reaching any other control before the
            ' form closes.
            Case Keys.Escape
                e.SuppressKeyPress = True
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            ' Does the same as the OK button: the selected row wins, otherwise the first row,
            ' otherwise Nothing.
            Case Keys.Return, Keys.Execute
                Me.DialogResult = Windows.Forms.DialogResult.OK
                If Not Me.lvwSel.SelectedRow Is Nothing Then
                    _Result = Me.lvwSel.SelectedRow.Tag
                ElseIf Me.lvwSel.Rows.Count > 0 Then
                    _Result = Me.lvwSel.Rows(0).Tag
                Else
                    _Result = Nothing
                End If
                Me.Close()
        End Select
    End Sub

    Private Sub FrmKtoSel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' Insets the client rectangle by 1 pixel on each side, so the 2-pixel pen, centred on
            ' the edge, stays inside the form; a 400 by 300 client area gives the rectangle (1, 1,
            ' 398, 298).
            Dim rctFrm As System.Drawing.Rectangle = Me.ClientRectangle
            rctFrm.X += 1
            rctFrm.Y += 1
            rctFrm.Height -= 2
            rctFrm.Width -= 2
            Using pn As New Pen(quavitoGuiColors.CtrlBorder, 2.0!)
                e.Graphics.DrawRectangle(pn, rctFrm)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Sub quavitoBtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoBtnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub quavitoBtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoBtnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' With no selection, OK still returns the first visible row, which after filtering and
        ' sorting is the top match.
        If Not Me.lvwSel.SelectedRow Is Nothing Then
            _Result = Me.lvwSel.SelectedRow.Tag
        ElseIf Me.lvwSel.Rows.Count > 0 Then
            _Result = Me.lvwSel.Rows(0).Tag
        Else
            _Result = Nothing
        End If

        Me.Close()
    End Sub


    Private Sub InitList()
        Try
            ' Columns are added only on the first call; later calls from the header click handler
            ' keep them and only rebuild the rows.
            If Me.lvwSel.Headers.Count = 0 Then
                Dim Hdr As QuavitoCcListColumn
                With Me.lvwSel
                    .ItemHeight = 20
                    .WithMouseHover = False
                    ' The column order here sets the ColumnIDX values 0, 1 and 2 that
                    ' lvwSel_QuavitoHeaderClicked maps to KtoNr, KtoDtv and KtoBez.
                    Hdr = New QuavitoCcListColumn
                    With Hdr
                        .ColumnWidth = 125
                        .ColumnName = "KtoNr"
                        .ColumnDataType = quavitoCciListDataTypes.clpInteger
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .ColumnChecked = False
                        .Text = "Kontonr."
                        .DataFormat = "#####0"
                        ' Starts as the only ascending column, so the first click on this header
                        ' switches it to descending.
                        .SortMode = QuavitoCcListSortMode.quavitoSrtASC
                    End With
                    .Headers.Add(Hdr)

                    Hdr = New QuavitoCcListColumn
                    With Hdr
                        .ColumnWidth = 125
                        .ColumnName = "Datev"
                        .ColumnDataType = quavitoCciListDataTypes.clpString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Datev-Nr."
                        .DataFormat = "#####0"
                        .SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                    End With
                    .Headers.Add(Hdr)

                    Hdr = New QuavitoCcListColumn
                    With Hdr
                        .ColumnWidth = 370
                        .ColumnName = "Bez"
                        .ColumnDataType = quavitoCciListDataTypes.clpString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Kontobezeichnung"
                        .SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                    End With
                    .Headers.Add(Hdr)
                End With
            End If
        Catch ex As Exception

        End Try

        Try
            ' Rows are cleared before each fill, so repeated calls never show an account twice.
            Me.lvwSel.Rows.Clear()

            Dim Row As QuavitoCcListRow = Nothing
            Dim itm As QuavitoCcListItem = Nothing

            ' Sorting the backing list before building rows sets the display order; the list
            ' control's own column sort mode is only the header marker.
            If _SortAsc Then
                Me._KtoLst.Sort(New Kasse.TmxQuavariaKontenCol.SortAsc(_SortMode))
            Else
                Me._KtoLst.Sort(New Kasse.TmxQuavariaKontenCol.SortDesc(_SortMode))
            End If

            ' Prefix match in both directions: with _KtoNr 12, account 1234 matches because "1234"
            ' starts with "12", and account 1 matches because "12" starts with "1". Account 13 has
            ' the same length but is not a prefix, so it is skipped; at equal length only the
            ' exact number matches.
            If _KtoNr > 0 Then

                Dim TagTxt As String = _KtoNr.ToString
                Dim TxT As String = String.Empty
                Dim Found As Boolean = False

                For Each cnt As Kasse.TmxQuavariaKonto In Me._KtoLst
                    Found = False
                    ' Accounts with an ID of 0 or less, and accounts flagged IsBook, are never
                    ' listed.
                    If cnt.ID > 0 And Not cnt.IsBook Then
                        TxT = cnt.KtoNr.ToString
                        If TxT.Length > TagTxt.Length Then
                            Found = TxT.StartsWith(TagTxt)
                        Else
                            Found = TagTxt.StartsWith(TxT)
                        End If
                        If Found Then
                            Row = Me.lvwSel.Rows.Add
                            With Row
                                ' The row's Tag holds the account itself, so OK and Return can
                                ' hand it back through QuavitoKtoResult without a lookup.
                                .Tag = cnt
                                ' Deleted accounts are still listed, but drawn struck through, so
                                ' the user can see them and pick them.
                                .IsStrikeOut = cnt.Deleted
                                .Add(cnt.KtoNr)
                                .Add(cnt.DatevKto)
                                .Add(cnt.KtoBez)
                            End With
                        End If
                    End If
                Next
            Else
                For Each cnt As Kasse.TmxQuavariaKonto In Me._KtoLst
                    If cnt.ID > 0 And Not cnt.IsBook Then
                        Row = Me.lvwSel.Rows.Add
                        With Row
                            .Tag = cnt
                            .IsStrikeOut = cnt.Deleted
                            .Add(cnt.KtoNr)
                            .Add(cnt.DatevKto)
                            .Add(cnt.KtoBez)
                            ' The unfiltered fill also adds two cells with empty text that carry
                            ' the IsDeAct and IsSystem values; the filtered fill adds only the
                            ' three visible columns.
                            .Add("", cnt.IsDeAct)
                            .Add("", cnt.IsSystem)
                        End With
                    End If
                Next
            End If

            Call Me.lvwSel.Refresh()
            ' Focus goes back to the list so the arrow keys and Return work at once.
            Me.lvwSel.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lvwSel_QuavitoHeaderClicked(ByVal Sender As Object, ByRef e As QuavitoCcListHdrEventArgs) Handles lvwSel.QuavitoHeaderClicked

        ' Picking a column sets the sort field and resets the other two headers to no marker, so
        ' only one column ever shows a direction.
        Select Case e.Column.ColumnIDX
            Case 0
                Me._SortMode = Kasse.TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoNr
                Me.lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                Me.lvwSel.Headers(2).SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                ' Toggles the direction: a column showing ascending becomes descending; any other
                ' state, including one reset by an earlier click elsewhere, becomes ascending.
                If e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtASC Then
                    e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtDESC
                    _SortAsc = False
                Else
                    e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtASC
                    _SortAsc = True
                End If
            Case 1
                Me._SortMode = Kasse.TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoDtv
                Me.lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                Me.lvwSel.Headers(2).SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                If e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtASC Then
                    e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtDESC
                    _SortAsc = False
                Else
                    e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtASC
                    _SortAsc = True
                End If
            Case 2
                Me._SortMode = Kasse.TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoBez
                Me.lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                Me.lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.quavitoSrtNothing
                If e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtASC Then
                    e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtDESC
                    _SortAsc = False
                Else
                    e.Column.SortMode = QuavitoCcListSortMode.quavitoSrtASC
                    _SortAsc = True
                End If
        End Select
        ' Re-sorts and refills the rows with the new field and direction, with the current _KtoNr
        ' filter still applied.
        Call Me.InitList()
    End Sub
End Class
