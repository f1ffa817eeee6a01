' Lets the user edit or delete cost bookings in one list, and fills a second list with fare
' bookings. A double-click on a row of LvwSelKst opens the dialog that matches the row's cost kind
' and hands it the row Tag. On return, the handler either writes the dialog's serialized result
' and display values back into the row, or deserializes the booking, deletes it through
' DeleteCrntData and drops the row. SetFareListEdtData turns one booking item and its additional
' data into a row of lvwSelFare, and files storno references in _StornoCol instead of showing
' them. Both methods read _ShiftCrnt.StartDate, and the edit handler also uses _VatItemCol and
' _DrvIsChief.
Imports tg = Weltenor.Common

Imports tgd = Weltenor.Common.DataAcc.DataTransportClasses
Imports tsc = Weltenor.Common.Collections
Imports tdi = Weltenor.Common.DataAcc
Imports tdc = Weltenor.Common.DataAcc.Common
Imports tdt = Weltenor.Common.DataAcc.DataTransportClasses
Imports tdm = Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports tgg = Weltenor.Common.Gui
Imports tcs = Weltenor.Common.Collections
Imports htl = KSCommon.Html

Imports KSCommon
Partial Public Class ucShtDta2
    Inherits System.Windows.Forms.UserControl

#Region "Beziehungen"
#Region "Ausdauernde und temporär für abhängige Programmteile"
#End Region

#Region "Übergabe Parameter"
#End Region

#Region "Rückgabe Parameter"
#End Region
#End Region 'Beziehungen

#Region "Lokale Variablen"
#Region "Ausdauernde Variablen"
#End Region

#Region "Programmlogik kurzlebige"
#End Region
#End Region 'Lokale Variablen


#Region "Events"

#Region "Interne Events"
    ''<summary>
    ''Auswahl einer Zeile in der Kostenliste
    ''</summary>
    ''' <summary>
    ''' The cost kind comes from the Tag of the ART item. Rows without one are ignored. The dialog
    ''' opens only if QuavitoSetData accepts the row's Tag. OK rewrites the row, Yes deletes the
    ''' booking and removes the row, and Cancel leaves everything unchanged.
    ''' </summary>
    Private Sub LvwSelKst_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As tgg.QuavitoCcListEventArgs) Handles LvwSelKst.QuavitoRowDoubleClicked
        Dim storno As Boolean = False
        Dim res As String
        Dim kst As String = String.Empty
        ' Reading the ART item is wrapped in Try, so a row without that item or its Tag ends as an
        ' empty kind, and the handler exits quietly instead of throwing.
        Try
            kst = e.Row.ListItem("ART").Tag
        Catch ex As Exception
            kst = String.Empty
        End Try
        If String.IsNullOrEmpty(kst) Then
            Exit Sub
        End If
        ' The row index is stored before any dialog opens, so _LastEditCostRow names the
        ' double-clicked row even when the dialog is cancelled or the row is removed afterwards.
        _LastEditCostRow = e.Row.Index
        ' For row index 6 this gives 2; below index 4 the list starts at its top.
        Me.LvwSelKst.DisplayFromIndex = e.Row.Index - 4
        ' ToLower makes the match case-insensitive, so "Tanken" and "TANKEN" both open frmTank.
        ' Any kind other than the three below matches no Case, and the handler ends without
        ' opening a form.
        Select Case kst.ToLower
            Case "tanken"
                Dim frm As New frmTank
                With frm
                    ' QuavitoSetData decides from the row Tag whether this dialog can take the
                    ' booking. On False the form is never shown and is only disposed below.
                    If .QuavitoSetData(e.Row.Tag) Then
                        Dim vatItem As tdm.QuavitoVatDataItem
                        .StartPosition = FormStartPosition.CenterParent
                        ' The OK button starts disabled, so OK stays unavailable until the dialog
                        ' itself enables it. The outcome is read from DialogResult after the modal
                        ' ShowDialog returns.
                        .quavitoOK.Enabled = False
                        .ShowDialog(Me)
                        Select Case .DialogResult
                            Case Windows.Forms.DialogResult.OK
                                ' Rates are looked up for the shift start date rather than today,
                                ' so editing an older shift uses the rates valid then. If no item
                                ' is found, QuavitoGetData still receives Nothing and the MWST
                                ' column keeps its old value.
                                vatItem = _VatItemCol.GetVatItemForDate(_ShiftCrnt.StartDate)
                                ' An empty result from QuavitoGetData leaves the row untouched,
                                ' including its Tag and every displayed column.
                                res = .QuavitoGetData(vatItem)
                                If Not String.IsNullOrEmpty(res) Then
                                    ' The Tag is replaced first, so a later double-click on this
                                    ' row hands the edited data, not the old data, to
                                    ' QuavitoSetData.
                                    e.Row.Tag = res
                                    e.Row.ListItem("TEXT").Value = .TxtBuch.Text
                                    e.Row.ListItem("BETR").Value = .txtPrice.Value
                                    If Not vatItem Is Nothing Then
                                        Dim rel As Boolean = True
                                        ' Comparing True with each Checked value picks the first
                                        ' checked box in the order 00, 07, 19. For example, with
                                        ' both 07 and 19 checked, VatRates(2) is shown. With no
                                        ' box checked, the column falls back to VatRates(1), the
                                        ' same index as the 19 box.
                                        If rel = .quavitoChkMwSt00.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(4)
                                        ElseIf rel = .quavitoChkMwSt07.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(2)
                                        ElseIf rel = .quavitoChkMwSt19.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(1)
                                        Else
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(1)
                                        End If
                                    End If
                                    ' A positive litre value is shown with digit grouping and two
                                    ' decimals, so 1234.5 becomes "1,234.50" under an English
                                    ' culture. Zero or a negative value shows the placeholder
                                    ' "--,--".
                                    If .txtLiter.Value > 0 Then
                                        e.Row.ListItem("LITER").Value = .txtLiter.Value.ToString("#,##0.00")
                                    Else
                                        e.Row.ListItem("LITER").Value = "--,--"
                                    End If
                                    ' KM is cleared and VBR takes the dialog's label text. Refresh
                                    ' repaints the list at once, and Invalidate schedules the
                                    ' control's own repaint.
                                    e.Row.ListItem("KM").Value = String.Empty
                                    e.Row.ListItem("VBR").Value = .lblFuelPrice.Text
                                    Me.LvwSelKst.Refresh()
                                    Me.Invalidate()
                                End If
                            ' Cancel needs no action; the row keeps its values and its Tag.
                            Case Windows.Forms.DialogResult.Cancel
                            Case Windows.Forms.DialogResult.Yes
                                storno = True
                                ' An error while deserializing is shown to the user,
                                ' and the row is removed from the list only when the deletion
                                ' succeeded.
                                Try
                                    Dim kstDta As tdt.ShiftTripMovement.QuavitoShiftAddBookItem
                                    kstDta = tdt.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(e.Row.Tag)
                                    ' Rows.Remove runs only when DeleteCrntData returns True, so a
                                    ' rejected delete keeps the row and its booking visible.
                                    If Me.DeleteCrntData(kstDta) Then LvwSelKst.Rows.Remove(e.Row)
                                Catch ex As Exception
                                    tgg.QuavitoMsgBox.ShowError(Me, "Verarbeitungsfehler", "", "[ucShtDta2].[LvwSelKst_QuavitoRowDoubleClicked]", ex, tgg.ucQuavitoMsg.SymbolMode.Critical)
                                End Try
                                ' Both outcomes of the delete, including the error path, end with
                                ' the list and the control invalidated, so the display is redrawn
                                ' either way.
                                Me.LvwSelKst.Invalidate()
                                Me.Invalidate()
                        End Select
                    End If
                End With
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here, after all its values have been read. This also covers the case where
                ' QuavitoSetData refused the row.
                frm.Dispose()
            ' frmSonst follows the same flow as frmTank. Only the last three columns differ:
            ' LITER, KM and VBR all get the placeholder "--,--" because no litre or price values
            ' are taken from this dialog.
            Case "sonst"
                Dim frm As New frmSonst
                With frm
                    If .QuavitoSetData(e.Row.Tag) Then
                        Dim vatItem As tdm.QuavitoVatDataItem
                        .StartPosition = FormStartPosition.CenterParent
                        .quavitoOK.Enabled = False
                        .ShowDialog(Me)
                        Select Case .DialogResult
                            Case Windows.Forms.DialogResult.OK
                                ' As in the frmTank branch, rates are looked up for the shift
                                ' start date.
                                vatItem = _VatItemCol.GetVatItemForDate(_ShiftCrnt.StartDate)
                                res = .QuavitoGetData(vatItem)
                                If Not String.IsNullOrEmpty(res) Then
                                    e.Row.Tag = res
                                    e.Row.ListItem("TEXT").Value = .TxtBuch.Text
                                    e.Row.ListItem("BETR").Value = .txtPrice.Value
                                    If Not vatItem Is Nothing Then
                                        Dim rel As Boolean = True
                                        If rel = .quavitoChkMwSt00.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(4)
                                        ElseIf rel = .quavitoChkMwSt07.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(2)
                                        ElseIf rel = .quavitoChkMwSt19.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(1)
                                        Else
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(1)
                                        End If
                                    End If
                                    e.Row.ListItem("LITER").Value = "--,--"
                                    e.Row.ListItem("KM").Value = "--,--"
                                    e.Row.ListItem("VBR").Value = "--,--"
                                    Me.LvwSelKst.Refresh()
                                    Me.Invalidate()
                                End If
                            Case Windows.Forms.DialogResult.Cancel
                            Case Windows.Forms.DialogResult.Yes
                                storno = True
                                Try
                                    Dim kstDta As tdt.ShiftTripMovement.QuavitoShiftAddBookItem
                                    kstDta = tdt.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(e.Row.Tag)
                                    ' The row is removed only when the delete succeeds. A
                                    ' deserialization error shows the critical message and keeps
                                    ' the row.
                                    If Me.DeleteCrntData(kstDta) Then LvwSelKst.Rows.Remove(e.Row)
                                Catch ex As Exception
                                    tgg.QuavitoMsgBox.ShowError(Me, "Verarbeitungsfehler", "", "[ucShtDta2].[LvwSelKst_QuavitoRowDoubleClicked]", ex, tgg.ucQuavitoMsg.SymbolMode.Critical)
                                End Try
                                Me.LvwSelKst.Invalidate()
                                Me.Invalidate()
                        End Select
                    End If
                End With
                frm.Dispose()
            ' frmTip repeats the frmSonst flow and also passes _DrvIsChief to the form before the
            ' row data.
            Case "tip"
                Dim frm As New frmTip
                With frm
                    ' Set before QuavitoSetData so the flag is already in place when the dialog
                    ' takes over the row data.
                    .QuavitoDvrIsChief = _DrvIsChief
                    If .QuavitoSetData(e.Row.Tag) Then
                        Dim vatItem As tdm.QuavitoVatDataItem
                        .StartPosition = FormStartPosition.CenterParent
                        .quavitoOK.Enabled = False
                        .ShowDialog(Me)
                        Select Case .DialogResult
                            Case Windows.Forms.DialogResult.OK
                                ' Rates again come from the shift start date. The same
                                ' first-checked-box order decides the MWST index.
                                vatItem = _VatItemCol.GetVatItemForDate(_ShiftCrnt.StartDate)
                                res = .QuavitoGetData(vatItem)
                                If Not String.IsNullOrEmpty(res) Then
                                    e.Row.Tag = res
                                    e.Row.ListItem("TEXT").Value = .TxtBuch.Text
                                    e.Row.ListItem("BETR").Value = .txtPrice.Value
                                    If Not vatItem Is Nothing Then
                                        Dim rel As Boolean = True
                                        If rel = .quavitoChkMwSt00.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(4)
                                        ElseIf rel = .quavitoChkMwSt07.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(2)
                                        ElseIf rel = .quavitoChkMwSt19.Checked Then
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(1)
                                        Else
                                            e.Row.ListItem("MWST").Value = vatItem.VatRates(1)
                                        End If
                                    End If
                                    e.Row.ListItem("LITER").Value = "--,--"
                                    e.Row.ListItem("KM").Value = "--,--"
                                    e.Row.ListItem("VBR").Value = "--,--"
                                    ' Unlike the other two branches, this one calls RefreshList on
                                    ' the list before Refresh and Invalidate.
                                    Me.LvwSelKst.RefreshList()
                                    Me.LvwSelKst.Refresh()
                                    Me.Invalidate()
                                End If
                            Case Windows.Forms.DialogResult.Cancel
                            Case Windows.Forms.DialogResult.Yes
                                storno = True
                                Try
                                    Dim kstDta As tdt.ShiftTripMovement.QuavitoShiftAddBookItem
                                    kstDta = tdt.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(e.Row.Tag)
                                    ' The delete path is identical to the other kinds: the row
                                    ' disappears only when DeleteCrntData returns True.
                                    If Me.DeleteCrntData(kstDta) Then LvwSelKst.Rows.Remove(e.Row)
                                Catch ex As Exception
                                    tgg.QuavitoMsgBox.ShowError(Me, "Verarbeitungsfehler", "", "[ucShtDta2].[LvwSelKst_QuavitoRowDoubleClicked]", ex, tgg.ucQuavitoMsg.SymbolMode.Critical)
                                End Try
                                Me.LvwSelKst.Invalidate()
                                Me.Invalidate()
                        End Select
                    End If
                End With
                ' Disposed after the With block, whether or not the dialog was shown.
                frm.Dispose()
        End Select
    End Sub

#End Region 'Interne Events

#End Region 'Events

#Region "Properties"
#End Region 'Properties

#Region "Methoden"
    ''' <summary>
    ''' Writes one booking item into a row of lvwSelFare. Items with fkStornoID &gt; 0 are only
    ''' collected in _StornoCol. Items flagged IsStorno are skipped. Items whose non-empty
    ''' RelationID does not start with "!=&gt;" pass only for data types 1300 and 1140 to 1142. The
    ''' ArtIDx of the additional data picks the layout: some indices build the row through
    ''' positional Add calls, others set named items (M07, M00, M19, B19, UB, ADD, failure) of the
    ''' row passed in. The booking item is kept in the Tag of the row's betr item.
    ''' </summary>
    Private Sub SetFareListEdtData(ByVal lvwRow As tgg.QuavitoCcListRow, ByVal BkItm As tgd.ShiftTripMovement.QuavitoShiftAddBookItem)
        Dim bkDta As tgd.ShiftTripMovement.TmxSpecialBookData
        Dim bkTrip As tgd.ShiftTripMovement.QuavitoBookItemAddDataRelatedTrip
        Dim lstItm As tgg.QuavitoCcListItem = Nothing
        ' Both values are read from the same AddData string. bkDta may be Nothing, which sends the
        ' row through the data-type flags below and to the selector value -1.
        bkDta = GetAddBkData(BkItm.AddData)
        bkTrip = GetAddTripData(BkItm.AddData)
        ' A storno reference is collected before any other check and gets no row of its own.
        If BkItm.fkStornoID > 0 Then
            _StornoCol.Add(BkItm)
            Return
        End If
        If BkItm.IsStorno Then
            Return
        End If
        ' An empty RelationID, or one starting with "!=>", passes unfiltered. For example,
        ' RelationID "X" with fkDataTypeID 1101 exits here, while the same item with type 1141
        ' continues.
        If Not String.IsNullOrEmpty(BkItm.RelationID) Then
            If Not BkItm.RelationID.StartsWith("!=>") Then
                Select Case BkItm.fkDataTypeID
                    Case 1300, 1140 To 1142
                    Case Else
                        'zur Zeit ausgeblendet
                        Exit Sub
                End Select
            End If
        End If
        ' A new row is added only for the indices in this Case list; any other index leaves lvwRow
        ' as it was passed. Any exception from the lookup or from Rows.Add is swallowed.
        If lvwRow Is Nothing Then
            Try
                Select Case bkDta.ArtIDx
                    Case 2, 4, 6, 8, 10, 12, 13, 14
                        lvwRow = Me.lvwSelFare.Rows.Add()
                End Select
            Catch ex As Exception
            End Try
        End If
        'Set Cost-type to invers logic: Costtype ist present if Kastentyp is not present
        If Not (BkItm.fkDataTypeID = 1300 Or _
            BkItm.fkDataTypeID = 1140 Or _
            BkItm.fkDataTypeID = 1141 Or _
            BkItm.fkDataTypeID = 1142) Then
            ' For every data type outside 1300 and 1140 to 1142, the tax and UB flags are cleared
            ' first, so the flags set below start from a clean state. The Try hides rows that lack
            ' one of these named items.
            Try
                lvwRow.ListItem("M07").Checked = False
                lvwRow.ListItem("M00").Checked = False
                lvwRow.ListItem("M19").Checked = False
                lvwRow.ListItem("B19").Checked = False
                lvwRow.ListItem("UB").Checked = False
            Catch ex As Exception
            End Try
        End If
        ' Without additional data, the flags come from the data type alone. 1101 sets M19, 1102
        ' sets M07, 1104 sets M00, 1111 sets M19 and B19, and 1300 sets only UB. Other types keep
        ' the flags as cleared above.
        If bkDta Is Nothing Then
            With BkItm
                Select Case .fkDataTypeID
                    Case 1101
                        lvwRow.ListItem("M07").Checked = False
                        lvwRow.ListItem("M00").Checked = False
                        lvwRow.ListItem("M19").Checked = True
                        lvwRow.ListItem("B19").Checked = False
                    Case 1102
                        lvwRow.ListItem("M07").Checked = True
                        lvwRow.ListItem("M00").Checked = False
                        lvwRow.ListItem("M19").Checked = False
                        lvwRow.ListItem("B19").Checked = False
                    Case 1104
                        lvwRow.ListItem("M07").Checked = False
                        lvwRow.ListItem("M00").Checked = True
                        lvwRow.ListItem("M19").Checked = False
                        lvwRow.ListItem("B19").Checked = False
                    Case 1111
                        lvwRow.ListItem("M07").Checked = False
                        lvwRow.ListItem("M00").Checked = False
                        lvwRow.ListItem("M19").Checked = True
                        lvwRow.ListItem("B19").Checked = True
                    Case 1300
                        lvwRow.ListItem("UB").Checked = True
                End Select
            End With
        End If
        'lvwSelFare
        Select Case If(bkDta Is Nothing, -1, bkDta.ArtIDx)
            ' When bkDta is Nothing the selector is -1, which matches no Case, so only the betr
            ' Tag at the end is set. Index 0 only checks the failure item.
            Case 0
                lvwRow.ListItem("failure").Checked = True
            ' Index 1 sets M19 and B19 and clears M07 and M00. The other named-item indices (3, 5,
            ' 7, 11) set one flag without clearing the rest. When bkDta is present, each of them
            ' sets UB when ZahlartID > 0, marks ADD "Vorhanden", and keeps ToDataLine(True) in the
            ' ADD Tag.
            Case 1
                lvwRow.ListItem("M07").Checked = False
                lvwRow.ListItem("M00").Checked = False
                lvwRow.ListItem("M19").Checked = True
                lvwRow.ListItem("B19").Checked = True
                If Not bkDta Is Nothing Then
                    lvwRow.ListItem("UB").Checked = bkDta.ZahlartID > 0
                    lstItm = lvwRow.ListItem("ADD")
                    lstItm.Value = "Vorhanden"
                    lstItm.Tag = bkDta.ToDataLine(True)
                    ' The tip is recalculated only when the failure item's Tag already holds a
                    ' QuavitoAmountData and TipAmnt is non-zero; only then does betr show the new
                    ' Sum.
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                End If
            ' This index builds the row by position: caption, shift start date, Amount plus
            ' TipAmnt, five flags in column order, the payment flag, and an item reading
            ' "vorhanden" tagged with the serialized data. Amount 20.00 with TipAmnt 2.50 shows
            ' 22.50 in the third item. Here the third and fifth of the five flags are set.
            Case 2
                lvwRow.Add("Botenfahrt")
                lvwRow.Add(_ShiftCrnt.StartDate)
                lvwRow.Add(BkItm.Amount + bkDta.TipAmnt)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                lvwRow.Add("", True)
                lvwRow.Add("", False)
                lvwRow.Add("", True)
                If Not bkDta Is Nothing Then
                    lvwRow.Add("", bkDta.ZahlartID > 0)
                    lstItm = lvwRow.Add("vorhanden")
                    lstItm.Tag = bkDta.ToDataLine(True)
                    ' The tip recalculation works as for index 1. When it runs, its Sum overwrites
                    ' the amount appended positionally above.
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                Else
                    lvwRow.Add("", False)
                    lstItm = lvwRow.Add("")
                    lstItm.Tag = bkDta.ToDataLine(True)
                End If
            Case 3
                lvwRow.ListItem("M07").Checked = True
                If Not bkDta Is Nothing Then
                    lvwRow.ListItem("UB").Checked = bkDta.ZahlartID > 0
                    lstItm = lvwRow.ListItem("ADD")
                    lstItm.Value = "Vorhanden"
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                End If
            ' Index 4 sets only the second of the five positional flags.
            Case 4
                lvwRow.Add("Pers.fahrt")
                lvwRow.Add(_ShiftCrnt.StartDate)
                lvwRow.Add(BkItm.Amount + bkDta.TipAmnt)
                lvwRow.Add("", False)
                lvwRow.Add("", True)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                If Not bkDta Is Nothing Then
                    lvwRow.Add("", bkDta.ZahlartID > 0)
                    lstItm = lvwRow.Add("vorhanden")
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                Else
                    lvwRow.Add("", False)
                    lstItm = lvwRow.Add("")
                    lstItm.Tag = bkDta.ToDataLine(True)
                End If
            Case 5
                lvwRow.ListItem("M19").Checked = True
                If Not bkDta Is Nothing Then
                    lvwRow.ListItem("UB").Checked = bkDta.ZahlartID > 0
                    lstItm = lvwRow.ListItem("ADD")
                    lstItm.Value = "Vorhanden"
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                End If
            ' Index 6 uses the same caption as index 4, but sets only the third flag instead of
            ' the second.
            Case 6
                lvwRow.Add("Pers.fahrt")
                lvwRow.Add(_ShiftCrnt.StartDate)
                lvwRow.Add(BkItm.Amount + bkDta.TipAmnt)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                lvwRow.Add("", True)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                If Not bkDta Is Nothing Then
                    lvwRow.Add("", bkDta.ZahlartID > 0)
                    lstItm = lvwRow.Add("vorhanden")
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                Else
                    lvwRow.Add("", False)
                    lstItm = lvwRow.Add("")
                    lstItm.Tag = bkDta.ToDataLine(True)
                End If
            ' Index 7 sets UB from ZahlartID before the null check and then checks M19.
            Case 7
                lvwRow.ListItem("UB").Checked = bkDta.ZahlartID > 0
                lvwRow.ListItem("M19").Checked = True
                If Not bkDta Is Nothing Then
                    lstItm = lvwRow.ListItem("ADD")
                    lstItm.Value = "Vorhanden"
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                End If
            ' Indices 8 and 10 share one layout, with only the second of the five flags set.
            Case 8, 10
                lvwRow.Add("Krankenfht.")
                lvwRow.Add(_ShiftCrnt.StartDate)
                lvwRow.Add(BkItm.Amount + bkDta.TipAmnt)
                lvwRow.Add("", False)
                lvwRow.Add("", True)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                If Not bkDta Is Nothing Then
                    lvwRow.Add("", bkDta.ZahlartID > 0)
                    lstItm = lvwRow.Add("vorhanden")
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                Else
                    lvwRow.Add("", False)
                    lstItm = lvwRow.Add("")
                    lstItm.Tag = bkDta.ToDataLine(True)
                End If

            ' Index 9 uses the same caption as 8 and 10, but shows Amount without the tip, so
            ' 20.00 with TipAmnt 2.50 still shows 20.00. It sets the third flag instead of the
            ' second. It is not among the indices that create a row above, so it appends to the
            ' row passed in.
            Case 9
                lvwRow.Add("Krankenfht.")
                lvwRow.Add(_ShiftCrnt.StartDate)
                lvwRow.Add(BkItm.Amount)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                lvwRow.Add("", True)
                lvwRow.Add("", False)
                lvwRow.Add("", False)
                If Not bkDta Is Nothing Then
                    lvwRow.Add("", bkDta.ZahlartID > 0)
                    lstItm = lvwRow.Add("vorhanden")
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                Else
                    lvwRow.Add("", False)
                    lstItm = lvwRow.Add("")
                    lstItm.Tag = bkDta.ToDataLine(True)
                End If
            ' Index 11 checks M00 and otherwise follows the other named-item indices.
            Case 11
                lvwRow.ListItem("M00").Checked = True
                If Not bkDta Is Nothing Then
                    lvwRow.ListItem("UB").Checked = bkDta.ZahlartID > 0
                    lstItm = lvwRow.ListItem("ADD")
                    lstItm.Value = "Vorhanden"
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                End If

            ' Indices 12 to 14 share the caption and differ only in which of the middle three
            ' flags is set: 12 the last, 13 the first, and 14 the second. The flags before and
            ' after those three stay False.
            Case 12, _
                    13, _
                    14
                lvwRow.Add("Schülerfht.")
                lvwRow.Add(_ShiftCrnt.StartDate)
                lvwRow.Add(BkItm.Amount + bkDta.TipAmnt)
                lvwRow.Add("", False)
                Select Case bkDta.ArtIDx
                    Case 12
                        lvwRow.Add("", False)
                        lvwRow.Add("", False)
                        lvwRow.Add("", True)
                    Case 13
                        lvwRow.Add("", True)
                        lvwRow.Add("", False)
                        lvwRow.Add("", False)
                    Case 14
                        lvwRow.Add("", False)
                        lvwRow.Add("", True)
                        lvwRow.Add("", False)
                End Select
                lvwRow.Add("", False)
                If Not bkDta Is Nothing Then
                    lvwRow.Add("", bkDta.ZahlartID > 0)
                    lstItm = lvwRow.Add("vorhanden")
                    lstItm.Tag = bkDta.ToDataLine(True)
                    If TypeOf lvwRow.ListItem("failure").Tag Is QuavitoAmountData Then
                        With CType(lvwRow.ListItem("failure").Tag, QuavitoAmountData)
                            If bkDta.TipAmnt <> 0 Then
                                .Tip = bkDta.TipAmnt
                                .CalcClass(QuavitoAmountData.CalcModes.CalcBasePriceTip)
                                lvwRow.ListItem("betr").Value = .Sum
                            End If
                        End With
                    End If
                Else
                    lvwRow.Add("", False)
                    lstItm = lvwRow.Add("")
                    lstItm.Tag = bkDta.ToDataLine(True)
                End If
        End Select
        ' Every item that gets past the early exits, including one with bkDta Nothing, leaves its
        ' booking item in the betr Tag, so the row carries the original booking.
        lvwRow.ListItem("betr").Tag = BkItm
    End Sub


#End Region 'Methoden
End Class
