' Handles the shift data control's keyboard shortcuts, its load and the trip list's check and
' double-click events, turning dialog input into list rows. Letter keys open booking dialogs: B,
' K, P and S add trips booked without the meter to lvwSelFare, while T and A add tip, fuel and
' other cost rows to LvwSelKst. Each new row keeps the dialog's data in a Tag so that it can be
' reopened later. In the trip list, the rate, B19, UB and failure check cells are kept consistent
' with each other and with the trip item's VatIDX, and _isIntern keeps the handler from acting on
' its own changes. Double-clicking a trip row reopens the matching dialog and writes the result
' back into the row, or resets it. _LastEditTripRow and _LastEditCostRow are set here to mark
' which list was edited last.
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.Gui

Partial Public Class ucShtDta2
    Inherits System.Windows.Forms.UserControl
    Implements IQuavitoGuiBaseMemberOld

#Region " Lokale Variable "

#End Region

#Region " KeyDown "
    ''' <summary>
    ''' The same handler serves the control, both lists and the navigation button, so the shortcuts
    ''' work wherever the focus is. Only the letters matched below are handled and their key press
    ''' is suppressed. Every other key passes through unchanged.
    ''' </summary>
    Private Sub ucShtDta2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, lvwSelFare.KeyDown, LvwSelKst.KeyDown, quavitoNavNext.KeyDown
        ' The offset from Keys.A turns a letter into 0 to 25, because the Keys values for A to Z
        ' are consecutive. For example, B gives 1, K gives 10, P gives 15, S gives 18 and T gives
        ' 19. Keys that are not letters give values that no case matches.
        Dim _idx As Integer = CInt(e.KeyCode) - Keys.A 'Schnell-Taste
        Select Case _idx
            Case 1 'B
                e.SuppressKeyPress = True
                ' -2 is written before a trip is added by shortcut. The navigation and check
                ' handlers write -1 instead, and a double-click writes the row index.
                _LastEditTripRow = -2
                ' This dialog books a Botenfahrt without a trip item from the meter, so it starts
                ' with cash payment and no trip data.
                Dim frm As New frmBFht
                Dim _newItm As QuavitoCcListItem = Nothing
                With frm
                    .TmxDvrIsChief = _DrvIsChief
                    .TmxTrip = Nothing
                    .tmxTitle.Text = "Botenfahrt ohne Taxameter buchen"
                    .txtBuch.Text = "Botenfahrt ohne Taxameter"
                    .TmxZhlgArt = ZahlArten.BarZahlung
                    .StartPosition = FormStartPosition.CenterParent
                    ' A row is added only on OK. Any other result just disposes the dialog after
                    ' the With block.
                    Select Case .ShowDialog(Me)
                        Case DialogResult.OK
                            Dim _newRow As QuavitoCcListRow = Nothing
                            'neue Zeile erstellen
                            _newRow = lvwSelFare.Rows.Add
                            ' Cells are filled in the list's column order: the label, the shift
                            ' start date, the price and then the check cells. The Boolean
                            ' arguments decide which check cells start checked. For a Botenfahrt
                            ' this is the sixth and eighth cell, and the ninth cell is checked
                            ' only for non-cash payment.
                            _newRow.Add("Botenfahrt")
                            _newRow.Add(_ShiftCrnt.StartDate)
                            _newRow.Add(.txtPrice.Value)
                            _newRow.Add(String.Empty, False)
                            _newRow.Add(String.Empty, False)
                            _newRow.Add(String.Empty, True)
                            _newRow.Add(String.Empty, False)
                            _newRow.Add(String.Empty, True)
                            ' The ninth cell is checked when the chosen payment kind ranks above
                            ' cash in ZahlArten. The double-click handler reads this same cell as
                            ' "UB".
                            _newRow.Add(String.Empty, .TmxZhlgArt > ZahlArten.BarZahlung)
                            ' The last cell's Tag holds the dialog's data. On a double-click, a
                            ' String Tag is passed back to the dialog so the earlier input is
                            ' restored.
                            _newRow.Add("vorhanden").Tag = .TmxGetData
                            ' Moves the first shown row to eight rows before the new one, so that
                            ' the new row stays in view after Refresh.
                            lvwSelFare.DisplayFromIndex = _newRow.Index - 8
                            lvwSelFare.Refresh()
                    End Select
                End With
                frm.Dispose()
            ' K, P and S share one dialog. The second offset, counted from Keys.K, picks the
            ' preset: K gives 0 for Krankenfahrt, P gives 5 for Personenfahrt and S gives 8 for
            ' Schülerfahrt.
            Case 10, 15, 18 'KPS
                e.SuppressKeyPress = True
                _LastEditTripRow = -2
                Dim frm As New frmPFht
                Dim _newItm As QuavitoCcListItem = Nothing
                With frm
                    .QuavitoDvrIsChief = _DrvIsChief
                    .QuavitoTrip = Nothing
                    .quavitoTitle.Text = "Personenfahrt ohne Taxameter buchen"
                    ' Krankenfahrt and Personenfahrt start at the 19 % rate. Schülerfahrt starts
                    ' at 0 %, and the trip kind box is checked to match.
                    Select Case CInt(e.KeyCode) - Keys.K 'Schnell-Taste
                        Case 5
                            .txtBuch.Text = "Personenfahrt ohne Taxameter"
                            .quavitoChkMwSt19.Checked = True
                            .quavitoChkArtP.Checked = True
                        Case 0
                            .txtBuch.Text = "Krankenfahrt ohne Taxameter"
                            .quavitoChkMwSt19.Checked = True
                            .quavitoChkArtK.Checked = True
                        Case 8
                            .txtBuch.Text = "Schülerfahrt ohne Taxameter"
                            .quavitoChkMwSt00.Checked = True
                            .quavitoChkArtS.Checked = True
                    End Select
                    .QuavitoZhlgArt = ZahlArten.BarZahlung
                    .StartPosition = FormStartPosition.CenterParent
                    .txtBuch.Focus()
                    Select Case .ShowDialog(Me)
                        Case DialogResult.OK
                            Dim _newRow As QuavitoCcListRow = Nothing
                            'neue Zeile erstellen
                            _newRow = lvwSelFare.Rows.Add
                            ' The short row label follows the same key offset as the preset above,
                            ' so a K row is labelled as a Krankenfahrt.
                            Select Case CInt(e.KeyCode) - Keys.K 'Schnell-Taste
                                Case 5
                                    _newRow.Add("Pers.fahrt")
                                Case 0
                                    _newRow.Add("Krankenfht.")
                                Case 8
                                    _newRow.Add("Schülerfht.")
                            End Select
                            _newRow.Add(_ShiftCrnt.StartDate)
                            _newRow.Add(.txtPrice.Value)
                            _newRow.Add(String.Empty, False)
                            ' The three cells after the first check cell encode the VAT rate, with
                            ' exactly one of them checked. A 0 % rate checks the third, 19 % the
                            ' second and 7 % the first. If none of the dialog's rate boxes is
                            ' checked, no case matches and the three cells are not added.
                            Select Case True
                                Case frm.quavitoChkMwSt00.Checked
                                    _newRow.Add(String.Empty, False)
                                    _newRow.Add(String.Empty, False)
                                    _newRow.Add(String.Empty, True)
                                Case frm.quavitoChkMwSt19.Checked
                                    _newRow.Add(String.Empty, False)
                                    _newRow.Add(String.Empty, True)
                                    _newRow.Add(String.Empty, False)
                                Case frm.quavitoChkMwSt07.Checked
                                    _newRow.Add(String.Empty, True)
                                    _newRow.Add(String.Empty, False)
                                    _newRow.Add(String.Empty, False)
                            End Select
                            _newRow.Add(String.Empty, False)
                            _newRow.Add(String.Empty, .QuavitoZhlgArt > ZahlArten.BarZahlung)
                            _newRow.Add("vorhanden").Tag = .QuavitoGetData
                            lvwSelFare.DisplayFromIndex = _newRow.Index - 8
                            lvwSelFare.Refresh()
                    End Select
                End With
                frm.Dispose()
            ' With Shift or Control held, T books a tip. A plain T books a fuel receipt.
            Case 19 'T
                e.SuppressKeyPress = True
                _LastEditCostRow = -2
                ' This tests the modifier flags with a bitwise Or. Either modifier alone is enough
                ' to choose the tip dialog.
                If e.Shift Or e.Control Then
                    Dim frm As New frmTip
                    With frm
                        .QuavitoDvrIsChief = _DrvIsChief
                        ' 19 % is checked first and then overridden: a driver's tip gets 0 % and
                        ' the owner's tip gets 7 %. The row's rate is later chosen in the order 0,
                        ' 7, 19, so 0 or 7 wins even if the 19 % box were still checked.
                        .quavitoChkMwSt19.Checked = True
                        .StartPosition = FormStartPosition.CenterParent
                        If Not _DrvIsChief Then
                            .txtBuch.Text = "Trinkgeld Fahrer (" & _ShiftCrnt.PersonalStringID & ") - Schichtsumme"
                            .quavitoChkMwSt00.Checked = True
                        Else
                            .txtBuch.Text = "Trinkgeld Unternehmer (" & _ShiftCrnt.PersonalStringID & ") - Schichtsumme"
                            .quavitoChkMwSt07.Checked = True
                        End If
                        Select Case .ShowDialog(Me)
                            Case DialogResult.OK
                                Dim _newRowTxt As String
                                Dim _vatInfo As QuavitoVatDataItem
                                ' The VAT data is looked up for the shift's start date, so a shift
                                ' is booked with the rates valid on the day it began.
                                _vatInfo = _VatItemCol.GetVatItemForDate(_ShiftCrnt.StartDate)
                                _newRowTxt = .QuavitoGetData(_vatInfo)
                                ' An empty result from the dialog means there is nothing to book,
                                ' and no cost row is added.
                                If Not String.IsNullOrEmpty(_newRowTxt) Then
                                    Dim _newItm As QuavitoCcListItem = Nothing
                                    Dim _newRow As QuavitoCcListRow = Nothing
                                    'neue Zeile erstellen
                                    _newRow = LvwSelKst.Rows.Add
                                    ' The row Tag keeps the dialog's data text, and the first
                                    ' cell's Tag keeps the kind key "tip". The fuel and other
                                    ' branches below use "tanken" and "sonst" in the same place.
                                    _newRow.Tag = _newRowTxt
                                    _newItm = _newRow.Add("Trinkgeld")
                                    _newItm.Tag = "tip"
                                    _newRow.Add(.txtBuch.Text)
                                    _newRow.Add(.txtPrice.Value)
                                    ' The rate cell shows the percentage and keeps an index in its
                                    ' Tag: 0 for 0 %, 2 for 7 % and 1 for 19 %. This is the same
                                    ' numbering the trip list uses for VatIDX. If no box is
                                    ' checked, the row falls back to 19 %.
                                    Select Case True
                                        Case .quavitoChkMwSt00.Checked
                                            _newItm = _newRow.Add(0)
                                            _newItm.Tag = 0
                                        Case .quavitoChkMwSt07.Checked
                                            _newItm = _newRow.Add(7)
                                            _newItm.Tag = 2
                                        Case .quavitoChkMwSt19.Checked
                                            _newItm = _newRow.Add(19)
                                            _newItm.Tag = 1
                                        Case Else
                                            _newItm = _newRow.Add(19)
                                            _newItm.Tag = 1
                                    End Select
                                    ' Cost rows always have three more cells, for litres,
                                    ' kilometres and fuel price. A tip has none of these values,
                                    ' so all three get the placeholder.
                                    _newRow.Add("--,--")
                                    _newRow.Add("--,--")
                                    _newRow.Add("--,--")
                                    ' The cost list is scrolled so that the new row and the four
                                    ' rows before it are in view.
                                    LvwSelKst.DisplayFromIndex = _newRow.Index - 4
                                    LvwSelKst.Refresh()
                                End If
                        End Select
                    End With
                    frm.Dispose()
                Else
                    Dim frm As New frmTank
                    _LastEditCostRow = -2
                    With frm
                        ' The fuel text names the vehicle only when the shift has a vehicle ID.
                        ' The shift start date and time are always included.
                        If String.IsNullOrEmpty(_ShiftCrnt.VehicleStringID) Then
                            .txtBuch.Text = "Tankbeleg Schicht vom " & _ShiftCrnt.StartDate.ToString("dd/MM/yyyy HH:mm")
                        Else
                            .txtBuch.Text = "Tankbeleg Fzg. """ & _ShiftCrnt.VehicleStringID & """, Schicht vom " & _ShiftCrnt.StartDate.ToString("dd/MM/yyyy HH:mm")
                        End If
                        ' The kilometre field starts at the meter's total kilometres at the end of
                        ' the shift, which the user can then change.
                        .txtKm.Value = _ShiftCrnt.TaxamTotalKM.End
                        .quavitoChkMwSt19.Checked = True
                        .StartPosition = FormStartPosition.CenterParent
                        Select Case .ShowDialog(Me)
                            Case DialogResult.OK
                                Dim _newRowTxt As String
                                Dim _vatInfo As QuavitoVatDataItem
                                _vatInfo = _VatItemCol.GetVatItemForDate(_ShiftCrnt.StartDate)
                                _newRowTxt = .QuavitoGetData(_vatInfo)
                                If Not String.IsNullOrEmpty(_newRowTxt) Then
                                    Dim _newItm As QuavitoCcListItem = Nothing
                                    Dim _newRow As QuavitoCcListRow = Nothing
                                    'neue Zeile erstellen
                                    _newRow = LvwSelKst.Rows.Add
                                    _newRow.Tag = _newRowTxt
                                    _newItm = _newRow.Add("Tanken")
                                    _newItm.Tag = "tanken"
                                    _newRow.Add(.txtBuch.Text)
                                    _newRow.Add(.txtPrice.Value)
                                    Select Case True
                                        Case .quavitoChkMwSt00.Checked
                                            _newItm = _newRow.Add(0)
                                            _newItm.Tag = 0
                                        Case .quavitoChkMwSt07.Checked
                                            _newItm = _newRow.Add(7)
                                            _newItm.Tag = 2
                                        Case .quavitoChkMwSt19.Checked
                                            _newItm = _newRow.Add(19)
                                            _newItm.Tag = 1
                                        Case Else
                                            _newItm = _newRow.Add(19)
                                            _newItm.Tag = 1
                                    End Select
                                    ' Litres appear only when a positive amount was entered. Zero
                                    ' or a negative amount shows the placeholder instead.
                                    If .txtLiter.Value > 0 Then
                                        _newRow.Add(.txtLiter.Value.ToString("#,##0.00"))
                                    Else
                                        _newRow.Add("--,--")
                                    End If
                                    ' The kilometres are shown with one decimal place and the fuel
                                    ' price is copied as the dialog's label text. These fill the
                                    ' last two of the three extra cost cells.
                                    _newRow.Add(.txtKm.Value.ToString("#,##0.0"))
                                    _newRow.Add(.lblFuelPrice.Text)
                                    LvwSelKst.DisplayFromIndex = _newRow.Index - 4
                                    LvwSelKst.Refresh()
                                End If
                        End Select
                    End With
                    frm.Dispose()
                End If
            ' A books any other cost. It has the same row layout as a tip, including the 19 %
            ' default and the placeholders in the last three cells.
            Case 0 'A
                e.SuppressKeyPress = True
                Dim frm As New frmSonst
                _LastEditCostRow = -2
                With frm
                    .quavitoChkMwSt19.Checked = True
                    .StartPosition = FormStartPosition.CenterParent
                    Select Case .ShowDialog(Me)
                        Case DialogResult.OK
                            Dim _newRowTxt As String
                            Dim _vatInfo As QuavitoVatDataItem
                            _vatInfo = _VatItemCol.GetVatItemForDate(_ShiftCrnt.StartDate)
                            _newRowTxt = .QuavitoGetData(_vatInfo)
                            If Not String.IsNullOrEmpty(_newRowTxt) Then
                                Dim _newItm As QuavitoCcListItem = Nothing
                                Dim _newRow As QuavitoCcListRow = Nothing
                                'neue Zeile erstellen
                                _newRow = LvwSelKst.Rows.Add
                                _newRow.Tag = _newRowTxt
                                ' The shown label is the text written here, and "sonst" in the
                                ' cell Tag is the kind key that goes with it.
                                _newItm = _newRow.Add("Sontiges")
                                _newItm.Tag = "sonst"
                                _newRow.Add(.txtBuch.Text)
                                _newRow.Add(.txtPrice.Value)
                                Select Case True
                                    Case .quavitoChkMwSt00.Checked
                                        _newItm = _newRow.Add(0)
                                        _newItm.Tag = 0
                                    Case .quavitoChkMwSt07.Checked
                                        _newItm = _newRow.Add(7)
                                        _newItm.Tag = 2
                                    Case .quavitoChkMwSt19.Checked
                                        _newItm = _newRow.Add(19)
                                        _newItm.Tag = 1
                                    Case Else
                                        _newItm = _newRow.Add(19)
                                        _newItm.Tag = 1
                                End Select
                                _newRow.Add("--,--")
                                _newRow.Add("--,--")
                                _newRow.Add("--,--")
                                LvwSelKst.DisplayFromIndex = _newRow.Index - 4
                                LvwSelKst.Refresh()
                            End If
                    End Select
                End With
                frm.Dispose()
        End Select
    End Sub
#End Region

#Region " Load "
    ''' <summary>
    ''' The lists are set up when the control loads, before any key or row event can add rows to
    ''' them.
    ''' </summary>
    Private Sub ucShtDta2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitLists()
    End Sub
#End Region

#Region " Fahrtenbearbeitung "
    ''' <summary>
    ''' Keeps the check cells of a trip row consistent after one of them changes. Cells are
    ''' addressed by column name: M00, M07 and M19 for the rates, B19, UB and failure.
    ''' </summary>
    Private Sub lvwSelFare_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSelFare.QuavitoRowCheckedChanged
        Dim _idx As Integer
        Dim _trp As QuavitoTripItem
        Dim _msg As String

        Try
            ' The scroll position is taken first and restored at the end, so that the changes do
            ' not move the list.
            _idx = lvwSelFare.DisplayStartIndex
            ' _isIntern is set before any cell is changed. While it is set, a call of this handler
            ' skips straight to the reset in Finally, so the changes made here are not handled as
            ' user edits.
            If Not _isIntern Then
                'previous Bearbeitet checked löschen, wenn gefunden
                DeleteForChange(e.Row)

                'change the value
                _trp = e.Row.Tag
                _isIntern = True
                ' The first branch handles a cell being checked. The Else branch handles a cell
                ' being unchecked.
                If e.Column.ColumnChecked Then
                    Select Case e.Column.ColumnName.ToUpper
                        ' A checked failure cell clears B19 and UB and restores the rate the meter
                        ' reported. VatIDX 0 maps to M00, 1 to M19 and 2 to M07.
                        Case "failure".ToUpper
                            If e.Row.ListItem("B19").Checked Then e.Row.ListItem("B19").Checked = False
                            If e.Row.ListItem("UB").Checked Then e.Row.ListItem("UB").Checked = False
                            Select Case CType(e.Row.Tag, QuavitoTripItem).VatIDX
                                Case 0
                                    e.Row.ListItem("M00").Checked = True
                                    e.Row.ListItem("M07").Checked = False
                                    e.Row.ListItem("M19").Checked = False
                                Case 1
                                    e.Row.ListItem("M00").Checked = False
                                    e.Row.ListItem("M07").Checked = False
                                    e.Row.ListItem("M19").Checked = True
                                Case 2
                                    e.Row.ListItem("M00").Checked = False
                                    e.Row.ListItem("M07").Checked = True
                                    e.Row.ListItem("M19").Checked = False
                            End Select
                        ' Choosing 0 % also clears B19 and failure, because failure is only kept
                        ' when the rate matches the meter's rate. M19 below leaves B19 alone,
                        ' since a Botenfahrt is always booked at 19 %.
                        Case "M00"
                            e.Row.ListItem("M00").Checked = True
                            e.Row.ListItem("M07").Checked = False
                            e.Row.ListItem("M19").Checked = False
                            e.Row.ListItem("B19").Checked = False
                            e.Row.ListItem("failure").Checked = False
                        Case "M07"
                            e.Row.ListItem("M00").Checked = False
                            e.Row.ListItem("M07").Checked = True
                            e.Row.ListItem("M19").Checked = False
                            e.Row.ListItem("B19").Checked = False
                            ' failure stays checked only when 7 % is what the meter reported, that
                            ' is VatIDX 2. A row without a trip item always loses it.
                            If _trp Is Nothing OrElse _trp.VatIDX <> 2 Then e.Row.ListItem("failure").Checked = False
                        Case "M19"
                            e.Row.ListItem("M00").Checked = False
                            e.Row.ListItem("M07").Checked = False
                            e.Row.ListItem("M19").Checked = True
                            ' failure stays checked only when the meter reported 19 %, that is
                            ' VatIDX 1. Any other rate, or a row without a trip item, clears it.
                            If _trp Is Nothing OrElse _trp.VatIDX <> 1 Then e.Row.ListItem("failure").Checked = False
                        Case "b19".ToUpper
                            ' A row from the meter at VatIDX 1 cannot become a Botenfahrt: the
                            ' user is told, and B19 is unchecked again. Every other row, with or
                            ' without a trip item, gets failure cleared and the rate set to 19 %.
                            If Not e.Row.Tag Is Nothing AndAlso TypeOf e.Row.Tag Is QuavitoTripItem Then
                                If CType(e.Row.Tag, QuavitoTripItem).VatIDX = 1 Then
                                    _msg = "Fahrten die vom Taxameter mit einem normalen MwSt-Satz übermittelt (19,0 %) " &
                                        "werden können nicht in Botenfahrten gewandelt werden!" + vbNewLine +
                                        vbNewLine + "Die Eingabe wird verworfen."
                                    QuavitoMsgBox.ShowHint(Me, _msg, "Vorgang nicht zulässig", ucQuavitoMsg.SymbolMode.Warning)
                                    e.Row.ListItem("B19").Checked = False
                                Else
                                    If e.Row.ListItem("failure").Checked Then e.Row.ListItem("failure").Checked = False
                                    e.Row.ListItem("M00").Checked = False
                                    e.Row.ListItem("M07").Checked = False
                                    e.Row.ListItem("M19").Checked = True
                                End If
                            Else
                                If e.Row.ListItem("failure").Checked Then e.Row.ListItem("failure").Checked = False
                                e.Row.ListItem("M00").Checked = False
                                e.Row.ListItem("M07").Checked = False
                                e.Row.ListItem("M19").Checked = True
                            End If
                    End Select
                Else
                    ' Unchecking a rate on a meter trip leaves no rate checked, so the rate from
                    ' VatIDX is checked again. For example, unchecking M07 on a trip with VatIDX 2
                    ' checks M07 again. Rows without a trip item may be left with no rate.
                    If _trp IsNot Nothing AndAlso Not (e.Row.ListItem("M00").Checked Or e.Row.ListItem("M07").Checked Or e.Row.ListItem("M19").Checked) Then
                        Select Case CType(e.Row.Tag, QuavitoTripItem).VatIDX
                            Case 0
                                e.Row.ListItem("M00").Checked = True
                                e.Row.ListItem("M07").Checked = False
                                e.Row.ListItem("M19").Checked = False
                            Case 1
                                e.Row.ListItem("M00").Checked = False
                                e.Row.ListItem("M07").Checked = False
                                e.Row.ListItem("M19").Checked = True
                            Case 2
                                e.Row.ListItem("M00").Checked = False
                                e.Row.ListItem("M07").Checked = True
                                e.Row.ListItem("M19").Checked = False
                        End Select
                    End If
                End If
                lvwSelFare.DisplayFromIndex = _idx
                lvwSelFare.Refresh()
            End If
            ' Any exception thrown here is swallowed by the empty Catch. Finally still clears the
            ' guard, so the next user edit is handled.
            _LastEditTripRow = -1
        Catch ex As Exception
            'nicht aufbereiten
        Finally
            If _isIntern Then _isIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' NavNext runs first, and only then are both edit markers reset to -1.
    ''' </summary>
    Private Sub quavitoNavNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoNavNext.Click
        'Sollen Werte übertragen werden - ggf. überschreiben bei bereits vorhandenen ?
        NavNext()
        _LastEditCostRow = -1
        _LastEditTripRow = -1
    End Sub

    ''' <summary>
    ''' Reopens the dialog that matches the row's state. B19 rows open the Botenfahrt dialog, rows
    ''' with failure unchecked open the passenger trip dialog, and rows with failure checked open
    ''' nothing.
    ''' </summary>
    Private Sub lvwSelFare_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSelFare.QuavitoRowDoubleClicked
        Dim _trp As QuavitoTripItem
        Try
            ' A Tag that is not a QuavitoTripItem throws here, and the row is then treated as
            ' booked without the meter.
            _trp = e.Row.Tag
        Catch ex As Exception
            _trp = Nothing
        End Try
        Try
            ' The row index is recorded as the last trip edit before the dialog opens. It stays
            ' recorded even when the dialog is cancelled.
            _LastEditTripRow = e.Row.Index
            'Anzeige veschieben
            If lvwSelFare.Rows.Count <= 8 Then
                ' Lists of up to eight rows are shown from index 1. Longer lists are shown from
                ' eight rows before the clicked row.
                lvwSelFare.DisplayFromIndex = 1
            Else
                lvwSelFare.DisplayFromIndex = e.Row.Index - 8
            End If
            If e.Row.ListItem("B19").Checked Then
                Dim frm As New frmBFht
                With frm
                    ' A meter trip gives the dialog its data and a "laut Taxameter" title. Without
                    ' a trip, the dialog is filled with the amount shown in the "betr" cell.
                    .TmxTrip = _trp
                    .TmxDvrIsChief = _DrvIsChief
                    If Not _trp Is Nothing Then
                        .tmxTitle.Text = "Botenfahrt laut Taxameter buchen"
                        .txtBuch.Text = "Botenfahrt laut Taxameter"
                    Else
                        .tmxTitle.Text = "Botenfahrt ohne Taxameter buchen"
                        .txtBuch.Text = "Botenfahrt ohne Taxameter"
                        .txtPrice.Value = CDec(e.Row.ListItem("betr").Value)
                    End If
                    ' Data saved by an earlier OK comes back through TmxSetData. Without it, only
                    ' a checked UB is carried over, as bank transfer.
                    If TypeOf e.Row.ListItem("ADD").Tag Is String Then
                        .TmxSetData(CStr(e.Row.ListItem("ADD").Tag))
                    Else
                        If e.Row.ListItem("UB").Checked Then
                            .TmxZhlgArt = ZahlArten.Ueberweisung
                        End If
                    End If
                    .StartPosition = FormStartPosition.CenterParent
                    ' The OK button starts disabled when the dialog opens.
                    .tmxOK.Enabled = False
                    Select Case .ShowDialog(Me)
                        Case DialogResult.OK
                            ' OK writes the payment kind back to UB and forces the rate to 19 %,
                            ' which matches the rule in the check handler that a Botenfahrt is
                            ' always at 19 %.
                            e.Row.ListItem("UB").Checked = .TmxZhlgArt > ZahlArten.BarZahlung
                            e.Row.ListItem("M00").Checked = False
                            e.Row.ListItem("M07").Checked = False
                            e.Row.ListItem("M19").Checked = True
                            Dim _txt As String = String.Empty

                            'ADD-Zeile updaten
                            e.Row.ListItem("ADD").Tag = .TmxGetData
                            e.Row.ListItem("ADD").Value = "Vorhanden" 'Value = Herkunft = GPRS,User...
                            ' When the failure cell carries a QuavitoAmountData, its sum, tip and
                            ' tour price are updated in that same object, and the row shows the
                            ' sum. Otherwise the row shows the dialog's total price.
                            If TypeOf e.Row.ListItem("failure").Tag Is QuavitoAmountData Then
                                Dim _koAmount As QuavitoAmountData
                                _koAmount = DirectCast(e.Row.ListItem("failure").Tag, QuavitoAmountData)
                                _koAmount.Sum = frm.txtPrice.Value
                                _koAmount.Tip = frm.txtTip.Value
                                _koAmount.Price = frm.txtTourPrice.Value
                                e.Row.ListItem("betr").Value = _koAmount.Sum
                                _koAmount = Nothing
                            Else
                                e.Row.ListItem("betr").Value = .txtPrice.Value
                            End If
                            lvwSelFare.Refresh()
                            Invalidate()
                        Case DialogResult.Cancel
                            Invalidate()
                        ' Yes comes from the dialog's reset button. It drops the saved data, so
                        ' the next double-click falls back to the row's UB state.
                        Case DialogResult.Yes 'Button Rücksetzen / Löschen
                            e.Row.ListItem("ADD").Tag = Nothing
                            e.Row.ListItem("ADD").Value = "keine"
                            lvwSelFare.Refresh()
                            Invalidate()
                    End Select
                End With
                frm.Dispose()
            ElseIf Not e.Row.ListItem("failure").Checked Then
                Dim frm As New frmPFht
                With frm
                    .QuavitoTrip = _trp
                    .QuavitoDvrIsChief = _DrvIsChief
                    If Not _trp Is Nothing Then
                        .quavitoTitle.Text = "Personenfahrt laut Taxameter buchen"
                    Else
                        .quavitoTitle.Text = "Personenfahrt ohne Taxameter buchen"
                    End If
                    ' As in the Botenfahrt branch, saved data takes priority. Without it, the
                    ' dialog is preset from the row: the rate comes from M00, M07 or M19, with 7 %
                    ' when none is checked, the trip kind is Personenfahrt, and a checked UB means
                    ' bank transfer with an empty booking text.
                    If TypeOf e.Row.ListItem("ADD").Tag Is String Then
                        .QuavitoSetData(CStr(e.Row.ListItem("ADD").Tag))
                    Else
                        Select Case True
                            Case e.Row.ListItem("M00").Checked
                                .quavitoChkMwSt00.Checked = True
                            Case e.Row.ListItem("M07").Checked
                                .quavitoChkMwSt07.Checked = True
                            Case e.Row.ListItem("M19").Checked
                                .quavitoChkMwSt19.Checked = True
                            Case Else
                                .quavitoChkMwSt07.Checked = True
                        End Select
                        If Not _trp Is Nothing Then
                            .txtBuch.Text = "Personenfahrt laut Taxameter"
                        Else
                            .txtBuch.Text = "Personenfahrt ohne Taxameter"
                        End If
                        .quavitoChkArtP.Checked = True
                        If e.Row.ListItem("UB").Checked Then
                            .QuavitoZhlgArt = ZahlArten.Ueberweisung
                            .txtBuch.Text = String.Empty
                        End If
                    End If
                    ' The row shows the total with the tip: set after the stored tip, the tour price becomes total - tip.
                    If _trp Is Nothing Then .txtPrice.Value = CDec(e.Row.ListItem("betr").Value)
                    .StartPosition = FormStartPosition.CenterParent
                    ' The OK button starts disabled here as well.
                    .quavitoOK.Enabled = False
                    Select Case .ShowDialog(Me)
                        Case DialogResult.OK
                            e.Row.ListItem("UB").Checked = .QuavitoZhlgArt > ZahlArten.BarZahlung
                            ' The rate boxes are tested in the order 0, 7, 19, each one setting
                            ' all three cells. If more than one box were checked, the last one
                            ' tested would win.
                            If .quavitoChkMwSt00.Checked Then
                                e.Row.ListItem("M00").Checked = True
                                e.Row.ListItem("M07").Checked = False
                                e.Row.ListItem("M19").Checked = False
                            End If
                            If .quavitoChkMwSt07.Checked Then
                                e.Row.ListItem("M00").Checked = False
                                e.Row.ListItem("M07").Checked = True
                                e.Row.ListItem("M19").Checked = False
                            End If
                            If .quavitoChkMwSt19.Checked Then
                                e.Row.ListItem("M00").Checked = False
                                e.Row.ListItem("M07").Checked = False
                                e.Row.ListItem("M19").Checked = True
                            End If
                            Dim _txt As String = String.Empty
                            'ADD-Zeile updaten
                            e.Row.ListItem("ADD").Tag = .QuavitoGetData
                            e.Row.ListItem("ADD").Value = "Vorhanden" 'Value = Herkunft = GPRS,User...
                            If TypeOf e.Row.ListItem("failure").Tag Is QuavitoAmountData Then
                                Dim _koAmount As QuavitoAmountData
                                _koAmount = DirectCast(e.Row.ListItem("failure").Tag, QuavitoAmountData)
                                _koAmount.Sum = frm.txtPrice.Value
                                _koAmount.Tip = frm.txtTip.Value
                                _koAmount.Price = frm.txtTourPrice.Value
                                e.Row.ListItem("betr").Value = _koAmount.Sum
                                _koAmount = Nothing
                            Else
                                e.Row.ListItem("betr").Value = .txtPrice.Value
                            End If
                            lvwSelFare.Refresh()
                            Invalidate()
                        Case DialogResult.Cancel
                            Invalidate()
                        Case DialogResult.Yes 'Button Rücksetzen / Löschen
                            ' Resetting a row that has no trip item removes it completely: the row
                            ' is taken out of the list first and then passed to DeleteManualTrip.
                            ' A row from the meter keeps its place and only loses its saved data.
                            If e.Row.Tag Is Nothing Then
                                lvwSelFare.Rows.Remove(e.Row)
                                DeleteManualTrip(e.Row)
                            Else
                                e.Row.ListItem("ADD").Tag = Nothing
                                e.Row.ListItem("ADD").Value = "keine"
                            End If
                            lvwSelFare.Refresh()
                            Invalidate()
                    End Select
                End With
                frm.Dispose()
            End If
            ' The control and its parent are redrawn after every path through this handler,
            ' including failure rows, which open no dialog.
            Invalidate()
            Me.Parent.Refresh()
        Catch ex As Exception
            ' Any exception while opening or applying a dialog ends here with a hint to the user.
            ' Changes made to the row before the exception are kept.
            QuavitoMsgBox.ShowHint(Me, "Die ausgewählte Fahrt kann leider nicht angezeigt werden (ggf. fehlende Daten oder ein anderes Problem)", "Anzeige nicht möglich")
        End Try
    End Sub

#End Region


End Class
