''' <summary>
''' A user control that lists booking rows in lvwSel, with text, incoming, outgoing, running
''' balance, tax rate and account columns, and lets the user type rows in place through five editor
''' controls placed inside the list view. A click on empty space or a double-click starts a new row
''' (NewItem) or edits an existing one (EditItem), setting either _DataNew or _DataEdit. Each
''' editor's Enter handler loads its value from that object, and its Validated handler writes the
''' value back and moves focus to the next editor. Ctrl+Return sets _SaveData so the next validation
''' calls SaveData, and Escape also sets _IsExit to discard the entry. SaveData commits the row, or
''' turns a changed row into a cancelled original plus an edited copy; Recalc then rebuilds the
''' running balances and RefreshList redraws every row from its Tag.
''' </summary>
Public Class ucQuavariaEing

    ''' <summary>
    ''' Format for every amount: thousands separator and two decimals, so 1234.5 shows as 1,234.50
    ''' using the current culture's separators.
    ''' </summary>
    Private Const cBETRFMT As String = "#,##0.00"
    Private Const cClmBT As String = "BT"
    ''' <summary>
    ''' Sub-item keys: cells are looked up by name, as in SubItems(cClmEG), so every row must add
    ''' its five sub-items under these names or lookups return Nothing.
    ''' </summary>
    Private Const cClmEG As String = "EG"
    Private Const cClmAG As String = "AG"
    Private Const cClmBS As String = "BS"
    Private Const cClmST As String = "ST"
    Private Const cClmKT As String = "KT"

    ''' <summary>
    ''' True only while lvwSel_Resize runs; it lets column widths change and makes
    ''' ColumnWidthChanged move the editors.
    ''' </summary>
    Private _IsInternal As Boolean
    ''' <summary>
    ''' While a row is open, exactly one of _DataEdit and _DataNew is set, and the editors read and
    ''' write that object; both Nothing means no entry is in progress.
    ''' </summary>
    Private _DataEdit As quavitoAccItm
    Private _DataNew As quavitoAccItm
    ''' <summary>
    ''' Row the editors belong to: GeneralValidated writes into its cells and GeneralVisibleChanged
    ''' aligns editors with its top.
    ''' </summary>
    Private _CrntLvw As ListViewItem
    ''' <summary>
    ''' Set by General_KeyDown and read by the next Validated event, which then saves or, together
    ''' with _IsExit, discards.
    ''' </summary>
    Private _SaveData As Boolean = False
    Private _IsExit As Boolean = False
    ''' <summary>
    ''' Kept from MouseDown because the DoubleClick event carries no coordinates.
    ''' </summary>
    Private _LastMousePos As Point
    ''' <summary>
    ''' Created on first use in RefreshList and released in the Disposed handler.
    ''' </summary>
    Private _FontBold As Font
    Private _FontStrike As Font

    ''' <summary>
    ''' The editors are children of lvwSel; each Left is the sum of the widths of the columns to its
    ''' left (Bez, Ein, Aus, Bst, Mwst), so with widths 250, 80, 80, 90 and 60 _cmbKto starts at
    ''' 560.
    ''' </summary>
    Private WithEvents _cmbKto As New ComboBox
    Private WithEvents _cmbMwst As New ComboBox
    Private WithEvents _txtBt As New TextBox
    Private WithEvents _txtEin As New TextBox
    Private WithEvents _txtAus As New TextBox

    ''' <summary>
    ''' Moves the editors to follow the columns, but only while Resize is changing widths, since
    ''' ColumnWidthChanging blocks every other change.
    ''' </summary>
    Private Sub lvwSel_ColumnWidthChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles lvwSel.ColumnWidthChanged
        Try
            If (_IsInternal) Then
                _cmbKto.Left = clmBez.Width + clmAus.Width + clmEin.Width + clmBst.Width + clmMwst.Width
                _cmbMwst.Left = clmBez.Width + clmAus.Width + clmEin.Width + clmBst.Width
                _txtEin.Left = clmBez.Width
                _txtAus.Left = clmBez.Width + clmEin.Width
            End If
        Catch x As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Setting NewWidth back to the current width cancels a drag by the user, so only Resize can
    ''' change column widths.
    ''' </summary>
    Private Sub lvwSel_ColumnWidthChanging(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lvwSel.ColumnWidthChanging
        If Not _IsInternal Then
            e.NewWidth = lvwSel.Columns(e.ColumnIndex).Width
        End If

    End Sub

    Private Sub lvwSel_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.DoubleClick

        ' While a new row is pending, a double-click on empty space does nothing, because MouseUp
        ' on empty space has already added a blank row and a second one must not be added.
        If Not _DataNew Is Nothing AndAlso lvwSel.GetItemAt(_LastMousePos.X, _LastMousePos.Y) Is Nothing Then Exit Sub
        ' A hit on a row opens that row for editing; no hit starts a new row.
        _CrntLvw = lvwSel.GetItemAt(_LastMousePos.X, _LastMousePos.Y)
        If _CrntLvw Is Nothing Then
            NewItem()
        Else
            EditItem(_CrntLvw)
        End If
    End Sub

    Private Sub lvwSel_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseDoubleClick

    End Sub

    Private Sub lvwSel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseDown
        _LastMousePos = e.Location
    End Sub

    ''' <summary>
    ''' A single click below the rows starts a new row unless one is already pending.
    ''' </summary>
    Private Sub lvwSel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseUp

        Try
            If _DataNew Is Nothing AndAlso lvwSel.GetItemAt(e.X, e.Y) Is Nothing Then
                NewItem()
            End If
        Catch x As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The description column takes the remaining client width: with a client width of 700 and the
    ''' other columns summing to 400 it gets 300; below 250 it stays at 250 and the list scrolls.
    ''' </summary>
    Private Sub lvwSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.Resize

        Try
            ' Lets ColumnWidthChanging accept the new width; Finally resets the flag even if an
            ' exception occurs.
            _IsInternal = True

            clmBez.Width = lvwSel.ClientSize.Width - (clmAus.Width + clmBst.Width + clmEin.Width + clmGKTO.Width + clmMwst.Width)
            If clmBez.Width < 250 Then clmBez.Width = 250

            _cmbKto.Left = clmBez.Width + clmAus.Width + clmEin.Width + clmBst.Width + clmMwst.Width
            _cmbKto.Width = clmGKTO.Width
            _cmbMwst.Left = clmBez.Width + clmAus.Width + clmEin.Width + clmBst.Width
            _cmbMwst.Width = clmMwst.Width

            _txtEin.Left = clmBez.Width
            _txtEin.Width = clmEin.Width
            _txtAus.Left = clmBez.Width + clmEin.Width
            _txtAus.Width = clmAus.Width
            _txtBt.Width = clmBez.Width
        Finally
            _IsInternal = False
        End Try

    End Sub

    ''' <summary>
    ''' Releases the two fonts created in RefreshList, if they were created.
    ''' </summary>
    Private Sub ucQuavariaEing_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not _FontBold Is Nothing Then _FontBold.Dispose()
        If Not _FontStrike Is Nothing Then _FontStrike.Dispose()
    End Sub

    Private Sub ucQuavariaEing_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        lvwSel.Focus()
    End Sub

    ''' <summary>
    ''' Builds the hidden editors, places them inside lvwSel so their coordinates match the rows,
    ''' and adds the fixed carry-over row.
    ''' </summary>
    Private Sub ucQuavariaEing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        With _cmbKto
            .Name = "cmbKto"
            .DropDownStyle = ComboBoxStyle.DropDownList
            With .Items
                .Add("1000 - Konto 1")
                .Add("1001 - Konto 2")
                .Add("1002 - Konto 3")
                .Add("1003 - Konto 4")
                .Add("1004 - Konto 5")
                .Add("1005 - Konto 6")
                .Add("1006 - Konto 7")
                .Add("1007 - Konto 8")
                .Add("1008 - Konto 9")
                .Add("1009 - Konto 10")
                .Add("1010 - Konto 11")
            End With
            .DropDownWidth = 250
            ' Starting at index 0 means GeneralValidated never reads SelectedIndex -1.
            .SelectedIndex = 0
            .Visible = False
            .Width = clmGKTO.Width
            .FlatStyle = Windows.Forms.FlatStyle.Flat
            ' TabIndex order 0 to 4 (_txtBt, _txtEin, _txtAus, _cmbMwst, _cmbKto) is the order
            ' GetNextControl follows; after _cmbKto it returns Nothing and the handlers fall back
            ' to _txtBt.
            .TabIndex = 4
        End With
        lvwSel.Controls.Add(_cmbKto)
        _cmbKto.Left = clmBez.Width + clmAus.Width + clmEin.Width + clmBst.Width + clmMwst.Width

        With _cmbMwst
            .Name = "cmbMwst"
            .DropDownStyle = ComboBoxStyle.DropDownList
            With .Items
                ' The item order must match the mapping in General_Enter and GeneralValidated
                ' (index 0 for 19, 1 for 7, 2 for 0); adding or reordering rates means changing
                ' both.
                .Add("19,0 %")
                .Add("7,0 %")
                .Add("0,0 %")
            End With
            .DropDownWidth = 250
            .SelectedIndex = 0
            .Visible = False
            .Width = clmMwst.Width
            .FlatStyle = Windows.Forms.FlatStyle.Flat
            .TabIndex = 3
        End With
        lvwSel.Controls.Add(_cmbMwst)
        _cmbMwst.Left = clmBez.Width + clmAus.Width + clmEin.Width + clmBst.Width

        With _txtBt
            .Name = "txtBt"
            .Width = clmBez.Width
            .Multiline = True
            .WordWrap = True
            .ScrollBars = ScrollBars.Both
            .Left = 0
            .Visible = False
            .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            .TabIndex = 0
        End With
        lvwSel.Controls.Add(_txtBt)

        With _txtEin
            .Name = "txtEin"
            .Width = clmEin.Width
            .Left = clmBez.Width
            .TextAlign = HorizontalAlignment.Right
            .Visible = False
            .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            .TabIndex = 1
        End With
        lvwSel.Controls.Add(_txtEin)

        With _txtAus
            .Name = "txtAus"
            .Width = clmEin.Width
            .Left = clmBez.Width + clmEin.Width
            .TextAlign = HorizontalAlignment.Right
            .Visible = False
            .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            .TabIndex = 2
        End With
        lvwSel.Controls.Add(_txtAus)

        'Add static line
        Dim x As New quavitoAccItm("Übertrag vom Vortag", 0, 0, 562.35D, 0, "")
        x.NoEdit = True
        With lvwSel.Items.Add(x.Text)
            With .SubItems.Add(x.Eingang.ToString(cBETRFMT))
                .Name = cClmEG
            End With
            With .SubItems.Add(x.Ausgang.ToString(cBETRFMT))
                .Name = cClmAG
            End With
            With .SubItems.Add(x.Bestand.ToString(cBETRFMT))
                .Name = cClmBS
            End With
            With .SubItems.Add("---")
                .Name = cClmST
            End With
            With .SubItems.Add("---")
                .Name = cClmKT
            End With
            .Tag = x
            lblTag.Text = "Buchungstag: " & Now.ToString("dd/MM/yyyy")
            ' The description editor is three row heights tall, so wrapped text stays readable
            ' over the row.
            _txtBt.Height = 3 * .GetBounds(ItemBoundsPortion.Entire).Height
        End With
    End Sub

    ''' <summary>
    ''' Appends a blank row with the five named cells, tags it with the new object and shows the
    ''' description editor, whose Enter handler then loads the object's text; exceptions are
    ''' ignored.
    ''' </summary>
    Private Sub NewItem()

        Try
            ' Clearing _DataEdit makes Enter and Validated target _DataNew.
            _DataEdit = Nothing
            _DataNew = New quavitoAccItm

            _CrntLvw = lvwSel.Items.Add("")
            With _CrntLvw
                With .SubItems.Add("")
                    .Name = cClmEG
                End With
                With .SubItems.Add("")
                    .Name = cClmAG
                End With
                With .SubItems.Add("")
                    .Name = cClmBS
                End With
                With .SubItems.Add("")
                    .Name = cClmST
                End With
                With .SubItems.Add("")
                    .Name = cClmKT
                End With
                ' The Tag holds the same object the editors change until SaveData replaces it with
                ' a clone.
                .Tag = _DataNew
                .EnsureVisible()
            End With
            _txtBt.Visible = True
            _txtBt.Focus()
            lvwSel.Refresh()
            _txtBt.BringToFront()
            _txtBt.Refresh()
        Catch x As Exception

        End Try
    End Sub

    ''' <summary>
    ''' _CrntLvw has already been set by the DoubleClick handler; rows marked NoEdit (the carry-over
    ''' and cancelled rows) start a new row instead.
    ''' </summary>
    Private Sub EditItem(ByVal LvwItm As ListViewItem)

        Try
            Dim x As quavitoAccItm = CType(LvwItm.Tag, quavitoAccItm)
            If x.NoEdit Then
                NewItem()
            Else
                ' Editing a clone leaves the original in the Tag, so SaveData can still cancel it
                ' and the No or Escape paths can restore the row from it.
                _DataEdit = CType(LvwItm.Tag, quavitoAccItm).MyClone
                _DataNew = Nothing
                _txtBt.Visible = True
                _txtBt.Focus()
                lvwSel.Refresh()
                _txtBt.BringToFront()
                _txtBt.Refresh()
            End If
        Catch x As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the current value into whichever editor gains focus; Select Case True runs the branch
    ''' whose control equals sender.
    ''' </summary>
    Private Sub General_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmbKto.Enter, _cmbMwst.Enter, _txtBt.Enter, _txtAus.Enter, _txtEin.Enter

        Dim x As Control = CType(sender, Control)
        If Not _DataNew Is Nothing Or Not _DataEdit Is Nothing Then

            Dim o As quavitoAccItm
            If _DataEdit Is Nothing Then
                o = _DataNew
            Else
                o = _DataEdit
            End If

            Select Case (True)
                Case sender.Equals(_cmbKto)
                    ' Konto holds the full item text, such as "1003 - Konto 4", so a match on the
                    ' first four characters finds its item; when several items match, the loop
                    ' keeps the last one.
                    If String.IsNullOrEmpty(o.Konto) Then
                        _cmbKto.SelectedIndex = 0
                    Else
                        For i As Integer = 0 To _cmbKto.Items.Count - 1
                            If _cmbKto.Items(i).ToString.StartsWith(o.Konto.Substring(0, 4)) Then
                                _cmbKto.SelectedIndex = i
                            End If
                        Next
                    End If

                Case sender.Equals(_cmbMwst)
                    ' Rates other than 19, 7 or 0 show as 19.
                    Select Case o.MwSt
                        Case 19
                            _cmbMwst.SelectedIndex = 0
                        Case 7
                            _cmbMwst.SelectedIndex = 1
                        Case 0
                            _cmbMwst.SelectedIndex = 2
                        Case Else
                            _cmbMwst.SelectedIndex = 0
                    End Select

                Case sender.Equals(_txtAus)
                    _txtAus.Text = o.Ausgang.ToString(cBETRFMT)

                Case sender.Equals(_txtEin)
                    _txtEin.Text = o.Eingang.ToString(cBETRFMT)

                Case sender.Equals(_txtBt)
                    _txtBt.Text = o.Text
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Return and Escape are marked handled and focus moves to the next editor, which raises
    ''' Validated on this one; there the flags decide between moving on, saving and discarding.
    ''' </summary>
    Private Sub General_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _cmbKto.KeyDown, _cmbMwst.KeyDown, _txtBt.KeyDown, _txtAus.KeyDown, _txtEin.KeyDown

        Dim x As Control = lvwSel.GetNextControl(CType(sender, Control), True)

        If x Is Nothing Then
            x = _txtBt
        End If

        Select Case (e.KeyCode)
            Case Keys.Return
                ' Plain Return only moves to the next editor; Ctrl+Return also asks for a save.
                If e.Modifiers = Keys.Control Or e.Modifiers = Keys.ControlKey Then
                    _SaveData = True
                End If
                e.Handled = True
                e.SuppressKeyPress = True

            ' Escape sets both flags, and GeneralValidated treats that pair as discard.
            Case Keys.Escape
                _SaveData = True
                _IsExit = True
                e.Handled = True
        End Select

        If e.Handled Then
            x.BringToFront()
            x.Refresh()
            x.Visible = True
            x.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Writes the leaving editor's value into the open object and into the current row, then moves
    ''' on, discards or saves depending on the flags from General_KeyDown.
    ''' </summary>
    Private Sub GeneralValidated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmbKto.Validated, _cmbMwst.Validated, _txtBt.Validated, _txtAus.Validated, _txtEin.Validated

        Dim x As Control = lvwSel.GetNextControl(CType(sender, Control), True)

        If x Is Nothing Then
            x = _txtBt
        End If

        If Not _DataNew Is Nothing Or Not _DataEdit Is Nothing Then

            Dim o As quavitoAccItm
            If _DataEdit Is Nothing Then
                o = _DataNew
            Else
                o = _DataEdit
            End If

            Select Case (True)
                Case sender.Equals(_cmbKto)
                    ' Stores the whole item text, which General_Enter matches again by its first
                    ' four characters.
                    o.Konto = _cmbKto.Items(_cmbKto.SelectedIndex).ToString
                    _CrntLvw.SubItems(cClmKT).Text = o.Konto

                Case sender.Equals(_cmbMwst)
                    Select Case _cmbMwst.SelectedIndex
                        Case 0
                            o.MwSt = 19
                        Case 1
                            o.MwSt = 7
                        Case Else
                            o.MwSt = 0
                    End Select
                    ' Shows the rate with one decimal, so 7 becomes "7.0".
                    _CrntLvw.SubItems(cClmST).Text = o.MwSt.ToString("#0.0")

                Case sender.Equals(_txtAus)
                    Dim betrAus As Decimal
                    ' Amounts are parsed with the current culture; input that fails to parse
                    ' leaves the previous amount unchanged.
                    If Decimal.TryParse(_txtAus.Text, betrAus) Then
                        o.Ausgang = betrAus
                        _CrntLvw.SubItems(cClmAG).Text = o.Ausgang.ToString(cBETRFMT)
                        _CrntLvw.SubItems(cClmEG).Text = o.Eingang.ToString(cBETRFMT)
                    End If

                Case sender.Equals(_txtEin)
                    Dim betrEin As Decimal
                    If Decimal.TryParse(_txtEin.Text, betrEin) Then
                        o.Eingang = betrEin
                        _CrntLvw.SubItems(cClmAG).Text = o.Ausgang.ToString(cBETRFMT)
                        _CrntLvw.SubItems(cClmEG).Text = o.Eingang.ToString(cBETRFMT)
                    End If

                Case sender.Equals(_txtBt)
                    o.Text = _txtBt.Text
                    _CrntLvw.Text = o.Text
            End Select

            ' Without a save request, this editor is hidden and the next one is shown and focused.
            If Not _SaveData Then
                If Not x Is Nothing Then
                    CType(sender, Control).Visible = False
                    x.BringToFront()
                    x.Refresh()
                    x.Visible = True
                    x.Focus()
                End If
            Else
                ' Discard: all editors are cleared and hidden, a pending new row is removed, and
                ' an edited row is redrawn from its Tag, which still holds the unchanged original.
                If _IsExit Then
                    For Each c As Control In lvwSel.Controls
                        Try
                            c.Text = ""
                        Catch ex As Exception

                        End Try
                        c.Visible = False
                    Next
                    If Not _DataNew Is Nothing Then
                        lvwSel.Items.Remove(_CrntLvw)
                    Else
                        RefreshList()
                    End If
                    _CrntLvw = Nothing
                    _DataEdit = Nothing
                    _DataNew = Nothing
                    _IsExit = False
                    _SaveData = False
                    lvwSel.Focus()
                Else
                    SaveData()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Puts a shown editor on the current row's top edge so it overlays that row.
    ''' </summary>
    Private Sub GeneralVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmbKto.VisibleChanged, _cmbMwst.VisibleChanged, _txtAus.VisibleChanged, _txtBt.VisibleChanged, _txtEin.VisibleChanged
        Dim x As Control = CType(sender, Control)
        If x.Visible Then
            x.Top = _CrntLvw.Position.Y
        End If
    End Sub

    ''' <summary>
    ''' Commits the open entry. A changed edit is confirmed first, and Yes cancels the original and
    ''' inserts the edited copy; an unchanged edit only resets the flags and redraws. A new entry is
    ''' written into its row, and another blank row is started.
    ''' </summary>
    Private Sub SaveData()

        If Not _DataEdit Is Nothing Then
            If _DataEdit.IsDifferent Then
                Dim Antw As MsgBoxResult = MsgBox("Möchten Sie die Änderungen speichern? Es wird ein Stornodatensatz erzeugt!", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Sicherheitsnachfrage")
                Dim AitmLukp As quavitoAccItm = Nothing
                If Antw = MsgBoxResult.Yes Then
                    ' The rows are copied into a Collection because Items cannot change during the
                    ' For Each; they are re-added in their old order, with the edited copy right
                    ' after the cancelled original.
                    Dim colNew As New Collection
                    For Each lvwItm As ListViewItem In lvwSel.Items
                        colNew.Add(lvwItm)
                        If lvwItm.Equals(_CrntLvw) Then
                            AitmLukp = CType(_CrntLvw.Tag, quavitoAccItm)
                            ' Storno makes Recalc count the original as 0 and RefreshList strike
                            ' it through; NoEdit stops it from being edited again.
                            AitmLukp.Storno = True
                            AitmLukp.NoEdit = True

                            Dim neuItm As New ListViewItem(_DataEdit.Text)
                            With neuItm
                                With .SubItems.Add("")
                                    If _DataEdit.Eingang > 0 Then .Text = _DataEdit.Eingang.ToString(cBETRFMT)
                                    .Name = cClmEG
                                End With
                                With .SubItems.Add("")
                                    If _DataEdit.Ausgang > 0 Then .Text = _DataEdit.Ausgang.ToString(cBETRFMT)
                                    .Name = cClmAG
                                End With
                                With .SubItems.Add("")
                                    .Name = cClmBS
                                End With
                                With .SubItems.Add("")
                                    If _DataEdit.MwSt >= 0 Then .Text = _DataEdit.MwSt.ToString(cBETRFMT)
                                    .Name = cClmST
                                End With
                                With .SubItems.Add("")
                                    If _DataEdit.MwSt >= 0 Then .Text = _DataEdit.Konto
                                    .Name = cClmKT
                                End With
                            End With
                            neuItm.Tag = _DataEdit
                            colNew.Add(neuItm)
                        End If
                    Next
                    lvwSel.Items.Clear()
                    For Each neuItm As ListViewItem In colNew
                        lvwSel.Items.Add(neuItm)
                    Next
                    Recalc()
                Else
                    ' No: the row's cells are restored from the untouched original in its Tag and
                    ' the clone is dropped.
                    AitmLukp = CType(_CrntLvw.Tag, quavitoAccItm)
                    With _CrntLvw
                        .Text = AitmLukp.Text
                        .SubItems(cClmAG).Text = AitmLukp.Ausgang.ToString(cBETRFMT)
                        .SubItems(cClmEG).Text = AitmLukp.Eingang.ToString(cBETRFMT)
                        .SubItems(cClmST).Text = AitmLukp.MwSt.ToString("#0.0") & " %"
                        .SubItems(cClmKT).Text = AitmLukp.Konto
                    End With
                End If
                Recalc()

                For Each c As Control In lvwSel.Controls
                    Try
                        c.Text = ""
                    Catch ex As Exception

                    End Try
                    c.Visible = False
                Next
                _CrntLvw = Nothing
                _DataEdit = Nothing
                _DataNew = Nothing
                lvwSel.Focus()
            End If

        Else
            With _CrntLvw
                .Text = _DataNew.Text
                .SubItems(cClmAG).Text = _DataNew.Ausgang.ToString(cBETRFMT)
                .SubItems(cClmEG).Text = _DataNew.Eingang.ToString(cBETRFMT)
                .SubItems(cClmST).Text = _DataNew.MwSt.ToString("#0.0") & " %"
                .SubItems(cClmKT).Text = _DataNew.Konto
                ' A clone goes into the Tag, so the object used while typing is no longer tied to
                ' the saved row.
                .Tag = _DataNew.MyClone
                For Each c As Control In lvwSel.Controls
                    Try
                        c.Text = ""
                    Catch ex As Exception

                    End Try
                    c.Visible = False
                Next
                Recalc()
                _CrntLvw = Nothing
                _DataEdit = Nothing
                _DataNew = Nothing
                ' Starts the next blank row at once, so entries can be typed one after another.
                NewItem()
            End With
        End If

        _IsExit = False
        _SaveData = False

        RefreshList()
    End Sub

    ''' <summary>
    ''' Rebuilds running balances from top to bottom, starting at row 0's Bestand. Row 0 is visited
    ''' too, so its own incoming minus outgoing is added to that start; the carry-over keeps 562.35
    ''' only while both are zero.
    ''' </summary>
    Private Sub Recalc()

        Dim bs As Decimal = CType(lvwSel.Items.Item(0).Tag, quavitoAccItm).Bestand
        Dim bt As Decimal = 0
        Dim Aitm As quavitoAccItm = Nothing

        For Each lvwItm As ListViewItem In lvwSel.Items
            Try
                Aitm = CType(lvwItm.Tag, quavitoAccItm)

                ' Each row adds incoming minus outgoing, and a cancelled row counts nothing, as its
                ' edited copy follows it. From a carry-over of 562.35, a row with 100.00 incoming
                ' gives 662.35; once that row is cancelled it gives 562.35 instead.
                bt = Aitm.Eingang - Aitm.Ausgang
                If Aitm.Storno Then bt = 0
                bs += bt

                ' Writing the balance back lets RefreshList show it and makes row 0's updated
                ' Bestand the start value for the next run.
                Aitm.Bestand = bs
                lvwItm.SubItems(cClmBS).Text = bs.ToString(cBETRFMT)

            Catch x As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Redraws every row from its Tag: bold for normal rows, bold strikeout for cancelled ones. An
    ''' exception stops the remaining rows, since the Try wraps the whole loop.
    ''' </summary>
    Private Sub RefreshList()
        Try
            For Each lvwItm As ListViewItem In lvwSel.Items
                Dim x As quavitoAccItm = CType(lvwItm.Tag, quavitoAccItm)

                If _FontBold Is Nothing Then _FontBold = New Font(lvwSel.Font, FontStyle.Bold)
                If _FontStrike Is Nothing Then _FontStrike = New Font(lvwSel.Font, FontStyle.Strikeout Or FontStyle.Bold)
                lvwItm.Font = If(x.Storno, _FontStrike, _FontBold)
                ' Without this, per-cell fonts and the red balance color would be ignored in
                ' favour of the row's style.
                lvwItm.UseItemStyleForSubItems = False
                For Each si As ListViewItem.ListViewSubItem In lvwItm.SubItems
                    si.Font = lvwItm.Font
                Next

                lvwItm.Text = x.Text
                ' Zero or negative amounts show an empty cell rather than 0.00.
                If x.Eingang > 0 Then
                    lvwItm.SubItems(cClmEG).Text = x.Eingang.ToString(cBETRFMT)
                Else
                    lvwItm.SubItems(cClmEG).Text = String.Empty
                End If

                If x.Ausgang > 0 Then
                    lvwItm.SubItems(cClmAG).Text = x.Ausgang.ToString(cBETRFMT)
                Else
                    lvwItm.SubItems(cClmAG).Text = String.Empty
                End If

                lvwItm.SubItems(cClmBS).Text = x.Bestand.ToString(cBETRFMT)
                ' A negative balance such as -12.50 shows in red; otherwise the cell takes the
                ' row's color.
                lvwItm.SubItems(cClmBS).ForeColor = If(x.Bestand < 0, Color.Red, lvwItm.ForeColor)

                If x.MwSt >= 0 Then
                    lvwItm.SubItems(cClmST).Text = x.MwSt.ToString("#0.0") & "%"
                Else
                    lvwItm.SubItems(cClmST).Text = String.Empty
                End If

                lvwItm.SubItems(cClmKT).Text = x.Konto
            Next

        Catch x As Exception

        End Try
    End Sub

End Class
