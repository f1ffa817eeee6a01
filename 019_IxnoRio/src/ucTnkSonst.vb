' Lets the user add, review and cancel extra booking items (fuel receipts, other bookings with or
' without VAT, and tips) on shifts handed in by the host. TmxSetListData stores the shifts and the
' VAT table, fills the shift combo cmbZuord and builds the list lvwSel from the shifts'
' BookItemCol collections. cmbArt picks the booking kind and which input panel is visible. Save
' builds an item with SetDataToBookItem and writes it into the chosen shift's BookItemCol. Delete
' either removes unsaved items or appends cancellation copies, and both then call FillSelList and
' Clear. _IsInternal keeps the validation and resize handlers from re-entering while they change
' controls themselves.
Imports Weltenor
Imports Weltenor.Common.Gui

Public Class ucTnkSonst
    Implements ITmxGuiBaseMemberOld

    ''' <summary>
    ''' Raised only from CtrlHandling, which passes child-control events on to the host with this
    ''' control as sender.
    ''' </summary>
    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent

    ''' <summary>
    ''' Delegate to CtrlHandling, kept as a field so it can be attached to and detached from child
    ''' control events.
    ''' </summary>
    Private _DelCtrlHdl As TmxGuiCommonEventHandlerOld = AddressOf CtrlHandling
    Private _KeyDownHdl As KeyEventHandler = AddressOf KeyDownHandling
    Private _BaseLocation As Drawing.Point
    Private _BaseLocPanel As Drawing.Point
    ''' <summary>
    ''' VAT table from TmxSetListData; SetDataToBookItem picks the entry valid on the shift's start
    ''' date from it.
    ''' </summary>
    Private _VatItemCol As Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol
    ''' <summary>
    ''' Shifts being worked on. The combo rows and the list rows both come from it, and save and
    ''' delete write new items into its members' BookItemCol. TmxCtrlReset sets it to Nothing.
    ''' </summary>
    Private _ShiftList As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01
    Private _AddBookings As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol

    ''' <summary>
    ''' Child input control for the "other" booking kinds (cmbArt 2 and 3). Its txtBuch text becomes
    ''' the item's Labelling.
    ''' </summary>
    Private WithEvents _ucSonst As ucChld_Sonst
    ''' <summary>
    ''' Defaults to the year at construction; TmxBearbJahr overwrites it.
    ''' </summary>
    Private _BearbJahr As Integer = Now.Year
    ''' <summary>
    ''' True while a handler is writing to controls itself, so txtBetr_Validating and lvwSel_Resize
    ''' return at once instead of running again on their own changes.
    ''' </summary>
    Private _IsInternal As Boolean
    Private _FirstEntered As Boolean = True
    ''' <summary>
    ''' Item loaded for editing or deleting. When it is Nothing, save creates a new item. Row clicks
    ''' set it, and Clear and TmxCtrlReset reset it.
    ''' </summary>
    Private _CrntBookItem As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf ucTnkSonst_Load
    End Sub

    Private Sub ucTnkSonst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Stops the combo from dropping down when the control is entered; cmbZuord_Leave sets
        ' ExpandOnFocus back to True.
        cmbZuord.ExpandOnFocus = False
        _FirstEntered = True
    End Sub

    ''' <summary>
    ''' Abzufragendes neues Bearbeitungsjahr
    ''' </summary>
    Friend WriteOnly Property TmxBearbJahr() As Integer
        Set(ByVal value As Integer)
            _BearbJahr = value
        End Set
    End Property

    ''' <summary>
    ''' Übermittelt der Bedieneinheit die auszuwertenden Schichtdaten zur Plausibilisierung und als Zuordnungsgrundlage für Trinkgelder
    ''' </summary>
    Friend Function TmxSetListData(ByVal SelectedShifts As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01 _
                                    , ByVal VATList As Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) _
                                    As Boolean

        ' Stays False unless the Try block starts; an exception while filling the combo sets it
        ' back to False.
        Dim _Ok As Boolean

        ' Later code looks up shifts in this list for save and delete and reads _VatItemCol when
        ' building items.
        _ShiftList = SelectedShifts
        _VatItemCol = VATList

        ' The single, header-less column is created only on the first call, sized to the combo
        ' width. Later calls reuse it.
        If Me.cmbZuord.Headers.Count < 1 Then
            With Me.cmbZuord
                Dim _itm As New TmxCcListColumn
                With _itm
                    .ColumnWidth = cmbZuord.Width
                    .ColumnName = "Sht"
                    .ColumnDataType = tmxCciListDataTypes.TmxDtaString
                    .HeaderAlignment = Drawing.ContentAlignment.MiddleLeft
                    .RowAlignment = Drawing.ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = ""
                    .ColumnChecked = False
                End With
                .Headers.Add(_itm)
                .UseHeader = False
            End With
        End If

        Try
            _Ok = True
            ' Rows are cleared first so that repeated calls replace the shifts instead of adding
            ' to them.
            Me.cmbZuord.Rows.Clear()
            For Each sht As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 In _ShiftList
                sht.DisplayMode = 3
                Me.cmbZuord.InsertItem(sht)
            Next
            ' Preselects the first shift. With no shifts nothing is selected, and save then finds
            ' no shift and does nothing.
            If Me.cmbZuord.Rows.Count > 0 Then Me.cmbZuord.SelectedIndex = 0
            Me.cmbZuord.Refresh()

        Catch ex As Exception
            _Ok = False
        Finally

        End Try

        ' Runs even if filling the combo failed. A Nothing list makes the For Each inside
        ' FillSelList throw, and FillSelList catches that itself.
        FillSelList(_ShiftList)

        Return _Ok
    End Function

    ''' <summary>
    ''' Empties the inputs and the list, clears and drops the shift and booking collections, and
    ''' forgets the current item. TmxSetListData must run again before save or delete can find a
    ''' shift.
    ''' </summary>
    Friend Function TmxCtrlReset() As Boolean
        Dim _Ok As Boolean

        Try
            _Ok = True
            Me.Clear()
            Me.lvwSel.Rows.Clear()
            Me.lvwSel.Redraw()
            ' The list is emptied before the reference is dropped.
            If _ShiftList IsNot Nothing Then _ShiftList.Clear()
            _ShiftList = Nothing

            If _AddBookings IsNot Nothing Then _AddBookings.Clear()
            _AddBookings = Nothing
            _CrntBookItem = Nothing

        Catch ex As Exception
            _Ok = False
        Finally

        End Try

        Return _Ok
    End Function

    ''' <summary>
    ''' Reicht die Steuerung für Nicht-Accounting-Ereignisse zur Anwendung nach außen weiter
    ''' </summary>
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As Common.Gui.QuavitoGuiCommonEventArgsOld)
        ' Events that carry this control as sender are ignored, so events this control raised
        ' itself are not passed on again.
        If Not Sender.Equals(Me) Then

            ' The three listed event types are passed on unchanged with this control as the new
            ' sender. All other types are dropped.
            Select Case e.CommonGuiEventType

                'Delete Event direkt weiter
                Case TmxGuiCommonEventTypesOld.CmbSchichtDeleteClicked, TmxGuiCommonEventTypesOld.Unspecified
                    RaiseEvent TmxCtrlEvent(Me, e)

                Case TmxGuiCommonEventTypesOld.CmbClicked
                    RaiseEvent TmxCtrlEvent(Me, e)

                Case TmxGuiCommonEventTypesOld.CmbSchichtClicked
                    'unsauber Lösung, sollte über ein eigenes CtrlEvent abgehandelt werden
                    RaiseEvent TmxCtrlEvent(Me, e)

            End Select
        End If
    End Sub

    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds lvwSel from every booking item of every shift and keeps only type IDs 1120–1122,
    ''' 1200 and 1600. An item with fkStornoID &gt; 0 is a cancellation record: it gets no row, and
    ''' its fkStornoID is collected. A second pass then removes the row of the item it cancels, so
    ''' both the cancelled item and its cancellation disappear from the list.
    ''' </summary>
    Private Sub FillSelList(ByVal SelShifts As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01)
        Dim rRow As TmxCcListRow = Nothing
        Dim prevRows As New Collection

        Try
            Me.lvwSel.Rows.Clear()

            For Each sheet As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 In SelShifts

                For Each bkItm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In sheet.BookItemCol
                    Select Case bkItm.fkDataTypeID

                        ' Any other type ID, for example the 1300 used by SetDataToBookItem's
                        ' back-booking template, gets no row.
                        Case 1120, 1121, 1122, 1200, 1600
                            ' Reset for each item so that a cancellation record cannot tag or fill
                            ' the row of the item before it.
                            rRow = Nothing
                            If bkItm.fkStornoID > 0 Then
                                prevRows.Add(bkItm.fkStornoID)
                            Else
                                ' Columns are added in a fixed order: date, kind, label, signed
                                ' amount, VAT rate. lvwSel_Resize relies on these five columns and
                                ' stretches column 2.
                                rRow = _
                                    Me.lvwSel.Rows.Add
                                rRow.Add(bkItm.Date)
                            End If
                            If rRow IsNot Nothing Then
                                rRow.Tag = bkItm

                                Select Case bkItm.fkDataTypeID
                                    Case 1120, 1121, 1122
                                        rRow.Add("Trinkgelder")
                                    Case 1200
                                        rRow.Add("Tankbeleg")
                                    Case 1600
                                        rRow.Add("Sonstiges")
                                End Select
                                rRow.Add(bkItm.Labelling)
                                ' Amounts are shown with their sign. A 50.00 fuel receipt has
                                ' Multiplier -1 and shows -50.00; tips have Multiplier +1 and show
                                ' as positive.
                                rRow.Add(bkItm.Amount * bkItm.Multiplier)
                                rRow.Add(bkItm.VATRate)
                            End If
                    End Select
                Next

            Next

            'Die als storniert bezeichnete Zeile in der Liste als nicht vorhanden darstellen
            Dim rw As TmxCcListRow = Nothing
            ' Removal waits until all rows exist, because a cancellation record can come before
            ' the item it cancels in the collections.
            For Each id As Integer In prevRows
                rw = Nothing
                ' rRow is reused as the loop variable. Rows whose Tag is not a booking item fail
                ' the DirectCast, and the empty Catch skips them.
                For Each rRow In Me.lvwSel.Rows
                    Try
                        If DirectCast(rRow.Tag, Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem).IDint32 = id Then
                            rw = rRow
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try
                Next
                Me.lvwSel.Rows.Remove(rw)
            Next
        Catch ex As Exception

        Finally
            ' Runs even after an error. DoEvents between Redraw and Refresh lets the list repaint
            ' before control returns.
            Me.lvwSel.Redraw()
            Application.DoEvents()
            Me.lvwSel.Refresh()
            Application.DoEvents()
        End Try

    End Sub

    ''' <summary>
    ''' Shared validation for the amount, kilometre and litre boxes, told apart by sender.
    ''' Unparsable or forbidden input shows a hint and sets e.Cancel, which keeps focus in the box.
    ''' Valid input is rewritten in a fixed format using the current culture's separators; 1234.5 in
    ''' the amount box becomes 1,234.50 where a comma groups thousands.
    ''' </summary>
    Private Sub txtBetr_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim _snd As TextBox = DirectCast(sender, TextBox)

        ' Skipped when the text change came from this handler or another internal write.
        If Not _IsInternal Then

            If Not String.IsNullOrEmpty(_snd.Text.Trim) Then

                'Prüfen der Eingabe, ändern ins Zielformat
                Dim _val As Decimal
                If Decimal.TryParse(_snd.Text, _val) = False Then
                    'Hinweis
                    Dim _Msg As String = String.Empty
                    Select Case True
                        Case sender.Equals(txtBetr)
                            _Msg = "Bitte einen gültigen Betrag eingeben"
                        Case sender.Equals(txtKm)
                            _Msg = "Bitte einen gültigen Kilometerstand eingeben"
                        Case sender.Equals(txtLiter)
                            _Msg = "Bitte eine gültige Literangabe eingeben"
                    End Select
                    TmxMsgBox.ShowHint(Me, _Msg, "Hinweis zur Dateneingabe", ucTmxMsg.SymbolMode.Exclamation)
                    e.Cancel = True

                Else
                    'Weiterverarbeiten, schauen ob weiter bearbeitet, z.B. Kilometerstand, Literpreis
                    Dim _Format As String = "#,##0.00"
                    Select Case True
                        Case sender.Equals(txtBetr)
                            'Prüfen gegen Preis tanken, ist eig. der Labelwert, erlaube evt. negative Liter(rückgabe)
                            If (cmbArt.SelectedIndex = 0 Or cmbArt.SelectedIndex = 1) And _val < 0 Then
                                TmxMsgBox.ShowHint(Me, "Bei Tankbelegen sind nur positive Beträge als Eingabe zulässig!", "Hinweis zur Dateneingabe", ucTmxMsg.SymbolMode.Exclamation)
                                e.Cancel = True
                            End If
                        Case sender.Equals(txtKm)
                            ' Kilometres keep one decimal place; amount and litres keep two.
                            _Format = "#,##0.0"
                            If _val < 0 Then
                                TmxMsgBox.ShowHint(Me, "Negative Kilometereingaben sind nicht zulässig!", "Hinweis zur Dateneingabe", ucTmxMsg.SymbolMode.Exclamation)
                                e.Cancel = True
                            End If
                        Case sender.Equals(txtLiter)
                            If _val < 0 Then
                                TmxMsgBox.ShowHint(Me, "Negative Mengeneingaben sind nicht zulässig!", "Hinweis zur Dateneingabe", ucTmxMsg.SymbolMode.Exclamation)
                                e.Cancel = True
                            End If
                    End Select

                    If Not e.Cancel Then
                        ' The flag is raised around the Text write so that any validation the
                        ' write triggers returns immediately.
                        _IsInternal = True
                        _snd.Text = _val.ToString(_Format)
                        'Update Preis pro Liter
                        If _snd.Equals(txtLiter) Then
                            Try
                                ' Price per litre is the amount divided by the litres, shown with
                                ' three decimals: 60.00 / 40 gives 1.500. Zero litres or an
                                ' unparsable amount throws, and the label is then cleared.
                                Me.lblEpL.Text = (Decimal.Parse(txtBetr.Text) / _val).ToString("#,##0.000")
                            Catch ex As Exception
                                Me.lblEpL.Text = String.Empty
                            End Try
                        End If
                        _IsInternal = False
                    End If
                End If
            Else
                ' For empty input the amount box is set back to the literal "0,00" and the litre
                ' box clears the price label. The kilometre box stays empty.
                _IsInternal = True
                If _snd.Equals(txtBetr) Then
                    txtBetr.Text = "0,00"
                ElseIf _snd.Equals(txtLiter) Then
                    Me.lblEpL.Text = String.Empty
                End If
                _IsInternal = False
            End If

        End If
    End Sub

    Private Sub cmbArt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbArt.SelectedIndexChanged
        ' Hides every child of PnlMain except the plain input control types listed, which leaves
        ' the per-kind sub-panels hidden before one is shown again.
        For Each ctrl As Control In PnlMain.Controls
            Select Case True
                Case TypeOf ctrl Is Label, TypeOf ctrl Is TextBox, TypeOf ctrl Is ComboBox, TypeOf ctrl Is ucTmxButton, TypeOf ctrl Is ccTmxCombo, TypeOf ctrl Is ccTmxButton

                Case Else
                    ctrl.Visible = False
            End Select
        Next

        ' 0 and 1 (fuel) show pnlTnk, and 2 and 3 (other bookings) show _ucSonst. The tip kinds
        ' 4–6 show neither panel.
        Select Case cmbArt.SelectedIndex
            Case 0
                Me.pnlTnk.Visible = True

            Case 1
                Me.pnlTnk.Visible = True

            Case 2
                _ucSonst.Visible = True

            Case 3
                _ucSonst.Visible = True

            Case 4

            Case 5

            Case 6

        End Select
    End Sub

    ''' <summary>
    ''' Resets the editor after save or delete. It empties text boxes on the control, PnlMain and
    ''' pnlTnk, clears the child control and the price label, and leaves only save enabled. It also
    ''' forgets _CrntBookItem, so the next save creates a new item. Errors are ignored.
    ''' </summary>
    Private Sub Clear()
        Try

            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is TextBox Then
                    DirectCast(ctrl, TextBox).Clear()
                End If
            Next

            For Each ctrl As Control In PnlMain.Controls
                If TypeOf ctrl Is TextBox Then
                    DirectCast(ctrl, TextBox).Clear()
                End If
            Next

            For Each ctrl As Control In pnlTnk.Controls
                If TypeOf ctrl Is TextBox Then
                    DirectCast(ctrl, TextBox).Clear()
                End If
            Next

            _ucSonst.Clear()

            'Reset Preis pro Liter
            Me.lblEpL.Text = String.Empty

            ' Delete stays disabled until a list row is clicked.
            Me.tmxBtnDel.Enabled = False
            Me.tmxBtnSave.Enabled = True
            Me.cmbZuord.Focus()
            _CrntBookItem = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With more than one shift the combo opens. With one shift it selects it, and with none
    ''' setting index 0 throws and the error is ignored.
    ''' </summary>
    Private Sub cmbZuord_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        If cmbZuord.Rows.Count > 1 Then
            cmbZuord.DroppedDown = True
        Else
            Try
                cmbZuord.SelectedIndex = 0
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' For the fuel kinds, the kilometre box is prefilled with the selected shift's end kilometre
    ''' reading, but only while it is still zero, so a typed value is kept.
    ''' </summary>
    Private Sub cmbZuord_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZuord.Leave
        cmbZuord.ExpandOnFocus = True
        _FirstEntered = False

        Select Case cmbArt.SelectedIndex

            Case 0, 1 'Tankbeleg
                'Zuletzt eingegebenen Kilometerstand als Defaultvorgabe in Eingabefeld schreiben
                Dim _sht As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItem = Nothing
                Try
                    ' If the selected value is not of this shift type, the cast throws, _sht stays
                    ' Nothing and no prefill happens.
                    _sht = DirectCast(Me.cmbZuord.SelectedRow.ListItem(0).Value, Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItem)
                Catch ex As Exception

                Finally
                    If _sht IsNot Nothing And txtKm.Value = Decimal.Zero Then
                        txtKm.Value = _sht.TaxamTotalKM.End
                    End If
                End Try

            ' The text kinds return straight away. The tip kinds match no Case and also do
            ' nothing.
            Case 2  'Buchungstext ohne VSt
                Return
            Case 3  'Buchungstext mit VSt
                Return

        End Select

    End Sub

    ''' <summary>
    ''' Fills BkItm for booking kind ItemSel (the cmbArt index 0–6) and returns it as the only
    ''' member of a new ResultColl. ItemSel -2 is used by delete: it leaves BkItm unchanged and only
    ''' wraps it. It returns False when no VAT entry exists for the shift start date, in which case
    ''' ResultColl stays untouched, or when anything throws, such as an unparsable amount.
    ''' </summary>
    Private Function SetDataToBookItem(ByVal ItemSel As Integer _
                                        , ByRef BkItm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem _
                                        , ByRef Sht As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 _
                                        , ByRef Trip As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem _
                                        , ByRef ResultColl As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol _
                                        , ByVal VATs As Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) As Boolean
        Dim _ok As Boolean
        Try
            _ok = True

            'Mwst Satz ermitteln
            Dim vat As Common.DataAcc.DataTransportClasses.Misc.QuavitoVatDataItem = VATs.GetVatItemForDate(Sht.StartDate)
            If vat Is Nothing Then
                _ok = False
                ' Jumps past all item building straight to the return.
                GoTo rueck
            End If

            Dim _relID As String = System.Guid.NewGuid.ToString()
            Dim _bItm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
            Dim _bBackItm As New Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

            Dim _directSave As Boolean = False
            ' Every value above -2 refreshes date, amount and shift data from the current inputs.
            ' An index of -1 (no kind chosen) also passes this test but matches no Case below, so
            ' only these fields change.
            If ItemSel > -2 Then
                BkItm.Date = Sht.StartDate
                ' Parsed from the box text. A parse failure throws and ends in the Catch with
                ' False.
                BkItm.Amount = Decimal.Parse(txtBetr.Text)

                'AddData handeln
                Dim _adData As New Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedShift(Sht)
                ' Stores the shift reference in AddData. FillData reads it back with the same
                ' class and uses its DbID to reselect the shift.
                BkItm.AddData = _adData.ToDataLine(True)
                BkItm.AddDataFmt = "mixed"

                'Storeback Bookingitem handeln
                With _bBackItm
                    .RelationID = _relID
                    .Date = Sht.StartDate
                    .Amount = BkItm.Amount
                    .fkDataTypeID = 1300
                    .BasePrice = .Amount
                    .Quantity = Decimal.One
                    .Multiplier = Decimal.MinusOne
                End With

            End If

            Select Case ItemSel
                Case 0
                    With BkItm
                        .fkDataTypeID = 1200
                        .VatIDX = 1
                        .VATRate = vat.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        ' Litres entered and non-zero: the base price becomes amount per litre, so
                        ' 60.00 for 40 litres gives 1.5 with unit "€/Liter". No litres, or zero
                        ' litres with a non-zero amount: quantity 1 with unit "ohne". Save already
                        ' blocks a zero amount.
                        If Decimal.TryParse(txtLiter.Text, .Quantity) Then
                            If .Amount <> Decimal.Zero And .Quantity = Decimal.Zero Then
                                .Quantity = Decimal.One
                                .QuantityUnit = "ohne"
                            Else
                                .BasePrice = .Amount / .Quantity
                                .QuantityUnit = "€/Liter"
                            End If
                        Else
                            .Quantity = Decimal.One
                            .QuantityUnit = "ohne"
                        End If
                        ' Fuel and other bookings are stored with Multiplier -1 and tips with +1,
                        ' which sets the sign FillSelList shows.
                        .Multiplier = Decimal.MinusOne
                        .Labelling = "Tankbeleg"
                    End With

                Case 1
                    With BkItm
                        .fkDataTypeID = 1200
                        ' Same as kind 0 but with VAT index 4. FillData tells the two fuel kinds
                        ' apart by whether VATRate is zero.
                        .VatIDX = 4
                        .VATRate = vat.VatRates(4)
                        .BasePrice = .Amount
                        If Decimal.TryParse(txtLiter.Text, .Quantity) Then
                            If .Amount <> Decimal.Zero And .Quantity = Decimal.Zero Then
                                .Quantity = Decimal.One
                                .QuantityUnit = "ohne"
                            Else
                                .BasePrice = .Amount / .Quantity
                                .QuantityUnit = "€/Liter"
                            End If
                        Else
                            .Quantity = Decimal.One
                            .QuantityUnit = "ohne"
                        End If
                        .Multiplier = Decimal.MinusOne
                        .Labelling = "Tankbeleg ohne Mwst. (Grenzverkehr)"
                    End With

                Case 2
                    With BkItm
                        ' Other booking with VAT index 1. FillData maps VatIDX 1 back to cmbArt 2
                        ' and any other index to 3.
                        .fkDataTypeID = 1600
                        .VatIDX = 1
                        .VATRate = vat.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = Decimal.One
                        .Multiplier = Decimal.MinusOne
                        .Labelling = _ucSonst.txtBuch.Text
                    End With

                Case 3
                    With BkItm
                        ' Differs from kind 2 only in VAT index 2.
                        .fkDataTypeID = 1600
                        .VatIDX = 2
                        .VATRate = vat.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = Decimal.One
                        .Multiplier = Decimal.MinusOne
                        .Labelling = _ucSonst.txtBuch.Text
                    End With

                Case 4
                    With BkItm
                        ' The three tip kinds use type IDs 1120, 1121 and 1122 with VAT indexes 4,
                        ' 2 and 1. FillData maps these type IDs back to cmbArt 4, 5 and 6.
                        .fkDataTypeID = 1120
                        .VatIDX = 4
                        .VATRate = vat.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = Decimal.One
                        .Multiplier = Decimal.One
                        .Labelling = "Trinkgeld Fahrer (Schichtsumme)"
                    End With

                Case 5
                    With BkItm
                        .fkDataTypeID = 1121
                        .VatIDX = 2
                        .VATRate = vat.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = Decimal.One
                        .Multiplier = Decimal.One
                        .Labelling = "Trinkgeld Unternehmer (Schichtsumme) erm. MwSt."
                    End With

                Case 6
                    With BkItm
                        .fkDataTypeID = 1122
                        .VatIDX = 1
                        .VATRate = vat.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = Decimal.One
                        .Multiplier = Decimal.One
                        .Labelling = "Trinkgeld Unternehmer (Schichtsumme) volle MwSt."
                    End With

            End Select


            'Bookitems aufbauen/aufnehmen
            ResultColl = New Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol(Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol.TmxBookItemColMode.Standard)
            If ItemSel > -2 Then
                With BkItm
                    ' Takes the VAT share out of the gross amount: Amount − Amount/(100+rate)×100,
                    ' rounded to cents. For 119.00 at 19 this is 119 − 100 = 19.00; for 60.00 at
                    ' 19 it is 60 − 50.42 = 9.58. On the delete path (-2) VAT is not recomputed.
                    .VAT = Math.Round(.Amount - (.Amount / (100 + .VATRate)) * 100, 2)
                End With
                ResultColl.Add(BkItm)
            Else
                ResultColl.Add(BkItm)
            End If

        Catch ex As Exception
            _ok = False
        Finally

        End Try
rueck:
        Return _ok
    End Function

    ''' <summary>
    ''' Returns the combo's SelectedValue as text. When that throws, including when SelectedValue is
    ''' Nothing, it falls back to SelectedText, or to Text when SelectedText is empty or fails. It
    ''' returns an empty string only if every attempt fails.
    ''' </summary>
    Private Function GetSelCmbText(ByVal Cmb As ComboBox) As String
        Dim _Result As String = String.Empty
        Try
            _Result = Cmb.SelectedValue.ToString

        Catch ex As Exception
            Try
                'der Selektierte Text // nach (möglich falscher App)Umprogrammierung, da ab Nov2011 aus 0 nicht 1 und aus 1 nicht 0 wird
                Try
                    If String.IsNullOrEmpty(Cmb.SelectedText) Then
                        _Result = Cmb.Text
                    Else
                        _Result = Cmb.SelectedText
                    End If
                Catch exx As Exception
                    _Result = Cmb.Text
                End Try
            Catch exxx As Exception

            End Try

        End Try

        Return _Result
    End Function

    Private Sub lvwSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.Resize

        Try
            If Not _IsInternal Then

                Try
                    _IsInternal = True
                    With lvwSel.Headers
                        ' The label column (2) takes whatever width the other four columns leave:
                        ' with a 600-pixel data area and others at 80, 90, 80 and 50 it gets 300.
                        ' Fewer than five headers throws, and the inner Catch ignores it.
                        .Item(2).ColumnWidth = lvwSel.DataRectangle.Width - .Item(0).ColumnWidth - .Item(1).ColumnWidth - .Item(3).ColumnWidth - .Item(4).ColumnWidth
                    End With
                    lvwSel.Redraw()

                Catch ex As Exception

                Finally
                    _IsInternal = False
                End Try
            End If

        Catch ex As Exception
            TmxMsgBox.ShowError(Me, "Fehler bei der Verarbeitung!", _
                                "", "[ucTnkSonst].[lvwSel_Resize]", ex, ucTmxMsg.SymbolMode.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Unsaved items (negative IDint32) are loaded into the editor through FillData, and delete is
    ''' labelled "Löschen". Saved items only enable delete, so they can be cancelled but not edited.
    ''' </summary>
    Private Sub lvwSel_TmxRowClicked(ByVal Sender As Object, ByVal e As TmxCcListEventArgs) Handles lvwSel.QuavitoRowClicked
        Dim _SelRow As TmxCcListRow = Me.lvwSel.SelectedRow

        If _SelRow IsNot Nothing Then
            If TypeOf _SelRow.Tag Is Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then

                _CrntBookItem = DirectCast(_SelRow.Tag, Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem)
                If _CrntBookItem IsNot Nothing Then
                    If _CrntBookItem.IDint32 < 0 Then
                        Me.tmxBtnDel.Text = "Löschen"
                        Me.tmxBtnDel.Enabled = True
                        FillData()
                    Else
                        Me.tmxBtnDel.Enabled = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Behaves the same as a single click.
    ''' </summary>
    Private Sub lvwSel_TmxRowDoubleClicked(ByVal Sender As Object, ByVal e As TmxCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Dim _SelRow As TmxCcListRow = Me.lvwSel.SelectedRow

        If _SelRow IsNot Nothing Then
            If TypeOf _SelRow.Tag Is Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then

                _CrntBookItem = DirectCast(_SelRow.Tag, Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem)
                If _CrntBookItem IsNot Nothing Then
                    If _CrntBookItem.IDint32 < 0 Then
                        Me.tmxBtnDel.Text = "Löschen"
                        Me.tmxBtnDel.Enabled = True
                        FillData()
                    Else
                        Me.tmxBtnDel.Enabled = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the owning shift, then removes or cancels the current item together with every item in
    ''' that shift sharing its RelationID (just the item itself when RelationID is empty). Unsaved
    ''' items (ID &lt; 0) are removed from BookItemCol. Saved items each get an appended
    ''' cancellation clone and are flagged IsStorno and Modified. The list is then rebuilt and the
    ''' editor cleared, even when nothing matched.
    ''' </summary>
    Private Sub tmxBtnDel_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnDel.QuavitoCtrlEvent
        'Reihe in der Liste als gelöscht kennzeichnen (als Storno generieren)
        Try
            Dim _sht As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 = Nothing
            Dim _trp As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem = Nothing

            Dim _result As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol = Nothing
            Select Case True
                ' Expects a selected combo row. Without one, reading SelectedRow throws and the
                ' outer Catch shows an error.
                Case TypeOf Me.cmbZuord.SelectedRow.ListItem(0).Value Is Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem
                    _trp = DirectCast(Me.cmbZuord.SelectedRow.ListItem(0).Value, Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem)
                    ' A trip row is traced to its shift through fkIdShift.
                    _sht = _ShiftList.FindByID(_trp.fkIdShift)
                Case TypeOf Me.cmbZuord.SelectedRow.ListItem(0).Value Is Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01
                    _sht = DirectCast(Me.cmbZuord.SelectedRow.ListItem(0).Value, Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01)
                Case Else
                    'nichts ausgewählt ?!
            End Select

            ' The shift that holds the current item by reference wins over the combo selection, so
            ' the right collection is changed even if the combo points elsewhere.
            If _CrntBookItem IsNot Nothing AndAlso _ShiftList IsNot Nothing Then
                For Each sheet As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 In _ShiftList
                    For Each bkItm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In sheet.BookItemCol
                        If bkItm Is _CrntBookItem Then _sht = sheet
                    Next
                Next
            End If

            If _sht IsNot Nothing And _CrntBookItem IsNot Nothing Then
                ' With -2 this only wraps the item, but it still needs a VAT entry for the shift
                ' date; without one nothing is deleted.
                If SetDataToBookItem(-2, _CrntBookItem, _sht, _trp, _result, _VatItemCol) Then
                    Dim _Bk As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

                    _Bk = _result(0)
                    'Shiftbookingitem
                    Dim SubBks As New Collection
                    If _Bk.RelationID.Length > 0 Then
                        For Each bk1 As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In _sht.BookItemCol
                            If bk1.RelationID = _Bk.RelationID Then
                                SubBks.Add(bk1)
                            End If
                        Next
                    Else
                        SubBks.Add(_Bk)
                    End If

                    'Backbookingitem
                    If _Bk.IDint32 < 0 Then
                        'Der letzte Eintrag wurde noch nicht gespeichert, somit ist es ausreichend, die zugehörige Positionszeile aus der Sammlung zu entfernen
                        For Each bk As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In SubBks
                            If bk.RelationID = _Bk.RelationID Then
                                Try
                                    Dim _idx As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

                                    ' Looks up the collection entry by the item's ID and removes
                                    ' it only if found. Errors for one item do not stop the
                                    ' others.
                                    _idx = _sht.BookItemCol.GetItemByBookItemIdx(bk.IDint32)
                                    If _idx IsNot Nothing Then
                                        _sht.BookItemCol.Remove(_idx)
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                        Next
                    Else
                        'Ein gespeicherter Satz muss als Storno in die Sammlung aufgenommen werden
                        Dim _bItm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
                        For Each bk As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In SubBks
                            If bk.RelationID = _Bk.RelationID Then
                                Try
                                    _bItm = bk.MyClone
                                    ' The clone gets a fresh temporary ID from the collection, and
                                    ' fkStornoID links it to the original. FillSelList then hides
                                    ' both rows.
                                    _bItm.IDint32 = _sht.BookItemCol.GetNewTempIndex
                                    _bItm.fkStornoID = bk.IDint32
                                    _bItm.RowAction = Common.DataAcc.DataExchange.TmxRowAction.UnSpecified
                                    ' The clone carries the negated amount, so 50.00 and -50.00
                                    ' cancel out.
                                    _bItm.Amount = _bItm.Amount * Decimal.MinusOne
                                    _sht.BookItemCol.Add(_bItm)

                                    'ori als storniert kennzeichnen und in details als Status geändert aufnehmen
                                    Dim _sBookItm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

                                    _sBookItm = _sht.BookItemCol.GetItemByBookItemIdx(bk.IDint32)
                                    bk.IsStorno = True
                                    bk.RowAction = Common.DataAcc.DataExchange.TmxRowAction.Modified

                                    ' If the ID lookup finds an entry, the cancellation flags are
                                    ' copied onto it; otherwise the original itself is appended
                                    ' with those flags.
                                    If _sBookItm Is Nothing Then
                                        _sht.BookItemCol.Add(bk)
                                    Else
                                        _sBookItm.IsStorno = bk.IsStorno
                                        _sBookItm.RowAction = bk.RowAction
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                        Next
                    End If
                End If
            End If
            FillSelList(_ShiftList)
            Clear()

        Catch ex As Exception
            TmxMsgBox.ShowError(Me, "Verarbeitungsfehler", "", "[ucTnkSonst].[tmxBtnDel_TmxCtrlEvent]", ex, ucTmxMsg.SymbolMode.Critical)
        End Try


    End Sub

    Private Sub tmxBtnSave_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnSave.QuavitoCtrlEvent
        Dim _sht As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 = Nothing
        Dim _trp As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem = Nothing

        Dim _result As Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol = Nothing

        ' Zero amounts are rejected here before any item is built, which SetDataToBookItem's litre
        ' handling relies on.
        If Decimal.Compare(txtBetr.Value, Decimal.Zero) = 0 Then
            TmxMsgBox.ShowHint(Me, "Buchungen mit einem Betrag ""0,00"" sind nicht zulässig!", "Eingabefehler!", ucTmxMsg.SymbolMode.Info)
            txtBetr.Focus()
            Return
        End If

        ' Without a selected combo row no shift is found, and the save quietly does nothing.
        If Me.cmbZuord.SelectedRow IsNot Nothing Then
        Select Case True
            Case TypeOf Me.cmbZuord.SelectedRow.ListItem(0).Value Is Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem
                _trp = DirectCast(Me.cmbZuord.SelectedRow.ListItem(0).Value, Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem)
                _sht = _ShiftList.FindByID(_trp.fkIdShift)
            Case TypeOf Me.cmbZuord.SelectedRow.ListItem(0).Value Is Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01
                _sht = DirectCast(Me.cmbZuord.SelectedRow.ListItem(0).Value, Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01)
            Case Else
                'nichts ausgewählt ?!
        End Select
        End If

        ' An unsaved item loaded by a row click is edited in place; otherwise a new item is
        ' created.
        If _CrntBookItem Is Nothing Then _CrntBookItem = New Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

        If _sht IsNot Nothing Then
            If SetDataToBookItem(cmbArt.SelectedIndex, _CrntBookItem, _sht, _trp, _result, _VatItemCol) Then
                For Each bookItem As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In _result
                    bookItem.fkShiftID = _sht.IDint32
                    ' Each resulting item gets the shift's ID and is handed to the shift's
                    ' collection with TmxItemEdit.
                    _sht.BookItemCol.TmxItemEdit(bookItem)
                Next
                FillSelList(_ShiftList)
                Clear()
            Else
                ' Shown when SetDataToBookItem returns False, for example when no VAT entry exists
                ' or the amount cannot be parsed.
                TmxMsgBox.ShowHint(Me, "Bei der Übernahme der Daten tragen Fehler auf!", "Eingabeproblem", ucTmxMsg.SymbolMode.Error)
            End If
        End If
    End Sub

    Private Sub Internal_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBetr.Leave, txtKm.Leave, txtLiter.Leave
        ' The price per litre is refreshed only while the fuel panel is visible. Zero litres makes
        ' the division throw, and the label is cleared.
        If Me.pnlTnk.Visible Then
            'Update Preis pro Liter
            Try
                Dim _ppl As Decimal = txtBetr.Value / txtLiter.Value
                Me.lblEpL.Text = _ppl.ToString("#,###0.000")
            Catch ex As Exception
                Me.lblEpL.Text = String.Empty
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads _CrntBookItem back into the editor. It rebuilds the shift data from AddData to
    ''' reselect the matching combo row by DbID, then restores the amount, the booking kind and
    ''' kind-specific fields. Setting cmbArt.SelectedIndex raises SelectedIndexChanged, which
    ''' switches the visible panel.
    ''' </summary>
    Private Sub FillData()
        If _CrntBookItem Is Nothing Then Return

        Dim _bitm As Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedShift
        _bitm = New Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedShift(Me._CrntBookItem.AddData)

        'Zuordnungszeile finden
        Dim i As Integer
        For i = 0 To cmbZuord.Rows.Count - 1
            Try
                ' Rows whose value is not this shift type fail the cast, and the empty Catch skips
                ' them.
                If cmbZuord.Rows(i).ListItem(0).Value IsNot Nothing Then
                    If DirectCast(cmbZuord.Rows(i).ListItem(0).Value, Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01).IDint32 = _bitm.DbID Then
                        Me.cmbZuord.SelectedIndex = i
                        Exit For
                    End If
                End If
            Catch ex As Exception

            End Try
        Next

        Me.txtBetr.Value = _CrntBookItem.Amount

        'Buchungsart nachstellen
        'Betrag,Literanzahl, km-Stand, ...
        Select Case _CrntBookItem.fkDataTypeID

            Case 1200
                ' A zero VAT rate marks the VAT-free fuel kind (cmbArt 1); any other rate maps to
                ' kind 0.
                If _CrntBookItem.VATRate = Decimal.Zero Then
                    Me.cmbArt.SelectedIndex = 1
                Else
                    Me.cmbArt.SelectedIndex = 0
                End If
                ' Unit "ohne" or an empty unit means no litres were entered, so the litre box and
                ' price label are cleared. Otherwise the litres are shown and the price
                ' recomputed, e.g. 60.00 / 40 = 1.500.
                If _CrntBookItem.QuantityUnit.Trim.Length = 0 Or _CrntBookItem.QuantityUnit.ToLower = "ohne" Then
                    Me.txtLiter.Text = ""
                    Me.lblEpL.Text = ""
                Else
                    If _CrntBookItem.Quantity > Decimal.Zero Then
                        Me.txtLiter.Value = _CrntBookItem.Quantity
                        Me.lblEpL.Text = (_CrntBookItem.Amount / _CrntBookItem.Quantity).ToString("#,##0.000")
                    End If
                End If

            Case 1600
                If _CrntBookItem.VatIDX = 1 Then
                    Me.cmbArt.SelectedIndex = 2
                Else
                    Me.cmbArt.SelectedIndex = 3
                End If
                _ucSonst.Visible = True
                _ucSonst.txtBuch.Text = _CrntBookItem.Labelling

            Case 1120
                Me.cmbArt.SelectedIndex = 4
                _ucSonst.Visible = False

            Case 1121
                Me.cmbArt.SelectedIndex = 5
                _ucSonst.Visible = False

            Case 1122
                Me.cmbArt.SelectedIndex = 6
                _ucSonst.Visible = False

        End Select

        ' ExpandOnFocus is switched off only while focusing, so the combo does not drop down over
        ' the loaded data, and it is turned back on afterwards.
        cmbZuord.ExpandOnFocus = False
        Me.cmbZuord.Focus()
        cmbZuord.ExpandOnFocus = True
    End Sub

End Class
