' Lets a user add, replace and reverse extra bookings on a set of shifts. A day of the shifts, a
' kind in cmbArt, an entry of cmbZhlg, a trip or shift in cmbZuord and an amount become related
' book items in that shift's BookItemCol. QuavitoSetListData must run first: it stores the shifts
' and VAT table, collects their days and fills combos and grid. Choosing a grid row loads its item
' through FillMask into _CrntBookItem; a later save passes it to DeleteCrntData before
' SetDataToBookItem builds the replacement. Group items share one GUID, the leading one behind
' "!=>", and reversals point back through fkStornoID.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Partial Public Class ucZuAb
    Inherits System.Windows.Forms.UserControl
    Implements IQuavitoGuiBaseMemberOld
    ''' <summary>
    ''' Trace text: many handlers append a line naming their step together with the current
    ''' cmbZhlg.CanSelect value, each line ended by CR LF.
    ''' </summary>
    Private _TestData As String = String.Empty
    ''' <summary>
    ''' Delegate over CtrlHandling, which relays events from other controls as this control's own
    ''' QuavitoCtrlEvent; KeyDownHandling behind _KeyDownHdl has an empty body.
    ''' </summary>
    Private _DelCtrlHdl As New TmxGuiCommonEventHandlerOld(AddressOf CtrlHandling)
    Private _KeyDownHdl As New KeyEventHandler(AddressOf KeyDownHandling)
    Private _BaseLocation As Point
    Private _BaseLocPanel As Point

    ''' <summary>
    ''' VAT table handed in by QuavitoSetListData; SetDataToBookItem asks it for the entry valid on
    ''' a shift's start date and fails the save when there is none.
    ''' </summary>
    Private _VatItemCol As QuavitoVatDataItemCol
    ''' <summary>
    ''' Shifts being worked on; every combo fill, ID lookup, save and grid rebuild walks this list.
    ''' QuavitoCtrlReset empties it and sets it to Nothing, so QuavitoSetListData has to run again
    ''' before the control is used.
    ''' </summary>
    Private _ShiftList As QuavitoShiftAccountListExt01
    Private _AddBookings As QuavitoShiftAddBookItemCol
    Private _MouseLoc As Point
    ''' <summary>
    ''' Detail panel for the two "Botenfahrt" kinds; cmbArt_SelectedIndexChanged shows it, and its
    ''' visibility decides in SetDataToBookItem whose text and data line go into the booking.
    ''' </summary>
    Private WithEvents _ucBFHT As ucChld_BFData
    ''' <summary>
    ''' Detail panel for kinds 3 to 14; as with _ucBFHT, only while it is visible do its booking
    ''' text and data count when items are built. Kind 0 shows neither panel.
    ''' </summary>
    Private WithEvents _ucPFHT As ucChld_PrsData
    ''' <summary>
    ''' Work year copied into txtDat.WorkYear by QuavitoSetListData; it starts as the current year
    ''' and must be set through QuavitoBearbJahr before that call to take effect.
    ''' </summary>
    Private _BearbJahr As Integer = Now.Year
    ''' <summary>
    ''' Re-entry flag: while set, BackColorChanged and lvwSel_Resize ignore the change their own
    ''' code causes. cmbZuord_LostFocus also sets it around its txtBetr update.
    ''' </summary>
    Private _IsInternal As Boolean
    ''' <summary>
    ''' Every calendar day touched by a selected shift, each once, as Date values keyed by their
    ''' "dd/MM/yyyy" text and kept in order of first appearance; the date popup lists them and Enter
    ''' in txtDat checks against them.
    ''' </summary>
    Private _colSearchDates As New Collection
    ''' <summary>
    ''' Book item loaded from the grid. While set, saving replaces it and the delete button reverses
    ''' or removes it through DeleteCrntData; Clear and QuavitoCtrlReset set it back to Nothing.
    ''' </summary>
    Private _CrntBookItem As QuavitoShiftAddBookItem
    ''' <summary>
    ''' Date popup. GetSelectedDate builds a new one on each call, and _frmList_SelClosing closes,
    ''' disposes and drops it.
    ''' </summary>
    Private WithEvents _frmList As New frmList
    Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent

    ''' <summary>
    ''' After the designer setup, ucZuAb_Load is attached to the Load event.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Load, AddressOf ucZuAb_Load
    End Sub

    ''' <summary>
    ''' Write-only; the value reaches txtDat only inside QuavitoSetListData, so setting it
    ''' afterwards has no effect until the next such call.
    ''' </summary>
    Friend WriteOnly Property QuavitoBearbJahr() As Integer
        Set(ByVal value As Integer)
            _BearbJahr = value
        End Set
    End Property

    ''' <summary>
    ''' Entry point that loads a new set of shifts and VAT data and always returns True. It builds
    ''' the day list from each shift's DateSpan, puts the first day into txtDat (today when no shift
    ''' yields one), lists that day's trips in cmbZuord and shows the shifts' bookings in lvwSel.
    ''' Example: a shift from 22:00 on one day to 06:00 the next and a second shift on that next day
    ''' give two days; the second shift's day is skipped as a duplicate key and txtDat starts on the
    ''' earlier day.
    ''' </summary>
    Friend Function QuavitoSetListData(ByVal SelectedShifts As QuavitoShiftAccountListExt01, ByVal VATList As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) As Boolean
        QuavitoSetListData = True
        ' Combo headers and fixed entries must exist before txtDat and the fills below touch them;
        ' InitLists adds only what is missing.
        InitLists()
        txtDat.WorkYear = _BearbJahr
        _ShiftList = SelectedShifts
        _VatItemCol = VATList

        Dim ts As DateSpan
        Dim DStr As String = String.Empty

        ' Drops the days of an earlier call so only the current shifts are offered.
        _colSearchDates.Clear()
        For Each sht As QuavitoShiftAccountItemExt01 In _ShiftList
            ts = New DateSpan(sht.StartDate, sht.EndDate)
            For Each dt As Date In ts.GetDates
                DStr = dt.ToString("dd/MM/yyyy")
                ' Collection.Add throws on a key already present, so the key is checked first;
                ' keying by the day text without time keeps a day shared by two shifts to one
                ' entry.
                If Not _colSearchDates.Contains(DStr) Then
                    _colSearchDates.Add(dt, DStr)
                End If
            Next
        Next
        If _colSearchDates.Count > 0 Then
            ' Collection items are numbered from 1, so this is the first day of the first shift.
            txtDat.Value = CDate(_colSearchDates.Item(1))
        Else
            txtDat.Value = Now.Date
        End If

        ' Decimal.MaxValue puts FillZuordFht into its price-limited branch with a limit every
        ' price meets, so only the AddData1 test filters trips; the list is not dropped down.
        FillZuordFht(txtDat.Value, Decimal.MaxValue, False)
        FillSelList(_ShiftList)
        ' Delete stays off until FillMask loads a grid row.
        quavitoBtnDel.Enabled = False
    End Function
    ''' <summary>
    ''' Empties the mask, the grid, the stored shift and booking lists and the current item, then
    ''' restores any missing combo header or entry; returns False only when a step throws, leaving
    ''' the remaining steps undone.
    ''' </summary>
    Friend Function QuavitoCtrlReset() As Boolean
        Try
            QuavitoCtrlReset = True
            Clear()
            lvwSel.Rows.Clear()
            lvwSel.Redraw()
            If Not _ShiftList Is Nothing Then
                _ShiftList.Clear()
            End If
            _ShiftList = Nothing
            If Not _AddBookings Is Nothing Then
                _AddBookings.Clear()
            End If
            _AddBookings = Nothing
            _CrntBookItem = Nothing
            InitLists()
        Catch ex As Exception
            QuavitoCtrlReset = False
        End Try
    End Function
    ''' <summary>
    ''' Relays events raised by other controls as this control's QuavitoCtrlEvent with this control
    ''' as sender: Move, Resize, Close and GetScriptObject pass through, Click and GridMenu are
    ''' dropped. Events whose sender is this control itself are ignored, so an event this control
    ''' raised is not sent on a second time.
    ''' </summary>
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)
        If Not Sender.Equals(Me) Then
            Select Case e.CommonGuiEventType
                Case QuavitoGuiCommonEventTypesOld.QuavitoGuiCcCtrl_Move
                    RaiseEvent QuavitoCtrlEvent(Me, e)
                Case QuavitoGuiCommonEventTypesOld.QuavitoGuiCcCtrl_Resize
                    RaiseEvent QuavitoCtrlEvent(Me, e)
                Case QuavitoGuiCommonEventTypesOld.QuavitoGuiCcCtrl_Close
                    RaiseEvent QuavitoCtrlEvent(Me, e)
                Case QuavitoGuiCommonEventTypesOld.QuavitoGuiCcCtrl_Click
                ' A Select Case branch ends at the next Case, so Click and GridMenu do nothing and
                ' do not run the GetScriptObject branch.
                Case QuavitoGuiCommonEventTypesOld.QuavitoGuiCcCtrl_GridMenu
                Case QuavitoGuiCommonEventTypesOld.QuavitoGuiCcCtrl_GetScriptObject
                    RaiseEvent QuavitoCtrlEvent(Me, e)
            End Select
        End If
    End Sub
    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Pins the background to quavitoGuiColors.CtrlWindowBackground whatever a parent sets; the
    ''' flag stops the assignment below from running this handler again, and Finally clears it even
    ''' if setting the color throws.
    ''' </summary>
    Private Sub ucZuAb_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.BackColorChanged
        If Not _IsInternal Then
            Try
                _IsInternal = True
                Me.BackColor = quavitoGuiColors.CtrlWindowBackground
            Catch ex As System.Exception
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds lvwSel from the book items of all given shifts. Items of the listed data types and
    ''' reversal items never get a row; any other item is shown only when its RelationID is blank or
    ''' starts with "!=&gt;", so group companions carrying the bare GUID stay hidden behind their
    ''' leading item. A reversal's fkStornoID is collected, and after the loop the row of the
    ''' reversed item is removed, so both vanish. Example: a saved "Botenfahrt laut Taxam." with a
    ''' card payment yields RelationIDs g, "!=&gt;g" and g; only "!=&gt;g" gets a row.
    ''' </summary>
    Private Sub FillSelList(ByVal SelShifts As QuavitoShiftAccountListExt01)
        Dim row As QuavitoCcListRow = Nothing
        Dim citem As QuavitoCcListItem = Nothing
        Dim clrow As QuavitoCcListRow = Nothing
        Dim delIDs As New Collection
        Try
            lvwSel.Rows.Clear()
            clrow = Nothing
            citem = Nothing
            For Each sht As QuavitoShiftAccountItemExt01 In SelShifts
                For Each bk As QuavitoShiftAddBookItem In sht.BookItemCol
                    clrow = Nothing
                    ' Items of these data types never get a row, whatever their RelationID.
                    Select Case bk.fkDataTypeID
                        Case 1200, 1500, 1501
                        Case 1502
                        Case 1600
                        Case 1120
                        Case 1121
                        Case 1122
                        Case Else
                            ' A reversal made by DeleteCrntData: it gets no row, and its
                            ' fkStornoID names the item whose row is removed after the loop.
                            If (bk.fkStornoID > 0) Then
                                delIDs.Add(bk.fkStornoID)
                            Else
                                If (bk.RelationID.Trim.Length = 0) Then
                                    clrow = lvwSel.Rows.Add()
                                    clrow.Add(bk.Date)
                                Else
                                    Dim relID As String = bk.RelationID
                                    ' The prefix marks the leading item of a group; any other
                                    ' non-blank RelationID belongs to a companion and leaves clrow
                                    ' Nothing.
                                    If (bk.RelationID.StartsWith("!=>")) Then
                                        clrow = lvwSel.Rows.Add()
                                        clrow.Add(bk.Date)
                                    Else
                                    End If
                                End If
                            End If
                    End Select
                    If Not clrow Is Nothing Then
                        clrow.Tag = bk
                        clrow.Add(bk.Labelling)
                        citem = Nothing
                        ' Absolute value, so items stored with a negated amount, such as a
                        ' "Fehltour" booking, show as positive.
                        clrow.Add(Math.Abs(bk.Amount))
                        clrow.Add(bk.VATRate)
                        ' Column 4 gets a marker only for bookings tied to a trip.
                        ' lvwSel_QuavitoRowClicked opens the detail dialog from that column.
                        If (bk.AddData.Length > 0) Then
                            ' Parses the item's AddData as trip data; a TripID above 0 means the
                            ' booking names a trip.
                            Dim sbk As New QuavitoBookItemAddDataRelatedTrip(bk.AddData)
                            If (sbk.TripID > 0) Then
                                clrow.Add("mehr...")
                            End If
                        End If
                    End If
                Next 'bk As QuavitoShiftAddBookItem In sht.BookItemCol
            Next 'sht As QuavitoShiftAccountItemExt01 In SelShifts
            row = Nothing
            ' Second pass over the grid: for each collected ID the row whose tagged item has that
            ' IDint32 is taken out. Rows whose Tag does not cast fail quietly inside the inner Try
            ' and are passed over.
            For Each iobj As Integer In delIDs
                row = Nothing
                For Each clrow In lvwSel.Rows
                    Try
                        If (CType(clrow.Tag, QuavitoShiftAddBookItem).IDint32 = iobj) Then
                            row = clrow
                            Exit For
                        End If
                    Catch ex As System.Exception

                    End Try
                Next
                lvwSel.Rows.Remove(row)
            Next
            ' Repaints once after all removals.
            lvwSel.Redraw()
        Catch ex As System.Exception
        Finally
            ' Runs in Finally, so the trace line is written even when building the grid failed.
            _TestData &= "FillSelList: " & cmbZhlg.CanSelect.ToString & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Double click on the date box opens the popup of shift days.
    ''' </summary>
    Private Sub txtDat_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat.DoubleClick
        GetSelectedDate()
    End Sub
    Private Sub txtDat_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat.Leave
    End Sub
    ''' <summary>
    ''' Enter in the date box: a day that belongs to the shifts moves focus on to cmbArt, any other
    ''' date opens the popup of valid days. Both paths set e.Handled, which is passed ByRef, so the
    ''' key goes no further.
    ''' </summary>
    Private Sub txtDat_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles txtDat.QuavitoEnterPressed
        Dim dtFnd As Boolean = False
        ' Entries are midnight values from DateSpan.GetDates, so only a txtDat.Value without time
        ' of day can match.
        For Each dte As Date In _colSearchDates
            If (dte = txtDat.Value) Then
                dtFnd = True
                Exit For
            End If
        Next
        If (Not dtFnd) Then
            e.Handled = True
            GetSelectedDate()
        Else
            e.Handled = True
            cmbArt.Focus()
        End If
    End Sub
    Private Sub txtDat_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat.LostFocus
        _TestData &= "txtdat.LostFocus: " & cmbZhlg.CanSelect.ToString() & vbCrLf
    End Sub

    ''' <summary>
    ''' Handles both the closing and the not-visible event of the popup. A selected row puts its
    ''' date into txtDat, no selection empties the text; the popup is then closed, disposed and
    ''' dropped, and any exception on the way is swallowed.
    ''' </summary>
    Private Sub _frmList_SelClosing(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _frmList.SelClosing, _frmList.SelNotVisible
        Try
            If Not _frmList.ComboList.SelectedRow Is Nothing Then
                ' ListItem(0) holds the Date that GetSelectedDate put into the row.
                txtDat.Value = CDate(_frmList.ComboList.SelectedRow.ListItem(0).Value)
            Else
                txtDat.Text = ""
            End If
            _frmList.Close()
            _frmList.Dispose()
            _frmList = Nothing
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only while nothing is selected in cmbZuord does the delete button follow the combo's enabled
    ''' state.
    ''' </summary>
    Private Sub cmbZuord_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZuord.EnabledChanged
        If (cmbZuord.SelectedIndex < 0) Then
            quavitoBtnDel.Enabled = cmbZuord.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Entering cmbZuord rebuilds it for the current date and kind with Expand True, so a list of
    ''' more than one entry drops down.
    ''' </summary>
    Private Sub cmbZuord_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZuord.Enter
        _TestData &= "cmbZuord.Enter: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        FillSelectedComboData(True)
    End Sub

    ''' <summary>
    ''' Lists in cmbZuord the trips of every shift that covers Datum by calendar day. A trip is
    ''' skipped while its DisplayMode is -1, which SetDataToBookItem and FillMask set on a booked
    ''' trip, or while AddData1 holds text. With Betr above 0 its Price must also not exceed Betr; 0
    ''' or less, as the -1 passed by most callers, drops the price test. Each listed trip gets
    ''' DisplayMode 2 and is stored both as Tag and as the row's first item, which the save handler
    ''' and FillMask read back.
    ''' </summary>
    Private Sub FillZuordFht(ByVal Datum As Date, ByVal Betr As Decimal, ByVal Expand As Boolean)
        Try
            _TestData &= "FillZourdFht1: " & cmbZhlg.CanSelect.ToString() & vbCrLf
            InitLists()
            cmbZuord.Rows.Clear()
            For Each sht As QuavitoShiftAccountItemExt01 In _ShiftList
                ' Dates are compared without time: a shift from 22:00 on one day to 06:00 the next
                ' is listed for either day. VB And and Or evaluate all operands.
                If (sht.StartDate.Date <= Datum.Date And sht.EndDate.Date >= Datum.Date) Or _
                    (sht.StartDate.Date = Datum.Date) Or _
                    (sht.EndDate.Date = Datum.Date) Then
                    For Each fht As QuavitoTripItem In sht.Trips
                        If (fht.DisplayMode > -1) Then
                            If (Betr > 0D) Then
                                If (fht.Price <= Betr And fht.AddData1.Trim.Length = 0) Then
                                    fht.DisplayMode = 2
                                    Dim row = cmbZuord.Rows.Add
                                    row.Tag = fht
                                    row.Add(fht)
                                End If
                            Else
                                If (fht.AddData1.Trim.Length = 0) Then
                                    fht.DisplayMode = 2
                                    Dim row = cmbZuord.Rows.Add
                                    row.Tag = fht
                                    row.Add(fht)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' With several rows the first is preselected and the combo stays selectable, dropping
            ' down only when Expand is set. With one row there is nothing to choose, so that row
            ' is selected and the combo closed and locked; the index goes to -1 first so 0 is set
            ' afresh rather than left as it was.
            If (cmbZuord.Rows.Count > 0) Then
                cmbZuord.SelectedIndex = 0
                If (cmbZuord.Rows.Count > 1) Then
                    cmbZuord.DroppedDown = Expand
                    cmbZuord.ExpandOnFocus = True
                    cmbZuord.Enabled = True
                Else
                    cmbZuord.SelectedIndex = -1
                    cmbZuord.SelectedIndex = 0
                    cmbZuord.DroppedDown = False
                    cmbZuord.ExpandOnFocus = False
                    cmbZuord.Enabled = False
                End If
                Try
                    ' Writes the selected trip's text into the combo; a failing cast or missing
                    ' row is ignored and the text stays as it was.
                    cmbZuord.Text = CType(cmbZuord.SelectedRow.ListItem(0).Value, QuavitoTripItem).ToString
                Catch ex As System.Exception
                End Try
                quavitoBtnSave.Enabled = True
            Else
                ' No matching trips: the combo shows a notice and is disabled, and saving stays
                ' blocked until a later fill finds something.
                cmbZuord.SelectedIndex = -1
                cmbZuord.Text = "keine passenden Daten gefunden"
                cmbZuord.Enabled = False
                quavitoBtnSave.Enabled = False
            End If
        Catch ex As System.Exception
        Finally
            ' Refresh sits in Finally so the combo repaints even when filling threw.
            cmbZuord.Refresh()
        End Try
        _TestData &= "FillZourdFht2: " & cmbZhlg.CanSelect.ToString() & vbCrLf
    End Sub
    ''' <summary>
    ''' Same flow as FillZuordFht, but lists the shifts themselves that cover Datum, with no price
    ''' or AddData1 test and without checking their DisplayMode; each listed shift gets DisplayMode
    ''' 2. Selection, lock and save-button rules after the loop are the same, and errors are
    ''' swallowed without a Refresh.
    ''' </summary>
    Private Sub FillZuordSht(ByVal Datum As Date, ByVal Expand As Boolean)
        _TestData &= "FillZourdSht1: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        Try
            InitLists()
            cmbZuord.Rows.Clear()
            For Each sht As QuavitoShiftAccountItemExt01 In _ShiftList
                If (sht.StartDate.Date <= Datum.Date And sht.EndDate.Date >= Datum.Date) Or _
                    (sht.StartDate.Date = Datum.Date) Or _
                    (sht.EndDate.Date = Datum.Date) Then
                    sht.DisplayMode = 2
                    cmbZuord.InsertItem(sht)
                End If
            Next
            If (cmbZuord.Rows.Count > 0) Then
                cmbZuord.SelectedIndex = 0
                If (cmbZuord.Rows.Count > 1) Then
                    cmbZuord.DroppedDown = Expand
                    cmbZuord.ExpandOnFocus = True
                    cmbZuord.Enabled = True
                Else
                    cmbZuord.SelectedIndex = -1
                    cmbZuord.SelectedIndex = 0
                    cmbZuord.DroppedDown = False
                    cmbZuord.ExpandOnFocus = False
                    cmbZuord.Enabled = False
                End If
                Try
                    cmbZuord.Text = CType(cmbZuord.SelectedRow.ListItem(0).Value, QuavitoShiftAccountItemExt01).ToString
                Catch ex As System.Exception
                End Try
                quavitoBtnSave.Enabled = True
            Else
                cmbZuord.SelectedIndex = -1
                cmbZuord.Text = "keine passenden Daten gefunden"
                cmbZuord.Enabled = False
                quavitoBtnSave.Enabled = False
            End If
        Catch ex As System.Exception
        Finally
        End Try
        _TestData &= "FillZourdSht2: " & cmbZhlg.CanSelect.ToString() & vbCrLf
    End Sub
    ''' <summary>
    ''' Leaving cmbArt refills cmbZuord for the chosen kind; a visible detail panel whose booking
    ''' text is still empty gets the kind's text as its default.
    ''' </summary>
    Private Sub cmbArt_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbArt.Leave
        _TestData &= "cmbArt.leave: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        FillSelectedComboData()
        If (_ucBFHT.Visible And String.IsNullOrEmpty(_ucBFHT.txtBuch.Text)) Then
            _ucBFHT.txtBuch.Text = cmbArt.Text
        End If
        If (_ucPFHT.Visible And String.IsNullOrEmpty(_ucPFHT.txtBuch.Text)) Then
            _ucPFHT.txtBuch.Text = cmbArt.Text
        End If
    End Sub
    ''' <summary>
    ''' Sets the mask up for the chosen kind. Every control in Panel1 that is not a label, text box,
    ''' combo, button or date picker is hidden first; the branch for the kind then makes one detail
    ''' panel visible, fills its booking text and preselects an entry of cmbZhlg. Kind 0 instead
    ''' fixes cmbZhlg on its first entry, "bar", and disables it. Example: kind 4 shows _ucPFHT and
    ''' preselects entry 6, "Zentralenscheck". Finally cmbZuord is refilled.
    ''' </summary>
    Private Sub cmbArt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbArt.SelectedIndexChanged
        Dim ctrl As Control
        _TestData &= "cmbArt.SelIdxChanged: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        Try
            ' Select Case True runs the first Case whose condition is True; the listed control
            ' kinds stay as they are and only Case Else hides.
            For Each ctrl In Panel1.Controls
                Select Case True
                    Case TypeOf ctrl Is Label, TypeOf ctrl Is TextBox, TypeOf ctrl Is ComboBox
                    Case TypeOf ctrl Is ucQuavitoButton, TypeOf ctrl Is DateTimePicker
                    Case TypeOf ctrl Is ccQuavitoCombo, TypeOf ctrl Is ccQuavitoButton
                Case Else
                    ctrl.Visible = False
                End Select
            Next
            _TestData &= "cmbArt.SelIdxChanged1: " & cmbZhlg.CanSelect.ToString() & vbCrLf
            cmbZhlg.Enabled = True
            cmbZhlg.ExpandOnFocus = False
            _TestData &= "cmbArt.SelIdxChanged2: " & cmbZhlg.CanSelect.ToString() & vbCrLf
            Select Case cmbArt.SelectedIndex
                ' The preset indexes refer to cmbZhlg's entry order in InitLists; a missing row
                ' makes the text lookup throw, which the Catch below swallows.
                Case 0 ' Fehlfahrt
                    cmbZhlg.SelectedIndex = 0
                    cmbZhlg.Text = cmbZhlg.SelectedRow.ListItem(0).Value.ToString
                    cmbZhlg.Enabled = False
                    _TestData &= "cmbArt.SelIdxChanged2-0: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 1 ' Botenfahrt laut Taxameter
                    cmbZhlg.SelectedIndex = 0
                    _ucBFHT.Visible = True
                    _ucBFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-1: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 2 ' Botenfahrt ohne Taxameter
                    cmbZhlg.SelectedIndex = 6
                    _ucBFHT.Visible = True
                    _ucBFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-2: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 3 ' Personenfahrt 7% laut Taxameter
                    cmbZhlg.SelectedIndex = 1
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-3: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 4 ' Personenfahrt 7% ohne Taxameter
                    cmbZhlg.SelectedIndex = 6
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-4: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 5 ' Personenfahrt 19% laut Taxameter
                    cmbZhlg.SelectedIndex = 1
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-5: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 6 ' Personenfahrt 19% ohne Taxameter
                    cmbZhlg.SelectedIndex = 1
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-6: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 7 ' Krankenfahrt 7% laut Taxameter
                    cmbZhlg.SelectedIndex = 8
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-7: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 8 ' Krankenfahrt 7% ohne Taxameter
                    cmbZhlg.SelectedIndex = 8
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-8: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 9 ' Krankenfahrt 19% laut Taxameter
                    cmbZhlg.SelectedIndex = 8
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-9: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 10 ' Krankenfahrt 19% ohne Taxameter
                    cmbZhlg.SelectedIndex = 8
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-10: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 11 ' Behindertenfahrt 0%
                    cmbZhlg.SelectedIndex = 0
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-10: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 12 ' Schülerfahrt 0%
                    cmbZhlg.SelectedIndex = 9
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-11: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 13 ' Schülerfahrt 7%
                    cmbZhlg.SelectedIndex = 9
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-12: " & cmbZhlg.CanSelect.ToString() & vbCrLf
                Case 14 ' Schülerfahrt 19%
                    cmbZhlg.SelectedIndex = 9
                    _ucPFHT.Visible = True
                    _ucPFHT.txtBuch.Text = cmbArt.Text
                    _TestData &= "cmbArt.SelIdxChanged2-13: " & cmbZhlg.CanSelect.ToString() & vbCrLf
            End Select
        Catch ex As System.Exception
        End Try
        _TestData &= "cmbArt.SelIdxChanged3: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        ' Runs after the Try, so cmbZuord is refilled even when setting up a branch threw.
        FillSelectedComboData()
        _TestData &= "cmbArt.SelIdxChanged4: " & cmbZhlg.CanSelect.ToString() & vbCrLf
    End Sub
    ''' <summary>
    ''' Refill without dropping the list down, as used on leaving and on changing cmbArt.
    ''' </summary>
    Private Sub FillSelectedComboData()
        _TestData &= "fillSelectedComboData -1: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        FillSelectedComboData(False)
        _TestData &= "fillSelectedComboData -1a: " & cmbZhlg.CanSelect.ToString() & vbCrLf
    End Sub
    ''' <summary>
    ''' Refills cmbZuord for the current kind: the "laut Taxam." kinds 0, 1, 3, 5, 7 and 9 and kind
    ''' 11 list the day's trips, all other kinds list the day's shifts. The date comes from txtDat's
    ''' text; when it does not parse, Datum keeps Date's default value, no shift covers it and the
    ''' combo shows its notice. Kind 0 also locks cmbZhlg on entry 0 and disables the amount, which
    ''' then comes from the trip. An index of -1 matches no Case and leaves cmbZuord as it is.
    ''' </summary>
    Private Sub FillSelectedComboData(ByVal Expand As Boolean)
        _TestData &= "FillSelectedComboData-2a: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        Dim SelKZ As Integer = cmbArt.SelectedIndex
        Dim Datum As Date = Nothing
        Dim Betrag As Decimal = Nothing
        Try
            Datum = Date.Parse(txtDat.Text.Trim).Date
        Catch ex As System.Exception

        End Try
        Try
            Betrag = Decimal.Parse(txtBetr.Text.Trim)
        Catch ex As System.Exception

        End Try
        _TestData &= "FillSelectedComboData-2a2: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        ' Both are enabled before the branch, so leaving kind 0 undoes its lock.
        cmbZhlg.Enabled = True
        txtBetr.Enabled = True
        Select Case SelKZ
            Case 0 ' Fehlfahrt
                FillZuordFht(Datum, -1, Expand)
                cmbZhlg.SelectedIndex = 0
                cmbZhlg.Enabled = False
                txtBetr.Enabled = False
            Case 1 ' Botenfahrt laut Taxameter
                FillZuordFht(Datum, -1, Expand)
            Case 2 ' Botenfahrt ohne Taxameter
                FillZuordSht(Datum, Expand)
            Case 3 ' Personenfahrt 7% laut Taxameter
                FillZuordFht(Datum, -1, Expand)
            Case 4 ' Personenfahrt 7% ohne Taxameter
                FillZuordSht(Datum, Expand)
            Case 5 ' Personenfahrt 19% laut Taxameter
                FillZuordFht(Datum, -1, Expand)
            Case 6 ' Personenfahrt 19% ohne Taxameter
                FillZuordSht(Datum, Expand)
            Case 7 ' Krankenfahrt 7% laut Taxameter
                FillZuordFht(Datum, -1, Expand)
            Case 8 ' Krankenfahrt 7% ohne Taxameter
                FillZuordSht(Datum, Expand)
            Case 9 ' Krankenfahrt 19% laut Taxameter
                FillZuordFht(Datum, -1, Expand)
            Case 10 ' Krankenfahrt 19% ohne Taxameter
                FillZuordSht(Datum, Expand)
            Case 11 ' Behindertenfahrt 0%
                FillZuordFht(Datum, -1, Expand)
            Case 12 ' Schülerfahrt 0%
                FillZuordSht(Datum, Expand)
            Case 13 ' Schülerfahrt 7%
                FillZuordSht(Datum, Expand)
            Case 14 ' Schülerfahrt 19%
                FillZuordSht(Datum, Expand)
        End Select
    End Sub
    ''' <summary>
    ''' For kind 0 the amount comes from the chosen trip: its Price goes into txtBetr as "#,##0.00",
    ''' so 1234.5 shows as 1.234,50 under a German culture. Finally moves focus to cmbZhlg even when
    ''' no trip was selected and the assignment threw.
    ''' </summary>
    Private Sub cmbZuord_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZuord.LostFocus
        _TestData &= "cmbZuord.LostFocus: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        If (cmbArt.SelectedIndex = 0) Then
            Try
                _IsInternal = True
                txtBetr.Text = CType(cmbZuord.SelectedRow.ListItem(0).Value, QuavitoTripItem).Price.ToString("#,##0.00")
            Catch ex As System.Exception
            Finally
                _IsInternal = False
                cmbZhlg.Focus()
            End Try
        End If

    End Sub
    Private Sub cmbZuord_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZuord.Leave
        _TestData &= "cmbZuord.Leave: " & cmbZhlg.CanSelect.ToString() & vbCrLf

    End Sub

    ''' <summary>
    ''' Saves the mask. It refuses a zero amount, finds shift and trip either from cmbZuord or from
    ''' the loaded item's AddData, checks kind-specific rules, takes the loaded item out, then lets
    ''' SetDataToBookItem build the new items and hands each to the shift's BookItemCol before
    ''' rebuilding the grid and clearing the mask. Any exception is shown as an error message.
    ''' </summary>
    Private Sub quavitoBtnSave_QuavitoCtrlEvent(ByVal Sender As System.Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnSave.QuavitoCtrlEvent
        Dim sht As QuavitoShiftAccountItemExt01 = Nothing
        Dim fht As QuavitoTripItem = Nothing
        Dim NewItems As QuavitoShiftAddBookItemCol = Nothing
        Try
            If (txtBetr.Value = 0D) Then
                QuavitoMsgBox.ShowHint(Me, "Buchungen mit einem Betrag ""0,00"" sind nicht zulässig!", _
                                  "Eingabefehler!", ucQuavitoMsg.SymbolMode.quavitoMsgSymbolExclamation)
                txtBetr.Focus()
                Exit Sub
            End If
            ' A row in cmbZuord holds either a trip, whose shift is found through fkIdShift, or a
            ' shift, in which case no trip is set.
            If Not cmbZuord.SelectedRow Is Nothing Then
                Select Case True
                    Case TypeOf cmbZuord.SelectedRow.ListItem(0).Value Is QuavitoTripItem
                        fht = CType(cmbZuord.SelectedRow.ListItem(0).Value, QuavitoTripItem)
                        sht = _ShiftList.FindByID(fht.fkIdShift)
                    Case TypeOf cmbZuord.SelectedRow.ListItem(0).Value Is QuavitoShiftAccountItemExt01
                        sht = CType(cmbZuord.SelectedRow.ListItem(0).Value, QuavitoShiftAccountItemExt01)
                    Case Else
                End Select
            Else
                ' With nothing selected in cmbZuord the loaded item's own AddData decides. The
                ' shift ID comes from the trip line's ShiftID, then the shift line's DbID, then
                ' fkShiftID, the first value above 0 winning; ShiftID 0 and DbID 57 pick shift 57.
                If Not _CrntBookItem Is Nothing Then
                    Dim tripdat As New QuavitoBookItemAddDataRelatedTrip(_CrntBookItem.AddData)
                    Dim shtDat As New QuavitoBookItemAddDataRelatedShift(_CrntBookItem.AddData)
                    Dim intSht As Integer = -1
                    Dim intFht As Integer = -1
                    If Not tripdat Is Nothing Then
                        intFht = tripdat.TripID
                        If (tripdat.ShiftID > 0) Then
                            intSht = tripdat.ShiftID
                        End If
                    End If
                    If Not shtDat Is Nothing Then
                        If (shtDat.DbID > 0 And intSht < 1) Then
                            intSht = shtDat.DbID
                        End If
                    End If
                    If (intSht < 1) Then intSht = _CrntBookItem.fkShiftID
                    For Each xsht As QuavitoShiftAccountItemExt01 In _ShiftList
                        If (xsht.IDint32 = intSht) Then
                            sht = xsht
                            Exit For
                        End If
                    Next

                    ' A trip ID of -1 means the item names no trip. If no shift matched above, sht
                    ' is Nothing here and the outer Catch reports the exception.
                    If (intFht <> -1) Then
                        For Each xfht As QuavitoTripItem In sht.Trips
                            If (xfht.IDint32 = intFht) Then
                                fht = CType(xfht, QuavitoTripItem)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            ' These kinds need a trip; 3 and 7 also refuse cmbZhlg's first entry, "bar", which the
            ' message calls their standard payment.
            Select Case cmbArt.SelectedIndex
                Case 0, 1, 5, 9 ' Bei Fehlfahrt, BFHT, PFHT = 19%, KFHT = 19% muß eine Fahrt ausgesucht werden!
                    If (fht Is Nothing) Then
                        QuavitoMsgBox.ShowHint(Me, "Für diese Buchungsart müssen Sie zuvor eine Fahrt auswählen!", _
                                           "Fehlende Auswahl!", ucQuavitoMsg.SymbolMode.quavitoMsgSymbolExclamation)
                        cmbZuord.Focus()
                        Exit Sub
                    End If
                Case 3, 7   ' Bei PFHT = 7% und KFHT = 7% muß eine Fahrt ausgesucht und darf keine Barzahlung sein!
                    If (fht Is Nothing) Then
                        QuavitoMsgBox.ShowHint(Me, "Für diese Buchungsart müssen Sie zuvor eine Fahrt auswählen!", _
                                           "Fehlende Auswahl!", ucQuavitoMsg.SymbolMode.quavitoMsgSymbolExclamation)
                        cmbZuord.Focus()
                        Exit Sub
                    End If
                    If (cmbZhlg.SelectedIndex = 0) Then
                        Dim Msg As String = "Für diese Buchungsart ist ""Barzahlung"" standard und" & vbCrLf & _
                                                    "und darf daher hier nicht gewählt werden!" & vbCrLf & vbCrLf & _
                                                    "Bitte wählen Sie eine andere Zahlungsart"
                        QuavitoMsgBox.ShowHint(Me, Msg, "Bitte wählen Sie eine andere Zahlungsart", _
                                           ucQuavitoMsg.SymbolMode.quavitoMsgSymbolExclamation)
                        cmbZhlg.Focus()
                        Exit Sub
                    End If
            End Select
            ' The loaded item is taken out before its replacement is built, and a False result
            ' stops the save. DeleteCrntData returns True after its own notice when the item's
            ' shift is missing, so the save then goes on.
            If Not _CrntBookItem Is Nothing Then
                If Not DeleteCrntData() Then
                    QuavitoMsgBox.ShowHint(Me, "Ursprüngliche Daten konnten nicht entfernt werden. Die Bearbeitung wird abgebrochen!", _
                                       "Fehler bei der Datenverarbeitung!", ucQuavitoMsg.SymbolMode.quavitoMsgSymbolCritical)
                    Exit Sub
                End If
            End If
            ' A fresh item becomes the current one; without a shift nothing is built and no
            ' message appears.
            _CrntBookItem = New QuavitoShiftAddBookItem
            If Not sht Is Nothing Then
                If SetDataToBookItem(cmbArt.SelectedIndex, _CrntBookItem, sht, fht, NewItems, _VatItemCol) Then
                    ' Items arrive in SetDataToBookItem's order; each is stamped with the shift's
                    ' ID before TmxItemEdit of that shift's collection takes it.
                    For Each bk As QuavitoShiftAddBookItem In NewItems
                        bk.fkShiftID = sht.IDint32
                        sht.BookItemCol.TmxItemEdit(bk)
                    Next
                    ' Clear also drops the new current item, so the next save starts from an empty
                    ' mask.
                    FillSelList(_ShiftList)
                    Clear()
                Else
                    QuavitoMsgBox.ShowHint(Me, "Bei der Übernahme der Daten tragen Fehler auf!", _
                                       "Eingabeproblem", ucQuavitoMsg.SymbolMode.quavitoMsgSymbolWarning)
                End If
            End If
        Catch ex As Exception
            QuavitoMsgBox.ShowError(Me, , , "[ucZuAb].[quavitoBtnSave_QuavitoCtrlEvent]", ex, ucQuavitoMsg.SymbolMode.quavitoMsgSymbolError)
        End Try

    End Sub
    ''' <summary>
    ''' Takes the loaded item out. The grid rebuild and mask reset sit in Finally, so they run even
    ''' after an error, and their own errors are swallowed.
    ''' </summary>
    Private Sub quavitoBtnDel_QuavitoCtrlEvent(ByVal Sender As System.Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnDel.QuavitoCtrlEvent
        Try
            DeleteCrntData()
        Catch ex As System.Exception
            QuavitoMsgBox.ShowError(Me, "weltenor - Fehlermeldung", "Beim Löschen von Buchungen trat ein unerwarteter Fehler auf:", , _
                                ex, ucQuavitoMsg.SymbolMode.quavitoMsgSymbolError)
        Finally
            Try
                FillSelList(_ShiftList)
                Clear()
            Catch ex2 As System.Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Takes the loaded item and its group out of its shift's bookings and returns False only when
    ''' an exception escapes. The shift is found as in the save handler; when missing, a notice is
    ''' shown and True returned with nothing changed. The trip named in AddData gets DisplayMode 2
    ''' again, so FillZuordFht can offer it. Group members with a negative IDint32 are removed; all
    ''' others stay and get a negated clone whose fkStornoID points back, while the original is
    ''' flagged IsStorno and To_be_deleted.
    ''' </summary>
    Private Function DeleteCrntData() As Boolean
        Dim ret As Boolean = True
        Dim sht As QuavitoShiftAccountItemExt01 = Nothing
        Dim fht As QuavitoTripItem = Nothing
        Dim NewItems As QuavitoShiftAddBookItemCol = Nothing
        Dim intFht As Integer = -1
        Try
            If Not _CrntBookItem Is Nothing Then
                Dim tripdat As New QuavitoBookItemAddDataRelatedTrip(_CrntBookItem.AddData)
                Dim shtDat As New QuavitoBookItemAddDataRelatedShift(_CrntBookItem.AddData)
                Dim intSht As Integer = -1
                If Not tripdat Is Nothing Then
                    intFht = tripdat.TripID
                    If (tripdat.ShiftID > 0) Then
                        intSht = tripdat.ShiftID
                    End If
                End If
                If Not shtDat Is Nothing Then
                    If (shtDat.DbID > 0 And intSht < 1) Then
                        intSht = shtDat.DbID
                    End If
                End If
                If (intSht < 1) Then intSht = _CrntBookItem.fkShiftID

                For Each xsht As QuavitoShiftAccountItemExt01 In _ShiftList
                    If (xsht.IDint32 = intSht) Then
                        sht = xsht
                        Exit For
                    End If
                Next
                If (sht Is Nothing) Then
                    QuavitoMsgBox.ShowHint(Me, "Die zugehörige Schicht wurde nicht gefunden!" & vbCrLf & "Die Daten werden nicht entfernt", _
                                       "weltenor - Meldung", ucQuavitoMsg.SymbolMode.quavitoMsgSymbolCritical)
                    Return ret
                End If
                If (intFht <> -1) Then
                    For Each xfht As QuavitoTripItem In sht.Trips
                        If (xfht.IDint32 = intFht) Then
                            fht = CType(xfht, QuavitoTripItem)
                            fht.DisplayMode = 2
                            Exit For
                        End If
                    Next
                End If

                ' The group: for a "!=>" item, the item itself plus every item of the shift whose
                ' RelationID is the bare GUID; for any other item only the item.
                Dim TmpBkItm As QuavitoShiftAddBookItem = _CrntBookItem
                Dim itmRelID As String = String.Empty
                Dim delColl As New Collection
                If (TmpBkItm.RelationID.StartsWith("!=>")) Then
                    ' Strips the prefix: "!=>ab12" yields "ab12".
                    itmRelID = TmpBkItm.RelationID.Substring("!=>".Length, TmpBkItm.RelationID.Length - "!=>".Length)
                    delColl.Add(TmpBkItm)
                End If
                If (itmRelID.Length > 0) Then
                    For Each bk As QuavitoShiftAddBookItem In sht.BookItemCol
                        If (bk.RelationID = itmRelID) Then
                            delColl.Add(bk)
                        End If
                    Next
                Else
                    delColl.Add(TmpBkItm)
                End If
                ' Each member is looked up in the collection by its ID, so the held instance is
                ' the one removed. The EndsWith test passes for every member, since both bare and
                ' prefixed GUID end with the GUID and every text ends with an empty one.
                If (TmpBkItm.IDint32 < 0) Then
                    For Each bk As QuavitoShiftAddBookItem In delColl
                        If (bk.RelationID.EndsWith(itmRelID)) Then
                            Try

                                Dim sbk As QuavitoShiftAddBookItem = sht.BookItemCol.GetItemByBookItemIdx(bk.IDint32)
                                If Not sbk Is Nothing Then
                                    sht.BookItemCol.Remove(sbk)
                                End If
                            Catch ex As System.Exception

                            End Try
                        End If
                    Next
                Else
                    ' Reversal. Example: a leading item with ID 15 and 30.00 and a companion with
                    ' ID 16 get clones with fkStornoID 15 and 16, amounts negated, each under a
                    ' new temporary index; FillSelList then hides both clones and drops row 15.
                    Dim cbk As QuavitoShiftAddBookItem = Nothing
                    For Each sbk As QuavitoShiftAddBookItem In delColl
                        If (sbk.RelationID.EndsWith(itmRelID)) Then
                            Try
                                cbk = sbk.MyClone()

                                cbk.IDint32 = sht.BookItemCol.GetNewTempIndex
                                cbk.fkStornoID = sbk.IDint32
                                cbk.RowAction = QuavitoRowAction.New_Data
                                cbk.Amount = cbk.Amount * -1
                                sht.BookItemCol.Add(cbk)
                                ' The member from delColl may not be the instance held by the
                                ' collection; the flags are copied onto the held one when found,
                                ' otherwise the member is added with them.
                                Dim ebk As QuavitoShiftAddBookItem = sht.BookItemCol.GetItemByBookItemIdx(sbk.IDint32)
                                sbk.IsStorno = True
                                sbk.RowAction = QuavitoRowAction.To_be_deleted
                                If (ebk Is Nothing) Then
                                    sht.BookItemCol.Add(sbk)
                                Else
                                    ebk.IsStorno = sbk.IsStorno
                                    ebk.RowAction = sbk.RowAction
                                End If
                            Catch ex As System.Exception
                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As System.Exception
            ret = False
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Resets the mask to an empty new booking: text boxes placed directly on this control and both
    ''' detail panels are emptied, combos unlocked, cmbZhlg put on its first entry, cmbZuord
    ''' emptied, amount 0, focus to the date, delete off, save on and no current item. The first
    ''' exception silently stops the remaining steps.
    ''' </summary>
    Private Sub Clear()
        Try
            For Each ctrl As Control In Me.Controls
                If (TypeOf ctrl Is TextBox) Then CType(ctrl, TextBox).Clear()
            Next
            _ucBFHT.Clear()
            _ucPFHT.Clear()
            cmbArt.Enabled = True
            cmbZuord.Enabled = True
            cmbZhlg.Enabled = True
            cmbZhlg.SelectedIndex = 0
            cmbZuord.Rows.Clear()
            cmbZuord.Text = String.Empty
            txtBetr.Value = 0
            txtDat.Focus()
            quavitoBtnDel.Enabled = False
            quavitoBtnSave.Enabled = True
            _CrntBookItem = Nothing
        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the items of one booking of kind ItemSel on Sht into a new ResultColl, in the order
    ''' counter item, main item BkItm, payment item; returns False when no VAT entry exists for the
    ''' shift's start or anything throws. All items of one booking share a new GUID: the main item
    ''' carries it behind "!=&gt;" when companions follow, they carry it bare. Besides ItemSel the
    ''' code also reads cmbArt, cmbZhlg, txtBetr and the visible detail panel directly.
    ''' </summary>
    Private Function SetDataToBookItem(ByVal ItemSel As Integer, ByRef BkItm As QuavitoShiftAddBookItem, ByRef Sht As QuavitoShiftAccountItemExt01, _
                                       ByRef Trip As QuavitoTripItem, ByRef ResultColl As QuavitoShiftAddBookItemCol, _
                                       ByVal VATs As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) As Boolean
        Dim Res As Boolean = True
        Try
            Dim VatR As Weltenor.Common.DataAcc.DataTransportClasses.Misc.QuavitoVatDataItem
            ' Rates are taken for the day the shift starts, not for the date in txtDat.
            VatR = VATs.GetVatItemForDate(Sht.StartDate)
            If (VatR Is Nothing) Then
                Res = False
                Exit Function
            End If
            Dim strRelID As String = Guid.NewGuid.ToString
            Dim BkItmBar As QuavitoShiftAddBookItem
            BkItmBar = Nothing
            Dim BkItmTrans As New QuavitoShiftAddBookItem
            Dim AddStorno As Boolean = False
            Dim BuchTxt As String = String.Empty
            Dim BfT As String = String.Empty
            ' Holds for every cmbArt index, including -1 for no selection; only an ItemSel of -2
            ' or less goes straight to the bare Add at the end.
            If (ItemSel > -2) Then
                BkItm.Date = Sht.StartDate
                ' AddData names the shift, or the trip and then the shift on separate lines; a
                ' booked trip gets DisplayMode -1, so FillZuordFht no longer offers it.
                If (Trip Is Nothing) Then
                    BkItm.AddData = New QuavitoBookItemAddDataRelatedShift(Sht).ToDataLine(True)
                Else
                    BkItm.AddData = (New QuavitoBookItemAddDataRelatedTrip(Trip, Sht)).ToDataLine(True) _
                                    & vbCrLf & _
                                    (New QuavitoBookItemAddDataRelatedShift(Sht)).ToDataLine(True)
                    Trip.DisplayMode = -1
                End If
                BkItm.AddDataFmt = "Mixed"
                ' The visible detail panel supplies the booking text and appends its own data
                ' line; with neither visible BuchTxt stays empty and the default texts below
                ' apply.
                If (_ucBFHT.Visible) Then
                    BuchTxt = _ucBFHT.txtBuch.Text
                    BfT = _ucBFHT.QuavitoGetData()
                    BkItm.AddData &= vbCrLf & _ucBFHT.QuavitoGetData()
                ElseIf (_ucPFHT.Visible) Then
                    BuchTxt = _ucPFHT.txtBuch.Text()
                    BfT = _ucPFHT.QuavitoGetData
                    BkItm.AddData &= vbCrLf & _ucPFHT.QuavitoGetData()
                End If
                ' Kind 0 takes the trip's price; all others parse txtBetr's text with the current
                ' culture, a failure ending in the Catch with False.
                If (cmbArt.SelectedIndex <> 0) Then
                    BkItm.Amount = Decimal.Parse(txtBetr.Text)
                Else
                    BkItm.Amount = Trip.Price
                End If
                ' Payment item prepared for every kind but added only when a branch sets
                ' AddStorno; it carries the main amount and the bare GUID, and takes the main
                ' item's VAT index and rate at the end.
                With BkItmTrans
                    .RelationID = strRelID
                    .Date = Sht.StartDate
                    .Amount = BkItm.Amount
                    .fkDataTypeID = 1300
                    .BasePrice = .Amount
                    .Quantity = 1
                    .Multiplier = -1
                End With
            End If
            Select Case ItemSel
                ' "Fehltour": one item with the negated amount, and AddData is replaced by the
                ' trip line alone. A missing Trip already throws at the price lookup above.
                Case 0 ' Fehlfahrt
                    With BkItm
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .Amount = .Amount * -1
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Ausbuchung Fehlfahrt"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        .AddData = (New QuavitoBookItemAddDataRelatedTrip(Trip, Sht)).ToDataLine(True)
                    End With
                ' Counter pattern shared with kinds 5 and 9: a counter item with the negated
                ' amount under VAT index 2 and the bare GUID, while the main item takes index 1
                ' and the prefixed GUID. Example: 30.00 gives a counter item of -30.00 and a main
                ' item of 30.00, plus a payment item of 30.00 when cmbZhlg is not on its first
                ' entry.
                Case 1 ' Botenfahrt laut Taxameter
                    BkItmBar = New QuavitoShiftAddBookItem
                    With BkItmBar
                        .Date = Sht.StartDate
                        .Amount = BkItm.Amount * -1
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Abzug für """ & _ucBFHT.txtBuch.Text & """"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        .RelationID = strRelID
                    End With
                    With BkItm
                        .fkDataTypeID = 1111
                        .VatIDX = 1
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        .Labelling = _ucBFHT.txtBuch.Text
                        .Multiplier = 1
                        .RelationID = "!=>" & strRelID
                    End With
                    ' Any cmbZhlg entry but the first adds the payment item; its placeholder is
                    ' filled in at the end.
                    If (cmbZhlg.SelectedIndex <> 0) Then
                        BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Botenfahrt (" & BkItm.Amount.ToString("#,##0.00") & ")"
                        AddStorno = True
                    End If
                ' Kinds without a counter item get the prefixed GUID only when a payment item
                ' follows; otherwise the main item keeps the RelationID it was created with and
                ' FillSelList shows it only if that is blank.
                Case 2 ' Botenfahrt ohne Taxameter
                    With BkItm
                        .fkDataTypeID = 1111
                        .VatIDX = 1
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = _ucBFHT.txtBuch.Text
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        If (cmbZhlg.SelectedIndex <> 0) Then
                            BkItm.RelationID = "!=>" & strRelID
                            BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Botenfahrt (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            AddStorno = True
                        End If
                    End With
                ' Kinds 3 and 7 set Multiplier -1 on the main item and never add a payment item;
                ' the save handler already refuses cmbZhlg's first entry for them.
                Case 3 ' Personenfahrt 7% laut Taxameter
                    With BkItm
                        .fkDataTypeID = 1300
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Ausbuchung Personenfahrt " & BkItm.VATRate.ToString("#0.0") & " % (" & cmbArt.Text & ")"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = -1
                    End With
                Case 4 ' Personenfahrt 7% ohne Taxameter
                    With BkItm
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Personenfahrt ohne Taxameter, weniger 50 km"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        If (cmbZhlg.SelectedIndex <> 0) Then
                            BkItm.RelationID = "!=>" & strRelID
                            BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Personenf. ohne Taxam. (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            AddStorno = True
                        End If
                    End With
                ' Same counter pattern as kind 1; here the counter's text always states its rate
                ' and the main amount, and BuchTxt does not replace it.
                Case 5 ' Personenfahrt 19% laut Taxameter
                    BkItmBar = New QuavitoShiftAddBookItem
                    With BkItmBar
                        .Date = Sht.StartDate
                        .Amount = BkItm.Amount * -1
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        .Labelling = "Abzug für Personenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                        .Multiplier = 1
                        .RelationID = strRelID
                    End With
                    With BkItm
                        .fkDataTypeID = 1101
                        .VatIDX = 1
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Personenfahrt weiter als 50 km mit Taxameter"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        .RelationID = "!=>" & strRelID
                    End With
                    If (cmbZhlg.SelectedIndex <> 0) Then
                        BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Personenfahrt (" & BkItm.Amount.ToString("#,##0.00") & ")"
                        AddStorno = True
                    End If
                Case 6 ' Personenfahrt 19% ohne Taxameter
                    With BkItm
                        .fkDataTypeID = 1101
                        .VatIDX = 1
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Personenfahrt weiter als 50 km ohne Taxameter"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        If (cmbZhlg.SelectedIndex <> 0) Then
                            BkItm.RelationID = "!=>" & strRelID
                            BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Personenfahrt ohne Taxameter"
                            AddStorno = True
                        End If
                    End With
                Case 7 ' Krankenfahrt 7% laut Taxameter
                    With BkItm
                        .fkDataTypeID = 1303
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Ausbuchung Krankenfahrt " & BkItm.VATRate.ToString("#0.0") & " % (" & cmbArt.Text & ")"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = -1
                    End With
                ' Kinds 8 and 10 share one data type; cmbArt's index picks the VAT index and the
                ' default text.
                Case 8, 10 ' Krankenfahrt 7% und 19% ohne Taxameter
                    With BkItm
                        .fkDataTypeID = 1112
                        If (cmbArt.SelectedIndex = 8) Then
                            .VatIDX = 2
                        Else
                            .VatIDX = 1
                        End If
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            If (cmbArt.SelectedIndex = 8) Then
                                .Labelling = "Krankenfahrt ohne Taxameter, kürzer 50 km"
                            Else
                                .Labelling = "Krankenfahrt ohne Taxameter, weiter als 50 km"
                            End If
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        If (cmbZhlg.SelectedIndex <> 0) Then
                            BkItm.RelationID = "!=>" & strRelID
                            BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Krankenf. ohne Taxam. (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            AddStorno = True
                        End If
                    End With
                ' Same counter pattern as kind 1, with the main item's text always taken from
                ' _ucPFHT.
                Case 9 ' Krankenfahrt 19% laut Taxameter
                    BkItmBar = New QuavitoShiftAddBookItem
                    With BkItmBar
                        .Date = Sht.StartDate
                        .Amount = BkItm.Amount * -1
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Abzug für Krankenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        .RelationID = strRelID
                    End With
                    With BkItm
                        .fkDataTypeID = 1112
                        .VatIDX = 1
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        .Labelling = _ucPFHT.txtBuch.Text
                        .Multiplier = 1
                        .RelationID = "!=>" & strRelID
                    End With
                    If (cmbZhlg.SelectedIndex <> 0) Then
                        BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Krankenfahrt (" & BkItm.Amount.ToString("#,##0.00") & ")"
                        AddStorno = True
                    End If
                Case 11 ' Behindertenfahrt 0 %
                    With BkItm
                        .fkDataTypeID = 1104
                        .VatIDX = 4
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Behindertenfahrt ohne USt."
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        If (cmbZhlg.SelectedIndex <> 0) Then
                            BkItm.RelationID = "!=>" & strRelID
                            BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Behindertenfahrt ohne USt."
                            AddStorno = True
                        End If
                    End With
                ' cmbArt's index minus 12 gives 0, 1 or 2 for the three school kinds, each with
                ' its own data type and VAT index.
                Case 12, 13, 14 ' Schülerfahrt 0 %, 7 % und 19 %
                    With BkItm
                        Select Case cmbArt.SelectedIndex - 12
                            Case 0 ' Angabe gem. §12 Abs. 2 Nr. 8 lit. a UStG: 0 %
                                .fkDataTypeID = 1114
                                .VatIDX = 4
                            Case 1 ' Angabe gem. §12 Abs. 2 Nr. 8 lit. a UStG: 7 %
                                .fkDataTypeID = 1102
                                .VatIDX = 2
                            Case 2
                                .fkDataTypeID = 1101
                                .VatIDX = 1
                        End Select
                        .VATRate = VatR.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If (BuchTxt.Length = 0) Then
                            .Labelling = "Schülerfahrt (MwSt. " & .VATRate.ToString("#0.0") & ")"
                        Else
                            .Labelling = BuchTxt
                        End If
                        .Multiplier = 1
                        If (cmbZhlg.SelectedIndex <> 0) Then
                            BkItm.RelationID = "!=>" & strRelID
                            BkItmTrans.Labelling = "Abzug unbare Zahlung (%%Zahlart%%) zur Schülerfahrt (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            AddStorno = True
                        End If
                    End With


            End Select

            ' ResultColl is replaced on every call, so the caller never receives items from an
            ' earlier booking.
            ResultColl = New QuavitoShiftAddBookItemCol(QuavitoShiftAddBookItemCol.TmxBookItemColMode.QuavitoCci_SBC_Trips)
            If (ItemSel > -2) Then
                If Not BkItmBar Is Nothing Then
                    With BkItmBar
                        ' VAT contained in a gross amount: Amount − Amount / (100 + rate) × 100,
                        ' rounded to two places with Math.Round's default to-even rule. Example:
                        ' 107.00 at 7 gives 7.00, 30.00 at 19 gives 4.79, and a negative amount
                        ' gives a negative VAT.
                        .VAT = Math.Round(.Amount - ((.Amount / (100D + .VATRate)) * 100D), 2)
                    End With
                    ResultColl.Add(BkItmBar)
                End If
                With BkItm
                    .VAT = Math.Round(.Amount - ((.Amount / (100D + .VATRate)) * 100D), 2)
                End With
                ResultColl.Add(BkItm)
                If AddStorno Then
                    With BkItmTrans
                        .VatIDX = BkItm.VatIDX
                        .VATRate = BkItm.VATRate
                        ' With the main item's rate and the same amount, the payment item's VAT
                        ' equals the main item's; the placeholder becomes the chosen cmbZhlg text,
                        ' such as "EC-Karte".
                        .VAT = Math.Round(.Amount - ((.Amount / (100D + .VATRate)) * 100D), 2)
                        .Labelling = .Labelling.Replace("%%Zahlart%%", cmbZhlg.Text)
                    End With
                    ResultColl.Add(BkItmTrans)
                End If
            Else
                ResultColl.Add(BkItm)
            End If
        Catch ex As System.Exception
            Res = False
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Puts stored booking details back into the mask. Setting cmbArt's index first lets
    ''' cmbArt_SelectedIndexChanged show the matching detail panel before the visibility checks.
    ''' With AddDataClass Nothing and a panel visible, the field reads throw and the result is
    ''' False; otherwise True.
    ''' </summary>
    Private Function FillAdditionalData(ByVal AddDataClass As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData) As Boolean
        Dim Ok As Boolean = False
        Try
            If Not AddDataClass Is Nothing Then
                cmbArt.SelectedIndex = AddDataClass.ArtIDx
            End If
            If (_ucBFHT.Visible) Then
                With _ucBFHT
                    .txtBrf.Text = AddDataClass.BRFNr
                    .txtKst.Text = AddDataClass.Kostenstelle
                    .txtStart.Text = AddDataClass.FahrtBeginn
                    .txtZiel.Text = AddDataClass.FahrtZiel
                End With
            End If
            If (_ucPFHT.Visible) Then
                With _ucPFHT
                    .txtAbl.Text = AddDataClass.Kartenablauf
                    .txtBrf.Text = AddDataClass.BRFNr
                    .txtGast.Text = AddDataClass.NameFahrGast
                    .txtKnr.Text = AddDataClass.Kartennummer
                    .txtKst.Text = AddDataClass.Kostenstelle
                    .txtStart.Text = AddDataClass.FahrtBeginn
                    ' Wartezeit is read as seconds: 150 becomes 00:02:30.
                    .txtWarte.Value = New System.TimeSpan(0, 0, AddDataClass.Wartezeit)
                    .txtZiel.Text = AddDataClass.FahrtZiel
                End With
            End If
            Ok = True
        Catch ex As System.Exception

        End Try
        Return Ok

    End Function
    ''' <summary>
    ''' Column 1 takes all width the other four leave: a data area 1000 wide minus 150, 100, 110 and
    ''' 150 leaves 490. The flag keeps the width change and Redraw from running this handler again;
    ''' an exception outside that inner block is shown as an error.
    ''' </summary>
    Private Sub lvwSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.Resize
        Try
            If Not _IsInternal Then
                Try
                    _IsInternal = True
                    Dim hdrs As QuavitoCcListColumns = lvwSel.Headers
                    hdrs.Item(1).ColumnWidth = lvwSel.DataRectangle.Width - hdrs.Item(0).ColumnWidth - hdrs.Item(2).ColumnWidth _
                                    - hdrs.Item(3).ColumnWidth - hdrs.Item(4).ColumnWidth
                    lvwSel.Redraw()
                Catch ex As System.Exception
                Finally
                    _IsInternal = False
                End Try
            End If
        Catch ex As System.Exception
            QuavitoMsgBox.ShowError(Me, "Fehler bei der Verarbeitung!", , "[ucZuAb].[lvwSel_Resize]", ex, ucQuavitoMsg.SymbolMode.quavitoMsgSymbolError)
        End Try
    End Sub
    ''' <summary>
    ''' Selecting a grid row makes its book item the current one and loads it into the mask; a
    ''' failure while loading drops the current item.
    ''' </summary>
    Private Sub lvwSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoMarkingChanged
        Try
            Dim Row As QuavitoCcListRow = lvwSel.SelectedRow
            If Not Row Is Nothing Then
                If TypeOf (Row.Tag) Is QuavitoShiftAddBookItem Then
                    Try
                        _CrntBookItem = CType(Row.Tag, QuavitoShiftAddBookItem)
                        FillMask()
                    Catch ex As System.Exception
                        _CrntBookItem = Nothing
                    End Try
                End If
            End If
        Catch ex As System.Exception
            QuavitoMsgBox.ShowError(Me, "Fehler bei der Verarbeitung!", , "[ucZuAb].[lvwSel_QuavitoMarkingChanged]", ex, ucQuavitoMsg.SymbolMode.quavitoMsgSymbolError)
        End Try
    End Sub
    ''' <summary>
    ''' A click loads the row as a marking change does; a click in column 4 of a row with a marker
    ''' also opens the item's AddData in a modal frmBkAddInfo, disposed once closed.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowClicked
        Dim Row As QuavitoCcListRow = Nothing
        Try
            Row = lvwSel.SelectedRow
            If Not Row Is Nothing Then
                If TypeOf (Row.Tag) Is QuavitoShiftAddBookItem Then
                    Try
                        _CrntBookItem = CType(Row.Tag, QuavitoShiftAddBookItem)
                        FillMask()
                    Catch ex As System.Exception
                        _CrntBookItem = Nothing
                    End Try
                End If
                If e.Column.ColumnIDX = 4 Then
                    Dim litm As QuavitoCcListItem = Row.ListItem(4)
                    If Not litm Is Nothing Then
                        If TypeOf (Row.Tag) Is QuavitoShiftAddBookItem Then
                            Dim BkInfoForm As New frmBkAddInfo
                            BkInfoForm.SetData(CType(Row.Tag, QuavitoShiftAddBookItem).AddData)
                            BkInfoForm.ShowDialog(Me)
                            BkInfoForm.Dispose()
                            BkInfoForm = Nothing
                        End If
                    End If
                End If
            End If
        Catch ex As System.Exception
            QuavitoMsgBox.ShowError(Me, "Fehler bei der Verarbeitung!", , "[ucZuAb].[lvwSel_QuavitoRowClicked]", ex, ucQuavitoMsg.SymbolMode.quavitoMsgSymbolError)
        End Try
    End Sub
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
    End Sub
    ''' <summary>
    ''' Shows the shift days in a small list under the date box, or above it when it would pass the
    ''' bottom of the working area of the box's screen. The list is not modal, and the chosen date is
    ''' applied in _frmList_SelClosing.
    ''' </summary>
    Private Function GetSelectedDate() As Date
        ' A new popup on every call; assigning the WithEvents field moves its handlers to the new
        ' instance.
        _frmList = New frmList
        Dim cItm As QuavitoCcListItem = Nothing
        Dim Row As QuavitoCcListRow = Nothing
        Try
            ' Five rows visible, each as high as the date box, with the popup 70 pixels wider than
            ' the box.
            _frmList.ShownListItems = 5
            _frmList.ComboList.ItemHeight = txtDat.Height
            _frmList.Width = txtDat.Width + 70
            _frmList.StartPosition = FormStartPosition.Manual
            Row = Nothing
            cItm = Nothing
            With _frmList.ComboList
                ' A new frmList has no columns, so the single date column, without header line, is
                ' added here.
                If .Headers.Count < 1 Then
                    Dim newColumn As New Weltenor.Common.Gui.QuavitoCcListColumn
                    With newColumn
                        .ColumnWidth = txtDat.Width * 3
                        .ColumnName = "Datum"
                        .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_date
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "dd/MM/yyyy"
                        .ColumnChecked = False
                    End With
                    .Headers.Add(newColumn)
                    .UseHeader = False
                End If
                With .Rows
                    .Clear()
                    Dim sdate As Date
                    ' One row per shift day in collection order, the first preselected.
                    For Each sdate In _colSearchDates
                        Row = .Add
                        Row.Add(sdate)
                    Next
                    If (.Count > 0) Then
                        .SelectedIndex = 0
                    End If
                End With
            End With
            Dim offset As Integer
            offset = _frmList.ComboList.Rows.Count
            Dim txtRect As Rectangle = txtDat.ClientRectangle
            txtRect = txtDat.RectangleToScreen(txtRect)
            ' Example: a box ending at 1000 with a popup 120 high and a working area ending at
            ' 1080 gives 1120 > 1080, so the popup opens above the box; with the area ending at
            ' 1200 it opens below.
            If txtRect.Bottom + _frmList.Height > Screen.FromControl(txtDat).WorkingArea.Bottom Then
                _frmList.Location = New Point(txtRect.Left, txtRect.Top - _frmList.Height)
            Else
                _frmList.Location = New Point(txtRect.Left, txtRect.Bottom)
            End If
            ' Shown non-modal with this control as owner; the method returns at once and the
            ' choice arrives through _frmList_SelClosing.
            _frmList.Show(Me)
            _frmList.Focus()

        Catch ex As System.Exception
        End Try
    End Function

    ''' <summary>
    ''' cmbZhlg opens its list as soon as it gets focus and closes it on leaving.
    ''' </summary>
    Private Sub cmbZhlg_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZhlg.Enter
        _TestData &= "cmbZhlg.Enter: " & cmbZhlg.CanSelect.ToString() & vbCrLf
        cmbZhlg.DroppedDown = True
    End Sub
    Private Sub cmbZhlg_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZhlg.Leave
        cmbZhlg.DroppedDown = False
    End Sub


    ''' <summary>
    ''' Loads _CrntBookItem into the mask and does nothing without one. Date and amount come first;
    ''' the AddData lines are then parsed into special book data, shift data and trip data. With
    ''' book data, kind and cmbZhlg entry are restored, cmbZuord shows the booked trip or shift, and
    ''' the detail panel gets its fields and the item's text; without it, kind and entry fall back
    ''' to the first. Delete and save are enabled either way.
    ''' </summary>
    Private Sub FillMask()
        If _CrntBookItem Is Nothing Then
            Exit Sub
        End If
        txtDat.Value = _CrntBookItem.Date
        ' The stored amount is signed, so a "Fehltour" item shows negative.
        txtBetr.Value = _CrntBookItem.Amount
        cmbZuord.Enabled = True
        cmbArt.Enabled = True
        cmbZhlg.Enabled = True
        Dim addDataBook As QuavitoSpecialBookData = Nothing
        Dim addDatashift As QuavitoBookItemAddDataRelatedShift = Nothing
        Dim addDatatrip As QuavitoBookItemAddDataRelatedTrip = Nothing
        addDataBook = GetAddBkData(_CrntBookItem.AddData)
        addDatashift = GetAddShiftData(_CrntBookItem.AddData)
        addDatatrip = GetAddTripData(_CrntBookItem.AddData)
        If Not addDataBook Is Nothing Then
            cmbArt.SelectedIndex = addDataBook.ArtIDx
            cmbZhlg.SelectedIndex = addDataBook.ZahlartID
            Dim lshtID As Integer = -1
            Dim lftID As Integer = -1
            ' The shift line's DbID is preferred over the trip line's ShiftID; the trip ID comes
            ' from the trip line either way.
            If Not addDatashift Is Nothing Then
                lshtID = addDatashift.DbID
                If Not addDatatrip Is Nothing Then
                    lftID = addDatatrip.TripID
                End If
            ElseIf Not addDatatrip Is Nothing Then
                lshtID = addDatatrip.ShiftID
                lftID = addDatatrip.TripID
            End If
            ' The booked trip is held at DisplayMode -1 while FillZuordFht runs, so it is not
            ' offered as a row; its text goes into the combo under DisplayMode 2 and the mode is
            ' set back to -1.
            If (lftID > 0) Then
                For Each ESht As QuavitoShiftAccountItemExt01 In _ShiftList
                    If (ESht.IDint32 = lshtID) Then
                        Dim BookedTrip As QuavitoTripItem = Nothing
                        For Each fht As QuavitoTripItem In ESht.Trips
                            If (fht.IDint32 = lftID) Then
                                fht.DisplayMode = -1
                                BookedTrip = fht
                                Exit For
                            End If
                        Next
                        FillZuordFht(_CrntBookItem.Date, -1, False)
                        If Not BookedTrip Is Nothing Then
                            BookedTrip.DisplayMode = 2
                            cmbZuord.Text = BookedTrip.ToString()
                            BookedTrip.DisplayMode = -1
                        End If
                        Exit For
                    End If
                Next
            ElseIf (lshtID > 0) Then
                ' Without a trip, the day's shifts are listed and the row whose shift has the
                ' stored ID is selected; rows that do not cast to a shift are passed over.
                FillZuordSht(_CrntBookItem.Date, False)
                Dim ipIdx As Integer = 0
                For ipIdx = 0 To cmbZuord.Rows.Count - 1
                    If (Not cmbZuord.Rows.Item(ipIdx).ListItem(0).Value Is Nothing) Then
                        Try
                            If CType(cmbZuord.Rows.Item(ipIdx).ListItem(0).Value, QuavitoShiftAccountItemExt01).IDint32 = lshtID Then
                                cmbZuord.SelectedIndex = ipIdx
                                Exit For
                            End If
                        Catch ex As System.Exception
                        End Try
                    End If
                Next ipIdx
            End If

            ' Sets cmbArt's index again and copies the stored panel fields; the item's own
            ' Labelling then overrides the panel's booking text.
            FillAdditionalData(addDataBook)
            If (_ucBFHT.Visible) Then
                _ucBFHT.txtBuch.Text = _CrntBookItem.Labelling
            End If
            If (_ucPFHT.Visible) Then
                _ucPFHT.txtBuch.Text = _CrntBookItem.Labelling
            End If
        Else
            cmbArt.SelectedIndex = 0
            cmbZhlg.SelectedIndex = 0
        End If
        quavitoBtnDel.Enabled = True
        quavitoBtnSave.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the special book data of the last AddData line that starts, ignoring case and
    ''' leading blanks, with the type's prefix; Nothing when no line matches or Data is Nothing,
    ''' since StringReader throws on Nothing.
    ''' </summary>
    Private Function GetAddBkData(ByVal Data As String) As QuavitoSpecialBookData
        Try
            Dim TagName As String = QuavitoSpecialBookData.TypePrefix
            Dim res As QuavitoSpecialBookData = Nothing
            Dim sr As New System.IO.StringReader(Data)
            Dim txt As String = Nothing
            Do
                txt = sr.ReadLine()
                If Not String.IsNullOrEmpty(txt) Then
                    If txt.Trim.ToLower.StartsWith(TagName.ToLower) Then
                        res = New QuavitoSpecialBookData(txt)
                    End If
                End If
            Loop Until txt Is Nothing
            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same scan as GetAddBkData, for the trip line.
    ''' </summary>
    Private Function GetAddTripData(ByVal Data As String) As QuavitoBookItemAddDataRelatedTrip
        Try
            Dim TagName As String = QuavitoBookItemAddDataRelatedTrip.TypePrefix
            Dim res As QuavitoBookItemAddDataRelatedTrip = Nothing
            Dim sr As New System.IO.StringReader(Data)
            Dim txt As String = Nothing
            Do
                txt = sr.ReadLine()
                If Not String.IsNullOrEmpty(txt) Then
                    If txt.Trim.ToLower.StartsWith(TagName.ToLower) Then
                        res = New QuavitoBookItemAddDataRelatedTrip(txt)
                    End If
                End If
            Loop Until txt Is Nothing
            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same scan as GetAddBkData, for the shift line.
    ''' </summary>
    Private Function GetAddShiftData(ByVal Data As String) As QuavitoBookItemAddDataRelatedShift
        Try
            Dim TagName As String = QuavitoBookItemAddDataRelatedShift.TypePrefix
            Dim res As QuavitoBookItemAddDataRelatedShift = Nothing
            Dim sr As New System.IO.StringReader(Data)
            Dim txt As String = Nothing
            Do
                txt = sr.ReadLine()
                If Not String.IsNullOrEmpty(txt) Then
                    If txt.Trim.ToLower.StartsWith(TagName.ToLower) Then
                        res = New QuavitoBookItemAddDataRelatedShift(txt)
                    End If
                End If
            Loop Until txt Is Nothing
            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pair of dates spanning one shift.
    ''' </summary>
    Private Structure DateSpan
        Dim Start As Date
        Dim [End] As Date

        ''' <summary>
        ''' Both ends in "dd/MM/yy" form joined by " bis ".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Start.ToString("dd/MM/yy") & " bis " & Me.End.ToString("dd/MM/yy")
        End Function
        ''' <summary>
        ''' Swaps reversed bounds first, then tests inclusively with full date and time.
        ''' </summary>
        Public Function DateIsIn(ByVal [Date] As Date) As Boolean
            Try
                If (Me.Start > Me.End) Then
                    Dim d As Date = Me.End
                    Me.End = Me.Start
                    Me.Start = d
                End If
                Return ([Date] >= Me.Start And [Date] <= Me.End)
            Catch ex As System.Exception
                Return False
            End Try
        End Function
        Public Sub New(ByVal Strt As Date, ByVal Ende As Date)
            Me.Start = Strt
            Me.End = Ende
        End Sub
        ''' <summary>
        ''' Every calendar day from Start's day through End's day, times ignored: 22:00 on one day
        ''' to 06:00 the next gives two days. The body runs before the test, so an End before Start
        ''' still yields Start's day. An exception, such as stepping past Date.MaxValue, returns an
        ''' empty collection.
        ''' </summary>
        Public Function GetDates() As Microsoft.VisualBasic.Collection
            Dim res As New Microsoft.VisualBasic.Collection
            Try
                Dim dt As Date = Me.Start.Date
                Do
                    res.Add(dt)
                    dt = dt.AddDays(1D)

                Loop Until (dt.Date > Me.End.Date)
                Return res
            Catch ex As System.Exception
                If Not res Is Nothing Then
                    res.Clear()
                End If
                Return res
            End Try
        End Function
    End Structure
    ''' <summary>
    ''' Adds the column headers and fixed entries of cmbArt, cmbZhlg, cmbZuord and lvwSel only where
    ''' missing, so the frequent calls from the fill methods change nothing after the first.
    ''' </summary>
    Private Sub InitLists()
        If (cmbArt.Headers.Count < 1) Then
            Dim newColumn As New Weltenor.Common.Gui.QuavitoCcListColumn
            With newColumn
                .ColumnWidth = cmbArt.Width
                .ColumnName = "Art"
                .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = ""
                .ColumnChecked = False
            End With
            cmbArt.Headers.Add(newColumn)
            cmbArt.UseHeader = False
        End If
        If (cmbArt.Rows.Count < 1) Then
            With cmbArt
                ' Every Select Case on cmbArt.SelectedIndex in this control relies on this order;
                ' inserting or moving an entry shifts all those indexes.
                .InsertItem("Fehltour")
                .InsertItem("Botenfahrt laut Taxam.")
                .InsertItem("Botenfahrt ohne Taxam.")
                .InsertItem("Personenfahrt 7% laut Taxam.")
                .InsertItem("Personenfahrt 7% ohne Taxam.")
                .InsertItem("Personenfahrt 19% laut Taxam.")
                .InsertItem("Personenfahrt 19% ohne Taxam.")
                .InsertItem("Krankenfahrt 7% laut Taxam.")
                .InsertItem("Krankenfahrt 7% ohne Taxam.")
                .InsertItem("Krankenfahrt 19% laut Taxam.")
                .InsertItem("Krankenfahrt 19% ohne Taxam.")
                .InsertItem("Behindertenfahrt 0 %")
                .InsertItem("Schülerfahrt 0%")
                .InsertItem("Schülerfahrt 7%")
                .InsertItem("Schülerfahrt 19%")
                .SelectedIndex = 0
                .Refresh()
            End With
        End If
        If (cmbZhlg.Headers.Count < 1) Then
            Dim newColumn As New Weltenor.Common.Gui.QuavitoCcListColumn
            With newColumn
                .ColumnWidth = cmbArt.Width
                .ColumnName = "Zhlg"
                .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = ""
                .ColumnChecked = False
            End With
            cmbZhlg.Headers.Add(newColumn)
            cmbZhlg.UseHeader = False
        End If
        If (cmbZhlg.Rows.Count < 1) Then
            With cmbZhlg
                ' Entry 0, "bar", is the one kind 0 fixes and kinds 3 and 7 refuse, and any other
                ' entry adds a payment item; cmbArt_SelectedIndexChanged presets entries 1, 6, 8
                ' and 9 by index.
                .InsertItem("bar")
                .InsertItem("EC-Karte")
                .InsertItem("Kreditkarte sonstige.")
                .InsertItem("Kreditkarte American Express")
                .InsertItem("Kreditkarte Visa")
                .InsertItem("Kreditkarte Master Card")
                .InsertItem("Zentralenscheck")
                .InsertItem("Firmenscheck")
                .InsertItem("Krankentransportschein")
                .InsertItem("unbar sonstiges")
                .SelectedIndex = 0
                .Refresh()
            End With
        End If
        If (cmbZuord.Headers.Count < 1) Then
            Dim newColumn As New Weltenor.Common.Gui.QuavitoCcListColumn
            With newColumn
                .ColumnWidth = cmbZuord.Width
                .ColumnName = "Sht"
                .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = ""
                .ColumnChecked = False
            End With
            cmbZuord.Headers.Add(newColumn)
            cmbZuord.UseHeader = False
        End If


        ' Column order is relied on: 0 date, 1 text, 2 amount, 3 VAT rate, 4 trip. lvwSel_Resize
        ' and lvwSel_QuavitoRowClicked address columns by these indexes.
        If (lvwSel.Headers.Count < 1) Then
            With lvwSel
                Dim newColumn As New Weltenor.Common.Gui.QuavitoCcListColumn
                With newColumn
                    .ColumnWidth = 150
                    .ColumnName = "vom"
                    .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_date
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .DataFormat = "dd/MM/yy HH:mm"
                    .Text = "Schicht vom"
                    .ColumnChecked = False
                End With
                .Headers.Add(newColumn)

                newColumn = New Weltenor.Common.Gui.QuavitoCcListColumn
                With newColumn
                    .ColumnWidth = 460
                    .ColumnName = "txt"
                    .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Buchungstext"
                End With
                .Headers.Add(newColumn)

                newColumn = New Weltenor.Common.Gui.QuavitoCcListColumn
                With newColumn
                    .ColumnWidth = 100
                    .ColumnName = "betr"
                    .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_decimal
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .DataFormat = "#,##0.00"
                    .Text = "Betrag"
                End With
                .Headers.Add(newColumn)

                newColumn = New Weltenor.Common.Gui.QuavitoCcListColumn
                With newColumn
                    .ColumnWidth = 110
                    .ColumnName = "Ust"
                    .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_decimal
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    ' Escaping keeps the percent sign from multiplying the value by 100, so 19
                    ' shows as "19.0 %" with the culture's decimal separator.
                    .DataFormat = "#,##0.0\ \%"
                    .Text = "USt-Satz"
                End With
                .Headers.Add(newColumn)

                newColumn = New Weltenor.Common.Gui.QuavitoCcListColumn
                With newColumn
                    .ColumnWidth = 150
                    .ColumnName = "Fht"
                    .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Fahrtzuordnung"
                End With
                .Headers.Add(newColumn)
            End With
        End If
    End Sub
End Class
