' Lets the user set wage deductions on a list of shifts in one of three ways: as a percentage of
' each shift's gross or net turnover, as a flat amount, or row by row by editing the list.
' QuavitoSetListData stores the shifts and VAT data, and FillSelList shows each shift with any
' deduction booking it already has. If no shift has one, QuavitoSetListData presets the input box
' from the person data and calls ReCalculate. ReCalculate works on the selected tab and calls
' HandlePauschPrz, HandleBetragPausch or the list's own calculation; single-row edits go through
' lvwSel_QuavitoRowEdited. Each of these paths writes a book item into the shift's BookItemCol and
' mirrors it in list columns 4 to 6, whose Tags hold that item, while a single LhnInp and a single
' lvwSel are moved into whichever tab is expanded.
Imports Weltenor.Common
Imports Weltenor.Common.Gui

Public Class ucLohn
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld
#Region " delegates/eventhandlers, events, declarations etc."
    ''' <summary>
    ''' Delegate bound to CtrlHandling, which passes selected list events on as this control's
    ''' QuavitoCtrlEvent.
    ''' </summary>
    Private _DelCtrlHdl As New Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld(AddressOf CtrlHandling)
    ''' <summary>
    ''' Delegate bound to KeyDownHandling, which handles the Ctrl shortcuts and Enter navigation.
    ''' </summary>
    Private _KeyDownHdl As New System.Windows.Forms.KeyEventHandler(AddressOf KeyDownHandling)
    Private _BaseLocation As Point
    Private _BaseLocPanel As Point
    ''' <summary>
    ''' Shifts passed to QuavitoSetListData; after FillSelList, each list row's Tag holds one of
    ''' these shift items, and the handlers take the shift from there.
    ''' </summary>
    Private _ShiftList As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01
    ''' <summary>
    ''' VAT data that gives the rate for a shift's start date whenever net turnover is computed,
    ''' both in FillSelList and in the percentage handlers.
    ''' </summary>
    Private _VatItemCol As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol
    Private _PersAddData As New Weltenor.Common.DataAcc.DataTransportClasses.Personal.TmxPersonAddData01Col
    ''' <summary>
    ''' The deduction list: seven columns built in InitList, one row per shift, with columns 4 to 6
    ''' carrying the booked item in their Tags.
    ''' </summary>
    Private WithEvents lvwSel As New Weltenor.Common.Gui.ccQuavitoList
    ''' <summary>
    ''' Input box whose QuavitoValue, QuavitoFromBrutto and QuavitoPercentMode are read by
    ''' ReCalculate and set by QuavitoSetListData and the tab handler.
    ''' </summary>
    Private WithEvents LhnInp As New ucChld_LhnInp
    ''' <summary>
    ''' Defaults to the current year and is only written through QuavitoBearbJahr.
    ''' </summary>
    Private _BearbJahr As Integer = Now.Year
    Private _IsInternal As Boolean
#End Region
#Region " eventhandling "
    ''' <summary>
    ''' Raised with Me as sender, both for list events passed on by CtrlHandling and for the Ctrl
    ''' shortcut keys.
    ''' </summary>
    Public Event QuavitoCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent
#End Region
#Region " properties "
    Friend WriteOnly Property QuavitoBearbJahr() As Integer
        Set(ByVal value As Integer)
            _BearbJahr = value
        End Set
    End Property
    Friend Property QuavitoPersAddData() As DataAcc.DataTransportClasses.Personal.TmxPersonAddData01Col
        Get
            Return _PersAddData
        End Get
        Set(ByVal value As DataAcc.DataTransportClasses.Personal.TmxPersonAddData01Col)
            _PersAddData = value
            ' Keeps _PersAddData from ever being Nothing; QuavitoSetListData calls into it
            ' without a check.
            If _PersAddData Is Nothing Then _PersAddData = New DataAcc.DataTransportClasses.Personal.TmxPersonAddData01Col
        End Set
    End Property
#End Region
#Region " methods "
#Region " public "
    ''' <summary>
    ''' Overload that keeps whatever person data _PersAddData already holds.
    ''' </summary>
    Friend Function QuavitoSetListData(ByVal SelectedShifts As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01, ByVal VatList As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) As Boolean
        Return QuavitoSetListData(SelectedShifts, VatList, Nothing)
    End Function
    ''' <summary>
    ''' Loads the shifts into the list. If none already has a deduction, it presets the input box
    ''' from the person data valid today and books that preset on the shifts.
    ''' </summary>
    Friend Function QuavitoSetListData(ByVal SelectedShifts As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01, _
                                   ByVal VatList As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol, _
                                   ByVal PersAddData As Weltenor.Common.DataAcc.DataTransportClasses.Personal.TmxPersonAddData01Col) As Boolean
        ' The VAT list is kept in a field because HandlePauschPrz and the row edit handler read it
        ' later, long after this call.
        _ShiftList = SelectedShifts
        _VatItemCol = VatList
        ' A Nothing argument leaves the earlier person data in place instead of clearing it.
        If Not PersAddData Is Nothing Then
            QuavitoPersAddData = PersAddData
        End If
        Dim ActionType As Integer
        Dim tColl As New Collection
        Dim SetSideFromBrutto As Boolean
        Dim StrVal As String = String.Empty
        Dim RetBool As Boolean
        Dim NumVal As Decimal
        Dim Val As Decimal
        Dim FoundPaym As Boolean = False
        ' FoundPaym starts False and comes back True if any shift already carries a booking of
        ' type 1500, 1501 or 1502.
        FillSelList(_ShiftList, _VatItemCol, FoundPaym)
        RetBool = True
        ' This reads as Not FoundPaym AndAlso the lookup. Because OrElse short-circuits, the
        ' person data is only queried for today when no shift has a deduction yet, and the preset
        ' is only applied when that lookup returns True. ActionType, NumVal and SetSideFromBrutto
        ' are read after it as the preset.
        If Not (FoundPaym OrElse Not _PersAddData.GetFeeAdvPayAtDate(Now, NumVal, SetSideFromBrutto, ActionType)) Then
            'hier muss auf die prozentuelle Eingabe gesetzt werden und initialisiert werden
            Select Case ActionType
                ' Type 0 leaves the list as loaded and books nothing.
                Case 0
                    'es wurde keine Zuordnung gefunden
                Case 1
                    'prozentuelle Eingabe vom Brutto ist zu initialisieren
                    LhnInp.QuavitoPercentMode = True
                    ' ReCalculate hands Not QuavitoFromBrutto to HandlePauschPrz as IsNetto, so
                    ' this value picks which turnover the percentage applies to.
                    LhnInp.QuavitoFromBrutto = Not SetSideFromBrutto
                    ' Val keeps the raw percentage while NumVal is clamped to 0..100: -5 becomes
                    ' 0, 120 becomes 100, and 12.5 stays 12.5.
                    Val = NumVal
                    If Val < Decimal.Zero Then
                        NumVal = Decimal.Zero
                    ElseIf Val > 100 Then
                        NumVal = 100
                    End If
                    LhnInp.QuavitoValue = NumVal
                    ' The percentage tab is expanded before ReCalculate, which picks its handler
                    ' from the selected tab index.
                    quavitoTabCont.GetTab(0).Expanded = True
                    ' The preset is booked on the listed shifts at once, as the calc button does.
                    ReCalculate()
                Case 2, 3
                    'direkte Eingabe, brutto, fixbetrag/netto
                    LhnInp.QuavitoPercentMode = False
                    ' ReCalculate passes QuavitoFromBrutto to HandleBetragPausch as IsTotal. So
                    ' type 2 splits the amount over all listed shifts, while type 3 books the full
                    ' amount on each shift.
                    LhnInp.QuavitoFromBrutto = (ActionType = 2)
                    ' Negative amounts become zero; unlike the percentage case, there is no upper
                    ' bound.
                    If NumVal < Decimal.Zero Then NumVal = Decimal.Zero
                    LhnInp.QuavitoValue = NumVal
                    quavitoTabCont.GetTab(1).Expanded = True
                    ReCalculate()
            End Select
        End If
        ' True on every path through this method.
        Return RetBool
    End Function
    ''' <summary>
    ''' Returns the Boolean default, False, and changes no state.
    ''' </summary>
    Friend Function QuavitoCtrlReset() As Boolean
        Dim RtVal As Boolean
        Return RtVal
    End Function
#End Region
#Region " private "
#Region " listview "
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)
        ' Events whose sender is this control are skipped. Of the rest, only the delete, insert
        ' and the two checked-click kinds are passed on with Me as sender; every other kind is
        ' dropped.
        If Not Sender.Equals(Me) Then
            Select Case e.CommonGuiEventType
                Case QuavitoGuiCommonEventTypesOld.keyDownDelete, QuavitoGuiCommonEventTypesOld.keyDownInsert
                    RaiseEvent QuavitoCtrlEvent(Me, e)
                Case QuavitoGuiCommonEventTypesOld.Click_Left_CheckedYes
                    RaiseEvent QuavitoCtrlEvent(Me, e)
                Case QuavitoGuiCommonEventTypesOld.Click_Left_CheckedNo
                    RaiseEvent QuavitoCtrlEvent(Me, e)
                Case Else
                    'nix tun
            End Select
        End If
    End Sub
    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Ctrl+W, Ctrl+Z and Ctrl+B raise the same events as a checked-yes click, a checked-no
        ' click and a delete key. SuppressKeyPress keeps the key from also reaching the focused
        ' control as a character.
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.W  '  Click_Left_CheckedYes
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.Click_Left_CheckedYes))
                Case Keys.Z  '  Click_Left_CheckedNo
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.Click_Left_CheckedNo))
                Case Keys.B  '  keyDownDelete
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.keyDownDelete))
                Case Keys.Insert
                    'nix tun ...
                Case Keys.Delete
            End Select
        Else
            ' Enter without Ctrl moves focus to the next tab-stop control after the focused one,
            ' going forward, into nested controls, and wrapping around at the end.
            Select Case e.KeyCode
                Case Keys.Enter
                    Dim BreakHere As Boolean = True
                    Me.SelectNextControl(QuavitoGuiHelper.GetFocusedControl(Me), True, True, True, True)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch. Each shift gets one row with start, end, gross and net
    ''' turnover, plus the three deduction columns, and the shift itself goes into the row Tag so
    ''' the booking handlers can reach it.
    ''' </summary>
    Private Sub FillSelList(ByVal Shifts As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01, ByVal VATs As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol, ByRef FoundPaym As Boolean)
        Try
            ' InitList does nothing once tabs and headers exist, so here it only ensures the
            ' columns are there before rows are added.
            InitList()
            lvwSel.Rows.Clear()
            'vorhandene Abschläge in Anzeige bringen
            Dim tRow As Weltenor.Common.Gui.QuavitoCcListRow = Nothing
            Dim tLItm As Weltenor.Common.Gui.QuavitoCcListItem = Nothing
            For Each shift As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 In Shifts
                ' Recalculated first so the turnover figures read below match the shift's current
                ' contents.
                shift.RecalcShift()
                tRow = lvwSel.Rows.Add
                tRow.Add(shift.StartDate)
                tRow.Add(shift.EndDate)
                tRow.Add(shift.GetTotalTurnover)
                ' Net turnover uses the VAT item valid at the shift's start date.
                tRow.Add(shift.GetTotalTurnoverNetto(VATs.GetVatItemForDate(shift.StartDate)))
                tRow.Add(Decimal.Zero)  'prz Brutto
                tRow.ListItem(4).Tag = Nothing
                tRow.Add(Decimal.Zero)  'prz Netto
                tRow.ListItem(5).Tag = Nothing
                tRow.Add(Decimal.Zero)  'fix-B/Nett
                tRow.ListItem(6).Tag = Nothing
                ' Each known booking type sets its own column's Tag to the book item and clears
                ' the other two, so after this loop at most one of columns 4 to 6 holds an item.
                ' If a shift has several deduction bookings, the last one in BookItemCol wins, and
                ' column 6 shows its amount in every case.
                For Each bookI As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In shift.BookItemCol
                    Select Case bookI.fkDataTypeID
                        Case 1500 'pauschal 
                            tRow.ListItem(4).Value = 0
                            tRow.ListItem(4).Tag = Nothing
                            tRow.ListItem(5).Value = 0
                            tRow.ListItem(5).Tag = Nothing
                            tRow.ListItem(6).Value = bookI.Amount
                            tRow.ListItem(6).Tag = bookI
                            FoundPaym = True
                        Case 1501 'prozent brutto
                            ' Quantity is kept as a fraction, so a stored 0.13 shows as 13 in the
                            ' percent column.
                            tRow.ListItem(4).Value = bookI.Quantity * 100
                            tRow.ListItem(4).Tag = bookI
                            tRow.ListItem(5).Value = Decimal.Zero
                            tRow.ListItem(5).Tag = Nothing
                            tRow.ListItem(6).Value = bookI.Amount
                            tRow.ListItem(6).Tag = Nothing
                            FoundPaym = True
                        Case 1502 'prozent netto
                            tRow.ListItem(4).Value = Decimal.Zero
                            tRow.ListItem(4).Tag = Nothing
                            tRow.ListItem(5).Value = bookI.Quantity * 100
                            tRow.ListItem(5).Tag = bookI
                            tRow.ListItem(6).Value = bookI.Amount
                            tRow.ListItem(6).Tag = Nothing
                            FoundPaym = True
                    End Select
                Next
                tRow.Tag = shift
            Next
        Catch ex As Exception
        Finally
            ' Runs even if a shift throws; rows added before the failure stay in the list.
            lvwSel.Redraw()
        End Try
    End Sub
    Private Sub lvwSel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    ''' <summary>
    ''' Sets the background and builds the tabs and columns as soon as the control loads, before any
    ''' data is set.
    ''' </summary>
    Private Sub ucLohn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
        InitList()
    End Sub
    ''' <summary>
    ''' Wraps BkItm in a new book item collection in HandleWithShiftItemCol mode and hands it back
    ''' through ResultColl. Returns False only if building that collection throws.
    ''' </summary>
    Private Function SetDataToBookItem(ByVal ItemSel As Integer, ByRef BkItm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem, ByRef Sht As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01, ByRef Trip As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem, ByRef ResultColl As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol, ByVal VATs As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) As Boolean
        Try
            SetDataToBookItem = True
            ResultColl = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol(Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol.TmxBookItemColMode.HandleWithShiftItemCol)
            ResultColl.Add(BkItm)
        Catch ex As Exception
            SetDataToBookItem = False
        End Try
    End Function
    ''' <summary>
    ''' Books a flat deduction on every listed shift. With IsTotal, Betrag is split across the rows:
    ''' each row except the last gets Betrag divided by the row count, rounded to cents, and the
    ''' last takes the remainder so the total stays exact. For example, 100 over 3 rows gives 33.33,
    ''' 33.33 and 33.34. Without IsTotal, each row gets the full Betrag. The list is not redrawn
    ''' here; ReCalculate does that after the call.
    ''' </summary>
    Private Sub HandleBetragPausch(ByVal IsTotal As Boolean, ByVal Betrag As Decimal)
        Try
            Dim dCnt As Decimal = lvwSel.Rows.Count
            Dim ActPrz As Decimal = Decimal.Zero
            Dim PrzRest As Decimal = Decimal.Zero
            Dim ModeEdit As Boolean = False
            ' With a single row, ActPrz is 0 and PrzRest = Betrag - 0 * 0, so that row still gets
            ' the whole Betrag; with no rows the loop below does nothing.
            If IsTotal Then
                If dCnt > 1 Then
                    ActPrz = Math.Round(Betrag / dCnt, 2, MidpointRounding.AwayFromZero)
                Else
                    ActPrz = Decimal.Zero
                End If
                PrzRest = Betrag - (ActPrz * (dCnt - 1))
            Else
                PrzRest = Betrag
                ActPrz = Betrag
            End If
            Dim LIt As Weltenor.Common.Gui.QuavitoCcListItem
            For ind As Integer = 0 To lvwSel.Rows.Count - 1
                ' The last row takes the remainder from the split above.
                If ind = lvwSel.Rows.Count - 1 Then
                    ActPrz = PrzRest
                End If
                ' The row Tag is the shift item that FillSelList stored.
                Dim Sht As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 = lvwSel.Rows(ind).Tag
                Dim iRow As Weltenor.Common.Gui.QuavitoCcListRow = lvwSel.Rows(ind)
                Dim liBook As System.Windows.Forms.ListViewItem.ListViewSubItem = Nothing
                Dim bkBitm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
                Dim CloneBitm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
                If bkBitm Is Nothing Then
                    ' The row's existing item is reused whatever its type, looking in column 6
                    ' first, and then turned into a flat booking.
                    If TypeOf iRow.ListItem(6).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                        bkBitm = iRow.ListItem(6).Tag
                    ElseIf TypeOf iRow.ListItem(4).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                        bkBitm = iRow.ListItem(4).Tag
                    ElseIf TypeOf iRow.ListItem(5).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                        bkBitm = iRow.ListItem(5).Tag
                    End If
                End If
                If bkBitm Is Nothing Then
                    ' No item on this row yet, so a new one is created for the shift.
                    bkBitm = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem(Sht.IDint32, -1)
                    ModeEdit = False
                Else
                    CloneBitm = bkBitm.MyClone
                    ModeEdit = True
                End If
                With bkBitm
                    .fkShiftID = Sht.IDint32
                    .BasePrice = ActPrz
                    .Quantity = Decimal.One
                    .Amount = ActPrz
                    .Labelling = "pauschaler Lohnabschlag"
                    ' All three booking paths set Multiplier to -1 and use the type codes 1500,
                    ' 1501 and 1502 that FillSelList reads back, so the codes must stay the same
                    ' in both places.
                    .fkDataTypeID = 1500  'pauschal
                    .Multiplier = Decimal.MinusOne
                    'die 4 Listeneinträge adaptieren
                End With
                ' Column 6 gets the item and its amount, and columns 4 and 5 are zeroed, so the
                ' row still holds just one item.
                iRow.ListItem(6).Tag = bkBitm
                iRow.ListItem(6).Value = bkBitm.Amount
                iRow.ListItem(5).Tag = Nothing
                iRow.ListItem(4).Tag = Nothing
                LIt = iRow.ListItem(4)
                LIt.Tag = Nothing
                LIt.Value = 0
                LIt = Nothing
                LIt = iRow.ListItem(5)
                LIt.Tag = Nothing
                LIt.Value = 0
                LIt = Nothing
                '... und die shifts adaptieren
                If ModeEdit And bkBitm.Amount = Decimal.Zero Then
                    ' An existing booking set to zero is removed from the shift; any non-zero
                    ' amount is edited in or added; a new item with a zero amount is not booked at
                    ' all.
                    Sht.BookItemCol.TmxItemDelete(bkBitm)
                ElseIf bkBitm.Amount <> Decimal.Zero Then
                    Sht.BookItemCol.TmxItemEdit(bkBitm)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Books a percentage deduction on every listed shift, based on gross turnover or, with
    ''' IsNetto, on net turnover at the VAT rate of the shift's start. Prz becomes a fraction
    ''' rounded to two places, and the amount is that fraction times the turnover, rounded to cents.
    ''' For example, Prz 12.5 gives 0.13, and a gross turnover of 1234.56 then gives 160.49. intCol
    ''' is the column that receives the item (4 for gross, 5 for net); intEmp is the other percent
    ''' column, which is cleared.
    ''' </summary>
    Private Sub HandlePauschPrz(ByVal IsNetto As Boolean, ByVal Prz As Decimal)
        Try
            Dim dCnt As Decimal = lvwSel.Rows.Count - 1
            Dim ActPrz As Decimal = Decimal.Zero
            Dim PrzRest As Decimal = Decimal.Zero
            Dim ModeEdit As Boolean = False
            Dim intCol As Integer = 0
            Dim intEmp As Integer = 0
            If IsNetto Then
                intCol = 5
                intEmp = 4
            Else
                intCol = 4
                intEmp = 5
            End If
            Dim LIt As Weltenor.Common.Gui.QuavitoCcListItem
            For ind As Integer = 0 To lvwSel.Rows.Count - 1
                If ind = lvwSel.Rows.Count - 1 Then
                    ActPrz = PrzRest
                End If
                Dim Sht As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 = lvwSel.Rows(ind).Tag
                Dim liBook As System.Windows.Forms.ListViewItem.ListViewSubItem = Nothing
                Dim bkBitm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
                Dim CloneBitm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
                If IsNetto Then
                    ' BasePrice is each shift's own turnover, so the same percentage gives a
                    ' different amount on each row.
                    ActPrz = Sht.GetTotalTurnoverNetto(_VatItemCol.GetVatItemForDate(Sht.StartDate))
                Else
                    ActPrz = Sht.GetTotalTurnover
                End If
                If bkBitm Is Nothing Then
                    ' Looks in columns 4, 5, 6 in that order; whatever type the row held is
                    ' converted to the percentage type.
                    If TypeOf lvwSel.Rows(ind).ListItem(4).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                        bkBitm = lvwSel.Rows(ind).ListItem(4).Tag
                    ElseIf TypeOf lvwSel.Rows(ind).ListItem(5).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                        bkBitm = lvwSel.Rows(ind).ListItem(5).Tag
                    ElseIf TypeOf lvwSel.Rows(ind).ListItem(6).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                        bkBitm = lvwSel.Rows(ind).ListItem(6).Tag
                    End If
                End If
                If bkBitm Is Nothing Then
                    bkBitm = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem(Sht.IDint32, -1)
                    ModeEdit = False
                Else
                    CloneBitm = bkBitm.MyClone
                    ModeEdit = True
                End If
                With bkBitm
                    .fkShiftID = Sht.IDint32
                    .BasePrice = ActPrz
                    ' Rounding to two places here means percentages are held in whole points: 12.5
                    ' and 13 both book 0.13.
                    .Quantity = Math.Round(Prz / 100, 2, MidpointRounding.AwayFromZero)
                    .Amount = Math.Round(.BasePrice * .Quantity, 2, MidpointRounding.AwayFromZero)
                    If IsNetto Then
                        .Labelling = "proz. Abschlag vom Nettoumsatz"
                        .fkDataTypeID = 1502  'proz. netto
                    Else
                        .Labelling = "proz. Abschlag vom Bruttoumsatz"
                        .fkDataTypeID = 1501  'proz. brutto
                    End If
                    .Multiplier = Decimal.MinusOne
                    'die 4 Listeneinträge adaptieren
                End With
                lvwSel.Rows(ind).ListItem(intCol).Tag = bkBitm
                ' Shows the rounded fraction times 100, so an input of 12.5 is displayed as 13.
                lvwSel.Rows(ind).ListItem(intCol).Value = bkBitm.Quantity * 100
                LIt = lvwSel.Rows(ind).ListItem(intEmp)
                LIt.Tag = Nothing
                LIt.Value = Decimal.Zero
                LIt = Nothing
                ' Column 6 loses its Tag and is zeroed; if the booking is kept, its amount is
                ' written back there below.
                LIt = lvwSel.Rows(ind).ListItem(6)
                LIt.Tag = Nothing
                LIt.Value = Decimal.Zero
                LIt = Nothing
                '... und die shifts adaptieren
                If ModeEdit And bkBitm.Amount = Decimal.Zero Then
                    Sht.BookItemCol.TmxItemDelete(bkBitm)
                ElseIf bkBitm.Amount <> Decimal.Zero Then
                    Sht.BookItemCol.TmxItemEdit(bkBitm)
                    ' Column 6 shows the amount only when it is booked; a zero result leaves it at
                    ' 0.
                    lvwSel.Rows(ind).ListItem(6).Value = bkBitm.Amount
                End If
            Next
            lvwSel.Redraw()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Moves the single LhnInp and lvwSel into the tab being expanded; adding a control to a new
    ''' parent takes it out of its old tab. Tabs 0 and 1 put the input box at (15,31) with the list
    ''' 10 pixels below it. Tab 2 gets only the list, at (15,31), with EditEnabled set, which is the
    ''' mode in which lvwSel_QuavitoRowEdited books single rows.
    ''' </summary>
    Private Sub quavitoTabCont_TabExpanded(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcTabEventArgs) Handles quavitoTabCont.TabExpanded
        LhnInp.Location = New Point(15, 31)
        Select Case e.Tab.MyIndex
            Case 0  'Prozentuell
                ' Sets the input mode to match the tab, so the same box reads as a percentage here
                ' and as an amount on tab 1.
                LhnInp.QuavitoPercentMode = True
                e.Tab.Controls.Add(LhnInp)
                LhnInp.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                lvwSel.EditEnabled = False
                e.Tab.Controls.Add(lvwSel)
                With lvwSel
                    .Location = New Point(15, 31 + LhnInp.Height + 10)
                    ' Leaves a 15 pixel margin on each side and 10 at the bottom, sized to the tab
                    ' at the moment it is expanded.
                    .Width = e.Tab.Width - 30
                    .Height = e.Tab.Height - .Top - 10
                    .Redraw()
                End With
            Case 1  'Pauschal
                LhnInp.QuavitoPercentMode = False
                e.Tab.Controls.Add(LhnInp)
                LhnInp.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                lvwSel.EditEnabled = False
                e.Tab.Controls.Add(lvwSel)
                With lvwSel
                    .Location = New Point(15, 31 + LhnInp.Height + 10)
                    .Width = e.Tab.Width - 30
                    .Height = e.Tab.Height - .Top - 10
                    .Redraw()
                End With
            Case 2  'individuell
                lvwSel.EditEnabled = True
                e.Tab.Controls.Add(lvwSel)
                With lvwSel
                    .Location = New Point(15, 31)
                    .Width = e.Tab.Width - 30
                    .Height = e.Tab.Height - .Top - 10
                    .Redraw()
                End With
        End Select
        LhnInp.Visible = True
    End Sub
    ''' <summary>
    ''' Leaving the input box books nothing on any tab; bookings only happen through the calc button
    ''' or the preset in QuavitoSetListData.
    ''' </summary>
    Private Sub LhnInp_QuavitoInpBoxLeaved(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LhnInp.QuavitoInpBoxLeaved
        Select Case quavitoTabCont.GetSelectedTabIndex
            Case 0
                'prozentuelle Eingabe, in Korrelation zum Bruttowert
            Case 1
                'pauschaler Betrag, Prozentberechnung im Hintergrund
            Case 2
                'individueller Eingabe, kein Eingabebetrag, Summe ergibt sich aus individualeingabe
        End Select
    End Sub
    ''' <summary>
    ''' Builds the three tabs and seven columns; both parts are guarded, so repeated calls from Load
    ''' and FillSelList change nothing. The tab order Prozentual, Pauschal, Individuell must match
    ''' indexes 0, 1 and 2 in ReCalculate, the tab handler and QuavitoSetListData. The column order
    ''' must match indexes 4, 5 and 6 used by every booking method.
    ''' </summary>
    Private Sub InitList()
        If quavitoTabCont.Controls.Count = 0 Then
            quavitoTabCont.LabelWidth = 200
            Dim tTab As Weltenor.Common.Gui.ucTmxTabH = New Weltenor.Common.Gui.ucTmxTabH
            With tTab
                .CollapsedHeight = quavitoTabCont.CollapsedHeight
                .ExpandHeight = quavitoTabCont.ExpandHeight
                .Text = "Prozentual"
                ' Each tab is as tall as the container minus two collapsed heights, which leaves
                ' room for the other two tabs' headers; the tabs start at y 0, 30 and 60.
                .Height = quavitoTabCont.ClientSize.Height - (2 * quavitoTabCont.CollapsedHeight)
                .Location = New Point(0, 0)
                .LabelWidth = quavitoTabCont.LabelWidth
            End With
            quavitoTabCont.Controls.Add(tTab)
            tTab = New Weltenor.Common.Gui.ucTmxTabH
            With tTab
                .CollapsedHeight = quavitoTabCont.CollapsedHeight
                .ExpandHeight = quavitoTabCont.ExpandHeight
                .Text = "Pauschal"
                .Height = quavitoTabCont.ClientSize.Height - (2 * quavitoTabCont.CollapsedHeight)
                .Location = New Point(0, 30)
                .LabelWidth = quavitoTabCont.LabelWidth
            End With
            quavitoTabCont.Controls.Add(tTab)
            tTab = New Weltenor.Common.Gui.ucTmxTabH
            With tTab
                .CollapsedHeight = quavitoTabCont.CollapsedHeight
                .ExpandHeight = quavitoTabCont.ExpandHeight
                .Text = "Individuell"
                .Height = quavitoTabCont.ClientSize.Height - (2 * quavitoTabCont.CollapsedHeight)
                .Location = New Point(0, 60)
                .LabelWidth = quavitoTabCont.LabelWidth
            End With
            quavitoTabCont.Controls.Add(tTab)
        End If
        ' Headers already exist, so the columns are not added a second time.
        If lvwSel.Headers.Count > 0 Then Exit Sub
        With lvwSel
            .Text = "Eingabe der Lohnabschläge pro Schicht"
            .EditRowwise = False
            .WithMouseHover = False
            ' Columns 0 to 3 are display-only; only the three deduction columns, 4 to 6, have
            ' CanEdit set.
            Dim tCCLC As Weltenor.Common.Gui.QuavitoCcListColumn = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 150
                .ColumnName = "start"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DateTime
                .HeaderAlignment = Drawing.ContentAlignment.MiddleLeft
                .RowAlignment = Drawing.ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .CanEdit = False
                .Text = "Schichtbeginn"
                .DataFormat = "dd/MM/yyyy HH:mm"
                .ColumnChecked = False
            End With
            lvwSel.Headers.Add(tCCLC)
            tCCLC = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 145
                .ColumnName = "end"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DateTime
                .HeaderAlignment = Drawing.ContentAlignment.MiddleLeft
                .RowAlignment = Drawing.ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .CanEdit = False
                .Text = "Schichtende"
                .DataFormat = "dd/MM/yyyy HH:mm"
                .ColumnChecked = False
            End With
            lvwSel.Headers.Add(tCCLC)
            tCCLC = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 130
                .ColumnName = "UmsBrt"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DecimalVAT1
                .HeaderAlignment = Drawing.ContentAlignment.MiddleRight
                .RowAlignment = Drawing.ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .CanEdit = False
                .DataFormat = "#,##0.00"
                .Text = "Umsatz brutto"
            End With
            lvwSel.Headers.Add(tCCLC)
            tCCLC = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 125
                .ColumnName = "UmsNtt"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DecimalVAT1
                .HeaderAlignment = Drawing.ContentAlignment.MiddleRight
                .RowAlignment = Drawing.ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .CanEdit = False
                .DataFormat = "#,##0.00"
                .Text = "Umsatz netto"
            End With
            lvwSel.Headers.Add(tCCLC)
            tCCLC = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 125
                .ColumnName = "przBtt"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DecimalVAT1
                .HeaderAlignment = Drawing.ContentAlignment.MiddleRight
                .RowAlignment = Drawing.ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .CanEdit = True
                .DataFormat = "#,##0.00"
                .Text = "% vom Brutto"
            End With
            lvwSel.Headers.Add(tCCLC)
            tCCLC = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 125
                .ColumnName = "przNtt"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DecimalVAT1
                .HeaderAlignment = Drawing.ContentAlignment.MiddleRight
                .RowAlignment = Drawing.ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .CanEdit = True
                .DataFormat = "#,##0.00"
                .Text = "% vom Netto"
            End With
            lvwSel.Headers.Add(tCCLC)
            tCCLC = New Weltenor.Common.Gui.QuavitoCcListColumn
            With tCCLC
                .ColumnWidth = 145
                .ColumnName = "BetrAb"
                .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.DecimalVAT1
                .HeaderAlignment = Drawing.ContentAlignment.MiddleRight
                .RowAlignment = Drawing.ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .CanEdit = True
                .DataFormat = "#,##0.00"
                .Text = "Abschlag"
            End With
            lvwSel.Headers.Add(tCCLC)
            lvwSel.SearchHeader = lvwSel.Headers.Item(1)
            lvwSel.Invalidate()
        End With
    End Sub
    ''' <summary>
    ''' Books the value typed into one row. An edit in column 4 or 5 makes a percentage booking on
    ''' the shift's gross or net turnover; an edit in column 6 makes a flat one with BasePrice =
    ''' Amount = the value and Quantity 1. For example, 10 typed in column 5 on a net turnover of
    ''' 500.00 gives Quantity 0.10 and Amount 50.00. The row's existing item is reused and retyped,
    ''' and the other columns' Tags are cleared so the row keeps one item.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowEdited(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowEdited
        Try
            Dim EditMode As Integer = 0
            ' True only when the row already had a book item, which decides below whether a zero
            ' amount deletes a booking.
            Dim ModeEdit As Boolean = False
            ' Value of the edited cell, read as Decimal.
            Dim vls As Decimal = e.Row.ListItem(e.Column.ColumnIDX).Value
            Dim sht As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01 = e.Row.Tag
            Dim bkBitm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
            Dim CloneBitm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
            If TypeOf e.Row.ListItem(4).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                bkBitm = e.Row.ListItem(4).Tag
            ElseIf TypeOf e.Row.ListItem(5).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                bkBitm = e.Row.ListItem(5).Tag
            ElseIf TypeOf e.Row.ListItem(6).Tag Is Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem Then
                bkBitm = e.Row.ListItem(6).Tag
            End If
            ' An edit in columns 0 to 3 matches no case. bkBitm can then still be the row's
            ' existing item, which the block below books again unchanged if its amount is
            ' non-zero.
            Select Case e.Column.ColumnIDX
                Case 4  'prz Brutto
                    EditMode = 1
                    If bkBitm Is Nothing Then
                        bkBitm = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem(sht.IDint32, -1)
                        ModeEdit = False
                    Else
                        CloneBitm = bkBitm.MyClone
                        ModeEdit = True
                    End If
                    With bkBitm
                        .fkShiftID = sht.IDint32
                        .BasePrice = sht.GetTotalTurnover
                        .Quantity = Math.Round(vls / 100, 2, MidpointRounding.AwayFromZero)
                        .Amount = Math.Round(.BasePrice * .Quantity, 2, MidpointRounding.AwayFromZero)
                        .Labelling = "proz. Lohnabschlag vom Bruttoums."
                        .fkDataTypeID = 1501  'proz. brutto
                        .Multiplier = Decimal.MinusOne
                        Try
                            ' Has its own Try so a failure while writing the display value does
                            ' not stop the booking.
                            lvwSel.DisplayedRows(e.Row.Index).ListItem(6).Value = .Amount
                        Catch ex As Exception
                        End Try
                    End With
                    'die 4 Listeneinträge adaptieren
                    Dim lblt As Weltenor.Common.Gui.QuavitoCcListItem = e.Row.ListItem(5)
                    lblt.Tag = Nothing
                    lblt.Value = 0
                    lblt = Nothing
                    lblt = e.Row.ListItem(6)
                    lblt.Tag = Nothing
                    ' Column 6's Tag is cleared, but its value keeps the amount written above.
                    lblt = Nothing
                    e.Row.ListItem(4).Tag = bkBitm
                Case 5  'prz Netto
                    EditMode = 2
                    If bkBitm Is Nothing Then
                        ModeEdit = False
                        bkBitm = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem(sht.IDint32, -1)
                    Else
                        CloneBitm = bkBitm.MyClone
                        ModeEdit = True
                    End If
                    With bkBitm
                        .fkShiftID = sht.IDint32
                        .fkDataTypeID = 1502  'proz. netto
                        .BasePrice = sht.GetTotalTurnoverNetto(_VatItemCol.GetVatItemForDate(sht.StartDate))
                        .Quantity = Math.Round(vls / 100, 2, MidpointRounding.AwayFromZero)
                        .Amount = Math.Round(.BasePrice * .Quantity, 2, MidpointRounding.AwayFromZero)
                        .Labelling = "proz. Lohnabschlag vom Nettoums."
                        .fkDataTypeID = 1502 'proz. netto
                        .Multiplier = Decimal.MinusOne
                        Try
                            lvwSel.DisplayedRows(e.Row.Index).ListItem(6).Value = .Amount
                        Catch ex As Exception

                        End Try
                    End With
                    'die 4 Listeneinträge adaptieren
                    Dim lblt As Weltenor.Common.Gui.QuavitoCcListItem = e.Row.ListItem(4)
                    lblt.Tag = Nothing
                    lblt.Value = 0
                    lblt = Nothing
                    lblt = e.Row.ListItem(6)
                    lblt.Tag = Nothing
                    lblt = Nothing
                    e.Row.ListItem(5).Tag = bkBitm
                Case 6  'Abschlag, Betrag
                    EditMode = 3
                    If bkBitm Is Nothing Then
                        ModeEdit = False
                        bkBitm = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem(sht.IDint32, -1)
                    Else
                        CloneBitm = bkBitm.MyClone
                        ModeEdit = True
                    End If
                    With bkBitm
                        .fkShiftID = sht.IDint32
                        .BasePrice = vls
                        .Quantity = Decimal.One
                        .Amount = vls
                        .Labelling = "pauschaler Lohnabschlag"
                        .fkDataTypeID = 1500  'pauschal
                        .Multiplier = Decimal.MinusOne
                        'das Listenfeld bei allen anderen leeren
                    End With
                    Dim lblt As Weltenor.Common.Gui.QuavitoCcListItem = e.Row.ListItem(4)
                    lblt.Tag = Nothing
                    lblt.Value = 0
                    lblt = Nothing
                    lblt = e.Row.ListItem(5)
                    lblt.Tag = Nothing
                    lblt.Value = 0
                    lblt = Nothing
                    e.Row.ListItem(6).Tag = bkBitm
            End Select
            If Not bkBitm Is Nothing Then
                Dim tColl As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol = Nothing
                ' Same rule as in the bulk handlers: an existing booking set to zero is deleted, a
                ' non-zero amount is added or edited, and a new zero item is not booked.
                If ModeEdit And bkBitm.Amount = Decimal.Zero Then
                    sht.BookItemCol.TmxItemDelete(bkBitm)
                ElseIf bkBitm.Amount <> Decimal.Zero Then
                    sht.BookItemCol.TmxItemEdit(bkBitm)
                End If
            End If
            lvwSel.Redraw()
        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region " control event "
    ''' <summary>
    ''' The calc button books the input box value for the selected tab.
    ''' </summary>
    Private Sub quavitoBtnCalc_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnCalc.QuavitoCtrlEvent
        ReCalculate()
    End Sub
#End Region
#End Region
#End Region
#Region " methods "
    ''' <summary>
    ''' Picks the work by tab. The percent tab passes Not QuavitoFromBrutto as IsNetto; the flat tab
    ''' passes QuavitoFromBrutto as IsTotal; the individual tab leaves it to the list's
    ''' NewCalculate. The list is redrawn after the first two because HandleBetragPausch does not
    ''' redraw it.
    ''' </summary>
    Private Sub ReCalculate()
        Select Case quavitoTabCont.GetSelectedTabIndex
            Case 0
                HandlePauschPrz(Not LhnInp.QuavitoFromBrutto, LhnInp.QuavitoValue)
                lvwSel.Redraw()
            Case 1
                HandleBetragPausch(LhnInp.QuavitoFromBrutto, LhnInp.QuavitoValue)
                lvwSel.Redraw()
            Case 2
                lvwSel.NewCalculate()
        End Select
    End Sub
    Private Sub ucLohn_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' This fires on both showing and hiding. Only individual mode is recalculated here; the
        ' percentage and flat tabs write the input value into the shifts only on the calc button
        ' or when QuavitoSetListData presets it from the person data.
        If quavitoTabCont.GetSelectedTabIndex = 2 Then ReCalculate()
    End Sub
#End Region
End Class
