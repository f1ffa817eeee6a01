' Shows one shift in a dialog form: header labels with vehicle, driver, kilometres and turnover, a
' list of the shift's trip records with gaps, durations and footer totals, and buttons for further
' actions. The owner calls TmxInitControl once to hand over the gateway and build the list
' columns, then calls FillData with a shift. FillData stores that shift in _ShiftData, which the
' button handlers later read. The navigation buttons raise TmxNavNext or TmxNavPrev so the owner
' can supply a neighbouring shift, which is then filled in. Edits made through the state and
' driver-change buttons are reported back through TmxShiftStateChanged, while the print and break
' buttons fetch PDFs through the gateway, save them under its shift output folder and open them.
#Region " Imports"

Imports System
Imports System.IO

Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

#End Region

Public Class frmShiftInfo_02
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Gateway handed in by TmxInitControl; the button handlers use it for rights checks and server
    ''' calls, so they assume TmxInitControl has already run.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region " Private Events"
    ''' <summary>
    ''' Raised by the navigation buttons with a fresh ShiftNavEventArgs; the subscriber fills it
    ''' with the shift to show and the new enabled state of both navigation buttons.
    ''' </summary>
    Friend Event TmxNavNext As ShiftNavEventHandler
    Friend Event TmxNavPrev As ShiftNavEventHandler

    Friend Delegate Sub TmxShiftStateChangedEventHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised after the shift-type edit succeeds or the driver-change dialog closes with OK, so
    ''' subscribers can react to the changed shift.
    ''' </summary>
    Friend Event TmxShiftStateChanged As TmxShiftStateChangedEventHandler

#End Region

#Region " Private Constants"
#End Region

#Region " Private Fields"

    Private _SelIndex As Integer = 0
    ''' <summary>
    ''' The shift currently shown, set by FillData and by the navigation handlers; the detail,
    ''' print, counter, state, driver and break handlers all read it.
    ''' </summary>
    Private _ShiftData As TmxShiftItem
    ''' <summary>
    ''' Trip ID whose row FillData selects after filling; only values above zero take effect, so the
    ''' default -1 selects nothing.
    ''' </summary>
    Private _SelFhtID As Integer = -1

#End Region

#Region " Private Methods"
    ''' <summary>
    ''' Builds the eight list columns and eight matching footer cells; the early exit on existing
    ''' headers makes repeated calls harmless. Footers reuse the header names and widths so each
    ''' total sits under its column: FillData writes footer 3 (gap), 4 (duration), 5 (empty km), 6
    ''' (occupied km) and 7 (fare), and the Ende footer carries the fixed "Summen:" caption.
    ''' </summary>
    Private Sub Initlist()
        With lvwSel
            Dim Spalte As TmxCcListColumn
            If .Headers.Count > 0 Then Exit Sub

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 150
                .ColumnName = "Art"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = "Ereignisart"
            End With
            .Headers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Start"
                .ColumnDataType = tmxCciListDataTypes.tmxLangDateTimeType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = "Beginn"
                ' List date columns show day, month and time but no year; the start and end labels
                ' at the top of the form include the year.
                .DataFormat = "dd/MM/ HH:mm"
            End With

            .Headers.Add(Spalte)


            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Ende"
                .ColumnDataType = tmxCciListDataTypes.tmxLangDateTimeType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = "Ende"
                .DataFormat = "dd/MM/ HH:mm"
            End With
            .Headers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 120
                .ColumnName = "Warte"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .Text = "Zwischenzeit"
            End With
            .Headers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Dauer"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = "Dauer"
            End With
            .Headers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 90
                .ColumnName = "lkm"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .Text = "Leer-Km"
            End With
            .Headers.Add(Spalte)


            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Bkm"
                .ColumnDataType = tmxCciListDataTypes.tmxDecType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .DataFormat = "#,##0.0"
                .Text = "Besetzt-Km"
            End With
            .Headers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Preis"
                .ColumnDataType = tmxCciListDataTypes.tmxDecType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .DataFormat = "#,##0.00"
                .Text = "Fahrpreis"
            End With
            .Headers.Add(Spalte)


            ' Footer cells start here, in the same order as the headers, so footer index n lines
            ' up with header index n.
            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 150
                .ColumnName = "Art"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = ""
            End With
            .Footers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Start"
                .ColumnDataType = tmxCciListDataTypes.tmxLangDateTimeType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = ""
                .DataFormat = "dd/MM/ HH:mm"
            End With
            .Footers.Add(Spalte)


            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Ende"
                .ColumnDataType = tmxCciListDataTypes.tmxLangDateTimeType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .Text = "Summen:"
            End With
            .Footers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 120
                .ColumnName = "Warte"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .Text = ""
            End With
            .Footers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Dauer"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Font
                .Text = ""
            End With
            .Footers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 90
                .ColumnName = "lkm"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .Text = ""
            End With

            .Footers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Bkm"
                .ColumnDataType = tmxCciListDataTypes.tmxStringType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .Text = ""
            End With
            .Footers.Add(Spalte)

            Spalte = New TmxCcListColumn
            With Spalte
                .ColumnWidth = 100
                .ColumnName = "Preis"
                .ColumnDataType = tmxCciListDataTypes.tmxDecType
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Font
                .DataFormat = "#,##0.00"
                .Text = ""
            End With
            .Footers.Add(Spalte)


        End With


    End Sub

    ''' <summary>
    ''' Set by the owner before FillData to preselect a trip row; FillData compares it with each
    ''' trip's IDint32.
    ''' </summary>
    Friend Property TmxSelTripID() As Integer
        Get
            Return _SelFhtID
        End Get
        Set(ByVal Value As Integer)
            _SelFhtID = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the gateway, makes this form its owner control and builds the list columns; returns
    ''' False if any of this throws, True otherwise. Must run before FillData, whose footer writes
    ''' rely on the eight footers created here.
    ''' </summary>
    Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess, ByVal Data As TmxShiftCol) As Boolean
        Try
            TmxInitControl = True

            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me

            Initlist()
        Catch ex As Exception
            TmxInitControl = False
        End Try
    End Function

    ''' <summary>
    ''' Fills the labels and the trip list for Shift and returns True, or False if anything throws;
    ''' the list is redrawn in Finally either way. The header labels are first set from the shift's
    ''' own counters, then partly overwritten from the list sums when the shift lacks a start or end
    ''' record.
    ''' </summary>
    Friend Function FillData(ByVal Shift As TmxShiftItem) As Boolean
        Try
            FillData = True

            _ShiftData = Shift

            ' Holds either the recalculated turnover or GetTotalSum, depending on which branch
            ' below runs.
            Dim Umsatz As Decimal = 0
            Dim SumTank As Decimal
            Dim SumSonst As Decimal

            Dim SumTime As System.TimeSpan
            Dim SumWait As System.TimeSpan
            Dim Pre As DateTime
            Dim SumPrice As Decimal
            Dim Objektnm As String = String.Empty

            Dim ConzNr As String = String.Empty

            Dim TourCnt As Integer = 0

            ' The detail button is enabled only when there are booking items; a Nothing shift
            ' fails here and the method returns False.
            tmxBtnDet.Enabled = (_ShiftData.BookItemCol.Count > 0)

            With Shift
                ' VehicleInfo is split at its first slash: "12/345" gives object "12" and licence
                ' "345", both trimmed; without a slash both labels get the whole text.
                Dim SlashPos As Integer = .VehicleInfo.IndexOf("/")
                If SlashPos > -1 Then
                    Objektnm = .VehicleInfo.Substring(0, SlashPos).Trim
                    ConzNr = .VehicleInfo.Substring(SlashPos + 1, .VehicleInfo.Length - SlashPos - 1).Trim
                Else
                    ConzNr = .VehicleInfo
                    Objektnm = .VehicleInfo
                End If
                lblKennz.Text = Objektnm.ToUpper
                lblKmBes.Text = .KmBes.Difference.ToString("#,##0.0")
                lblKmTot.Text = .KmTot.Difference.ToString("#,##0.0")
                lblKonz.Text = ConzNr
                lblStart.Text = .StartDate.Date.ToString("dd/MM/yyyy HH:mm")
                lblTour.Text = .Hirings.Difference.ToString("#,##0")
                ' With both start and end records present, the turnover comes from RecalcShift and
                ' GetTotalTurnover, and the per-km and per-hour rates are derived; otherwise
                ' GetTotalSum is shown and both rates stay "--,--".
                If (.fkRDStart > -1) And _
                    (.fkRDEnd > -1) Then
                    lblEnde.Text = .EndDate.Date.ToString("dd/MM/yyyy HH:mm")
                    .RecalcShift()
                    Umsatz = .GetTotalTurnover

                    Dim km As Decimal = 0
                    Try
                        ' Turnover per total kilometre; a zero kilometre difference or any other
                        ' failure in the division lands in the catch and shows "--,--".
                        km = .GetTotalTurnover / .KmTot.Difference
                        lblUmsKm.Text = km.ToString("#,##0.00")
                    Catch ex As Exception
                        lblUmsKm.Text = "--,--"
                    End Try

                    Try
                        ' Turnover per hour is turnover times 3600 over the shift length in
                        ' seconds, e.g. 120.00 over 14400 seconds (four hours) gives 30.00; a
                        ' zero-length shift falls to the catch.
                        km = (.GetTotalTurnover * 3600D) / CDec((.EndDate.Date.Subtract(.StartDate.Date)).TotalSeconds)
                        lblUmsStd.Text = km.ToString("#,##0.00")
                    Catch ex As Exception
                        lblUmsStd.Text = "--,--"
                    End Try

                Else
                    lblEnde.Text = String.Empty
                    Umsatz = .GetTotalSum
                    lblUmsKm.Text = "--,--"
                    lblUmsStd.Text = "--,--"

                End If
                lblUms.Text = Umsatz.ToString("#,##0.00")
                lblFhr.Text = .InfoDriverName


                Dim BookTypeID As Integer
                ' Sums the booking items by type range: 1200–1299 go to the tank label, 1600–1699
                ' to the other-costs label and 1300–1399 to lblZuAb; IDs outside these ranges are
                ' ignored.
                For Each ItemAddBk As TmxShiftAddBookItem In .BookItemCol
                    BookTypeID = ItemAddBk.fkDataTypeID
                    If (BookTypeID >= 1200) AndAlso _
                            (BookTypeID <= 1299) Then
                        SumTank += ItemAddBk.GetValue

                    ElseIf (BookTypeID >= 1600) AndAlso _
                            (BookTypeID <= 1699) Then
                        SumSonst += ItemAddBk.GetValue

                    ElseIf (BookTypeID >= 1300) AndAlso _
                          (BookTypeID <= 1399) Then
                        ' A 1300–1399 item counts only if its extra data has no matching line
                        ' (GetAddBkData returns Nothing) or the parsed ZahlartID is above zero;
                        ' parsed data with ZahlartID zero or below is left out.
                        Dim BookAddData As TmxSpecialBookData
                        BookAddData = GetAddBkData(ItemAddBk.AddData)
                        If Not (BookAddData Is Nothing) Then
                            If BookAddData.ZahlartID > 0 Then
                                SumPrice += ItemAddBk.GetValue

                            End If
                        Else
                            SumPrice += ItemAddBk.GetValue
                        End If

                    End If
                Next

                lblZuAb.Text = SumPrice.ToString("#,##0.00")
                lblTank.Text = SumTank.ToString("#,##0.00")
                lblSonst.Text = SumSonst.ToString("#,##0.00")
                lblLohn.Text = .GetPayment.ToString("#,##0.00")

                ChkTmWchsl.Checked = .IsTmChange
                chkWrkst.Checked = .IsService

                ' Both edit buttons share one rule: the shift must be free for edit, have no
                ' booking items, be neither closed nor deleted, have BorrowState 0 and have both
                ' start and end record IDs above zero.
                btnTmxSetStates.Enabled = ((.FreeForEdit) And _
                                           (_ShiftData.BookItemCol.Count = 0) And _
                                           (Not .ShiftClosed) And _
                                           (Not (Shift.IsDeleted)) And _
                                           (Shift.BorrowState = 0) And _
                                           (.fkRDEnd > 0) And _
                                           (.fkRDStart > 0))

                btnChngeDrv.Enabled = ((.FreeForEdit) And _
                                           (_ShiftData.BookItemCol.Count = 0) And _
                                           (Not .ShiftClosed) And _
                                           (Not (Shift.IsDeleted)) And _
                                           (Shift.BorrowState = 0) And _
                                           (.fkRDEnd > 0) And _
                                           (.fkRDStart > 0))


                ' The break PDF button is enabled only while BorrowState is below 1.
                btnBreakTime.Enabled = (.BorrowState < 1)


                ' For a vehicle lent out, the driver name set above is replaced by "[extern]";
                ' states not listed hide the borrow label, as in the normal case.
                Select Case .BorrowState
                    Case TmxDispFhtItem.TrvelListType.Borrow_Out
                        lblBorrow.Text = "Fahrzeug ist verliehen!"
                        lblBorrow.Visible = True
                        lblFhr.Text = "[extern]"
                    Case TmxDispFhtItem.TrvelListType.Normal
                        lblBorrow.Visible = False
                    Case TmxDispFhtItem.TrvelListType.Borrow_In
                        lblBorrow.Text = "Leihtaxe (Ersatzfahrzeug)"
                        lblBorrow.Visible = True
                    Case Else
                        lblBorrow.Visible = False

                End Select


            End With

            Dim ItemHead As TmxCcListRow
            Dim Item As TmxCcListItem

            ' The first list row marks the shift start: its label and start date, with empty cells
            ' for the remaining columns.
            With lvwSel
                .Rows.Clear()
                ItemHead = .Rows.Add
                ItemHead.Add("Schichtbeginn")
                ItemHead.Add(Shift.StartDate.Date)
                ItemHead.Add("")
                ItemHead.Add("")
                ItemHead.Add("")
                ItemHead.Add("")
                ItemHead.Add("")
                ItemHead.Add("")


                ' Pre is the end of the previous counted record, starting at the shift start, and
                ' each row's gap is its start minus Pre. Example: shift start 06:00 and a trip
                ' from 06:10 to 06:30 give gap 00:10 and duration 00:20; a next trip starting at
                ' 06:45 gets gap 00:15.
                Pre = Shift.StartDate.Date
                Dim ZeitDif As System.TimeSpan
                With lvwSel
                    Dim NegTime As Boolean = False

                    SumTime = New Timespan(0)
                    ' SumPrice restarts from zero to total the listed fares; the booking-item sum
                    ' was already written to lblZuAb above, so that write must stay before this
                    ' reset.
                    SumPrice = 0
                    Dim TmpTime As Timespan

                    ' Zeitdiff zw. Zweiten und Ersten Datensatz


                    Dim CalLst As Integer = -1
                    ' NullCnt counts the added trip rows; because the shift-start row has index 0,
                    ' the n-th trip row has index n, which lets CalLst store NullCnt directly as
                    ' the row to select.
                    Dim NullCnt As Integer = 0
                    TourCnt = 0
                    Dim AddBkClr As Boolean = False

                    Dim BackCol As System.Drawing.Color
                    Dim SumEmptyKm As Decimal
                    Dim SumCAllKm As Decimal
                    Dim IsEmptyRow As Boolean


                    For Each ItemTrip As TmxTripItem In Shift.TripCol
                        AddBkClr = False

                        ' Records of type 210 and 211 get no row and affect no sum, gap or tour
                        ' count.
                        If (ItemTrip.RdType <> CShort(210)) AndAlso _
                            (ItemTrip.RdType <> CShort(211)) Then
                            ZeitDif = ItemTrip.Start.Subtract(Pre)
                            TmpTime = ItemTrip.End.Subtract(ItemTrip.Start)

                            ' A type 212 record does not move Pre, so the gap of the following row
                            ' is measured from the record before it.
                            If ItemTrip.RdType <> CShort(212) Then Pre = ItemTrip.End

                            ItemHead = .Rows.Add
                            NullCnt += 1

                            ' Only types 120 and 320 count as tours; the count is shown only when
                            ' the shift lacks a start or end record.
                            If (ItemTrip.RdType = CShort(120)) Or _
                            (ItemTrip.RdType = CShort(320)) Then TourCnt += 1
                            If (_SelFhtID > 0) AndAlso (ItemTrip.IDint32 = _SelFhtID) Then CalLst = NullCnt

                            ' The form's own Text holds each row label while it is built, so after
                            ' filling, the form caption holds the label of the last listed record,
                            ' or is empty if its type matched no case.
                            Me.Text = String.Empty


                            Select Case ItemTrip.RdType
                                Case CShort(1)
                                    Me.Text = "Transaktion (TIM)"
                                Case CShort(2)
                                    Me.Text = "Report (TIM)"
                                Case CShort(100)
                                    Me.Text = "Initialisierung (TIM)"
                                Case CShort(101)
                                    Me.Text = "Schichtbeginn"
                                Case CShort(102)
                                    Me.Text = "Schichtende"
                                Case CShort(103)
                                    Me.Text = "Schichtsummen"
                                Case CShort(120)
                                    Me.Text = "Fahrt (Taxameter)"
                                Case CShort(201)
                                    Me.Text = "Pause (Taxameter)"
                                Case CShort(202)
                                    Me.Text = "Sonderfahrt"
                                Case CShort(203)
                                    Me.Text = "Leerfahrt"
                                Case CShort(204)
                                    Me.Text = "Zwischenschichtfahrt"
                                Case CShort(205)
                                    Me.Text = "Zusatzschichtdaten (TEX)"

                                Case CShort(206)
                                    Me.Text = "Zusatzfahrtdaten (TEX)"

                                Case CShort(210)
                                    Me.Text = "Statusänderung (TEX)"
                                Case CShort(211)
                                    Me.Text = "Positonsmeldung (TEX)"
                                Case CShort(212)
                                    Me.Text = "Stromausfall"
                                Case CShort(213)
                                    Me.Text = "Fahrer abwesend"
                                Case CShort(301)
                                    Me.Text = "Schichtbeginn (TMX)"
                                Case CShort(302)
                                    Me.Text = "Schichtende (TMX)"
                                Case CShort(303)
                                    Me.Text = "Schichtsummen (TMX)"
                                Case CShort(320)
                                    Me.Text = "Fahrt (manuell / Client)"
                                Case CShort(321)
                                    Me.Text = "Pause (mauell /Client)"
                                Case CShort(401)
                                    Me.Text = "Pause (App / Portal)"
                                Case CShort(420)
                                    Me.Text = "Fahrt (App / Portal)"
                                Case CShort(999)
                                    Me.Text = "Sonderdatensatz"
                                Case 999999
                                    Me.Text = "Gelöschtes Ereignis"
                            End Select
                            ' Pauses of type 201, 321 and 401 shorter than 15 minutes, e.g. a
                            ' 12-minute pause, get " ZU KURZ!!" appended to their label.
                            If (ItemTrip.RdType = CShort(201)) Or _
                                (ItemTrip.RdType = CShort(321)) Or _
                                (ItemTrip.RdType = CShort(401)) Then
                                If ItemTrip.End.Subtract(ItemTrip.Start).TotalMinutes < 15 Then
                                    Me.Text = Me.Text & " ZU KURZ!!"
                                End If
                            End If

                            Item = ItemHead.Add(Me.Text)


                            ' Row colour: dark green for 201, 213, 321 and 401, dark red for 202
                            ' and red for 212; only red and dark green rows are also set in bold
                            ' by the loop below.
                            Select Case ItemTrip.RdType
                                Case CShort(201), CShort(213), CShort(321), CShort(401)
                                    AddBkClr = True
                                    BackCol = Color.DarkGreen
                                Case CShort(202)
                                    AddBkClr = True
                                    BackCol = Color.DarkRed
                                Case CShort(212)
                                    AddBkClr = True
                                    BackCol = Color.Red
                            End Select

                            ItemHead.Add(ItemTrip.Start)
                            ItemHead.Add(ItemTrip.End)


                            ' Gap column: type 212 rows show "--:--"; a negative gap shows "(!)
                            ' --.--" and sets NegTime, which later replaces the gap total.
                            If (ItemTrip.RdType <> CShort(212)) Then
                                NegTime = NegTime Or (ZeitDif.Ticks < 0)

                                If ZeitDif.Ticks < 0 Then
                                    ItemHead.Add("(!) --.--")
                                Else
                                    ItemHead.Add(FormatTimeSpan(ZeitDif))
                                End If
                            Else
                                ItemHead.Add("--:--")
                            End If
                            ' FormatTimeSpan leaves out the day count when it is zero.
                            ItemHead.Add(FormatTimeSpan(TmpTime))
                            ' Empty kilometres of zero or more are shown and summed; IsEmptyRow
                            ' records that at least one row had such a value, and without one the
                            ' footer shows "-,-".
                            If (ItemTrip.kmEmpty >= 0) Then
                                ItemHead.Add(ItemTrip.kmEmpty.ToString("#,##0.0"))
                                IsEmptyRow = True
                                SumEmptyKm += ItemTrip.kmEmpty
                            Else
                                ItemHead.Add("-,-")
                            End If

                            ' Occupied kilometres above zero are always shown; a zero or negative
                            ' value shows "-,-" for types 200–299, 321 and 401 and the raw value
                            ' for every other type.
                            If ItemTrip.kmOcc > 0 Then
                                ItemHead.Add(ItemTrip.kmOcc.ToString("#,##0.0"))
                            Else
                                If (ItemTrip.RdType > 199 And ItemTrip.RdType < 300) OrElse _
                                ItemTrip.RdType = 321 OrElse _
                                 ItemTrip.RdType = 401 Then
                                    ItemHead.Add("-,-")
                                Else
                                    ItemHead.Add(ItemTrip.kmOcc.ToString("#,##0.0"))
                                End If

                            End If

                            ItemHead.Add(ItemTrip.Price)

                            ' Type 212 rows are listed but left out of the gap, duration,
                            ' occupied-km and fare sums; empty kilometres were already summed
                            ' above whatever the type.
                            If (ItemTrip.RdType <> CShort(212)) Then

                                SumWait = SumWait.Add(ZeitDif)
                                SumTime = SumTime.Add(TmpTime)

                                SumCAllKm += ItemTrip.kmOcc

                                SumPrice += ItemTrip.Price

                            End If

                            If AddBkClr Then
                                For Each ItemRow As TmxCcListItem In ItemHead
                                    ItemRow.FontColor = BackCol
                                    ItemRow.UseStandardColor = False
                                    If (BackCol = Color.Red) Or _
                                        (BackCol = Color.DarkGreen) Then
                                        ItemRow.Font = New Font(.Font, FontStyle.Bold)
                                        ItemRow.UseStandardFont = False
                                    End If
                                Next
                            End If

                            ' Column 3 is the gap column; a negative gap greys and bolds that
                            ' cell, on top of any row colour applied just before.
                            If ZeitDif.Ticks < 0 Then
                                With ItemHead.ListItem(3)
                                    .FontColor = Color.Gray
                                    .UseStandardColor = False
                                    .Font = New Font(lvwSel.Font, FontStyle.Bold)
                                    .UseStandardFont = False
                                End With
                            End If

                        End If
                    Next
                    ' The closing row is added only when an end record exists; its date goes into
                    ' the Ende column, not the Start column.
                    If (Shift.fkRDEnd > -1) Then
                        ItemHead = lvwSel.Rows.Add

                        ItemHead.Add("Schichtende")
                        ItemHead.Add("")

                        ItemHead.Add(Shift.EndDate.Date)
                        ItemHead.Add("")
                        ItemHead.Add("")
                        ItemHead.Add("")
                        ItemHead.Add("")
                        ItemHead.Add("")
                    End If


                    ' A negative gap anywhere makes the gap total meaningless, so "(!) --,--" is
                    ' shown instead of the sum.
                    If NegTime Then
                        .Footers(3).Text = "(!) --,--"
                    Else
                        .Footers(3).Text = FormatTimeSpan(SumWait)

                    End If
                    .Footers(4).Text = FormatTimeSpan(SumTime)
                    If IsEmptyRow Then
                        .Footers(5).Text = SumEmptyKm.ToString("#,##0.0")
                    Else
                        .Footers(5).Text = "-,-"

                    End If

                    .Footers(6).Text = SumCAllKm.ToString("#,##0.0")
                    .Footers(7).Text = SumPrice.ToString("#,##0.00")


                    ' Zahlen.....................................................

                    If (Shift.fkRDStart < 0) Or _
                        (Shift.fkRDEnd < 0) Then
                        ' For a shift missing its start or end record, the header labels are
                        ' rebuilt from the list: occupied km and tour count come from the sums
                        ' above, while total km and turnover per km are shown as unknown.
                        lblKmBes.Text = SumCAllKm.ToString("#,##0.0")
                        lblKmTot.Text = "--,--"
                        lblTour.Text = TourCnt.ToString("#,##0")
                        lblUmsKm.Text = "--,--"

                        Dim km As Decimal = 0

                        Try
                            ' Turnover per hour for such a shift is the fare sum times 3600 over
                            ' the seconds from the first entry's start to the last entry's end in
                            ' TripCol, including types that got no row; an empty collection or a
                            ' zero span falls to the catch.
                            km = (SumPrice * 3600D) / CDec((Shift.TripCol(Shift.TripCol.Count - 1).End.Subtract(Shift.TripCol(0).Start)).TotalSeconds)
                            lblUmsStd.Text = km.ToString("#,##0.00")
                        Catch ex As Exception
                            lblUmsStd.Text = "--,--"
                        End Try
                        'Umsatz / Std.

                    End If
                    ' Set only when a trip with ID TmxSelTripID was listed; if that ID appears
                    ' more than once, the last match is selected.
                    If CalLst > -1 Then
                        .SelectedIndex = CalLst
                    End If
                End With

            End With
        Catch ex As Exception
            FillData = False
        Finally
            ' Runs on success and failure alike, so whatever was added before an error is painted
            ' too.
            lvwSel.Redraw()
        End Try
    End Function

    ''' <summary>
    ''' Reads Data line by line and builds a TmxSpecialBookData from each line that, trimmed and
    ''' compared case-insensitively, starts with TypePrefix; the last such line wins and is passed
    ''' untrimmed. Returns Nothing when no line matches or on any error, including a Nothing Data,
    ''' which StringReader rejects.
    ''' </summary>
    Private Function GetAddBkData(ByVal Data As String) As TmxSpecialBookData
        Try
            Dim TypeID As String = TmxSpecialBookData.TypePrefix
            Dim Sreader As System.IO.StringReader
            Dim ZeileGel As String
            Dim BkDetails As TmxSpecialBookData = Nothing

            Sreader = New System.IO.StringReader(Data)

            ZeileGel = Nothing
            Do
                ZeileGel = Sreader.ReadLine
                If Not (String.IsNullOrEmpty(ZeileGel)) Then
                    If ZeileGel.Trim.ToLower.StartsWith(TypeID.ToLower) Then

                        BkDetails = New TmxSpecialBookData(ZeileGel)

                    End If
                End If
            Loop Until (ZeileGel Is Nothing)

            Return BkDetails

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Formats as hours and minutes, prefixed with the day count and a space when the count is
    ''' above zero: 1 day 2 h 5 min gives "1 02:05", 3 h 7 min gives "03:07". Seconds are dropped.
    ''' </summary>
    Private Function FormatTimeSpan(ByVal TS As TimeSpan) As String
        Try
            Dim Days As Integer = TS.Days
            Dim Hrs As Integer = TS.Hours
            Dim Min As Integer = TS.Minutes
            Dim TimeStr As String = String.Empty

            If Days > 0 Then TimeStr &= Days.ToString
            If TimeStr.Length > 0 Then TimeStr &= " "
            TimeStr &= Hrs.ToString("00")
            TimeStr &= ":" & Min.ToString("00")

            Return TimeStr
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region

#Region " Public Methods"
    ''' <summary>
    ''' The setter ignores the value it is given and always applies the standard window background,
    ''' so any colour assigned to this form ends up as that colour.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = tmxGuiColors.CtrlWindowBackground
        End Set
    End Property

#End Region

#Region " Event-Handler"
    ''' <summary>
    ''' The subscriber fills ArgNext; a returned shift replaces the current one and is shown. Both
    ''' navigation buttons take their state from the arguments even when no shift came back.
    ''' </summary>
    Private Sub tmxBtnNext_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles tmxBtnNext.QuavitoCtrlEvent
        Dim ArgNext As New ShiftNavEventArgs

        RaiseEvent TmxNavNext(Me, ArgNext)
        If Not (ArgNext.Shift Is Nothing) Then
            _ShiftData = ArgNext.Shift
            FillData(_ShiftData)
        End If
        tmxBtnNext.Enabled = ArgNext.NextEnabled
        tmxBtnPrev.Enabled = ArgNext.PrevEnabled

    End Sub



    ''' <summary>
    ''' Same flow as the next-shift handler, using TmxNavPrev.
    ''' </summary>
    Private Sub tmxBtnPrev_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles tmxBtnPrev.QuavitoCtrlEvent
        Dim ArgPrev As New ShiftNavEventArgs

        RaiseEvent TmxNavPrev(Me, ArgPrev)
        If Not (ArgPrev.Shift Is Nothing) Then
            _ShiftData = ArgPrev.Shift
            FillData(_ShiftData)
        End If
        tmxBtnNext.Enabled = ArgPrev.NextEnabled
        tmxBtnPrev.Enabled = ArgPrev.PrevEnabled

    End Sub

    ''' <summary>
    ''' Opens the booking-item details of the current shift modally, but only when the account right
    ''' check passes.
    ''' </summary>
    Private Sub tmxBtnDet_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles tmxBtnDet.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Drv\Account") Then Exit Sub

        Dim FrmTmp As frmShiftBookDets
        FrmTmp = New frmShiftBookDets
        FrmTmp.QuavitoInitControl(_ShiftData.BookItemCol)
        FrmTmp.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Asks for confirmation first, and only Yes continues; then the shift sheet PDF is requested
    ''' by shift ID, saved and opened.
    ''' </summary>
    Private Sub tmxBtnPrn_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles tmxBtnPrn.QuavitoCtrlEvent
        Dim ReturnDialog As MsgBoxResult

        ReturnDialog = _
            TmxMsgBox.ShowYesNo(Me, _
                    "Der Ausdruck eines Schichtzettels bedeutet gleichzeitig einen Schichtabschluß!" & _
                    vbNewLine & _
                    "Abgeschlossene Schichten können nicht weiter bearbeitet werden, es können" & _
                    vbNewLine & _
                    "nach Abschluß auch keine Zu- und Abschreibungen mehr vorgenommen werden." & _
                    vbNewLine & _
                    vbNewLine & _
                    "DER SCHICHTABSCHLUSS KANN NICHT MEHR RÜCKGÄNGIG GEMACHT WERDEN!" & _
                    vbNewLine & _
                    vbNewLine & _
                    "Wollen Sie dennoch den Schichtzettel drucken?", _
                                    "!!! -> Sicherheitsabfrage <- !!!", _
                                    ucTmxMsg.SymbolMode.Qustion)



        If ReturnDialog <> MsgBoxResult.Yes Then Exit Sub

        Me.Refresh()
        Dim Success As Boolean = False
        Dim DocPath As String = String.Empty

        Dim TmxDtakPath As TmxDataPathHandler
        TmxDtakPath = New TmxDataPathHandler(True)
        TmxDtakPath.Owner = Me

        ' The export right is checked only after the confirmation, so a user without that right
        ' still sees the warning first.
        If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\PDF\ShtPdf") Then Exit Sub


        Try
            Cursor = Cursors.WaitCursor

            With _GtwAcc

                If .GetPdfOFShift(_ShiftData.IDint32) Then
                    If .HasResult Then

                        ' Zielordner synchronisieren / Anlegen...
                        Dim SlashPos As Integer
                        Dim ObjectNr As String
                        Dim ConzNr As String

                        SlashPos = _ShiftData.VehicleInfo.IndexOf("/")

                        If SlashPos > -1 Then
                            ObjectNr = _ShiftData.VehicleInfo.Substring(0, SlashPos).Trim
                            ConzNr = _ShiftData.VehicleInfo.Substring(SlashPos + 1, _ShiftData.VehicleInfo.Length - SlashPos - 1).Trim
                        Else
                            ObjectNr = _ShiftData.VehicleInfo
                            ConzNr = _ShiftData.VehicleInfo
                        End If

                        ObjectNr = ObjectNr.Replace("-", "")
                        ObjectNr = ObjectNr.Replace(" ", "_")

                        ' Target path: DirPdfOutShifts, a subfolder named by the abbreviated month
                        ' name of the shift start in the current culture, then "SZ_" + licence +
                        ' "_" + object number + "_" + start time as yyyy_MM_dd_HHmmss + ".PDF".
                        ' The object number loses its dashes and has its spaces turned into
                        ' underscores, so "1 2-3" becomes "1_23".
                        Dim ZielOrd As String = MonthName(_ShiftData.StartDate.Date.Month, True) & Path.DirectorySeparatorChar

                        DocPath = _GtwAcc.DirPdfOutShifts & ZielOrd & "SZ_" & _
                            ConzNr & "_" & ObjectNr & "_" & _
                            _ShiftData.StartDate.Date.ToString("yyyy\_MM\_dd\_HHmmss") & ".PDF"

                        ' The result is cast to a byte array here; any exception in this block is
                        ' swallowed and leaves Success False, so nothing is opened.
                        Success = TmxDtakPath.WriteFile(CType(.Result, Byte()), DocPath)

                    End If
                End If
            End With

        Catch ex As Exception
        Finally
            Cursor = Cursors.Default

        End Try

        ' Opens the saved PDF with the program associated with the file; if that fails, an error
        ' box names the path.
        If Success Then
            Try
                '...Über Fehler hinweghobeln.....
                System.Diagnostics.Process.Start(DocPath)
            Catch ex As Exception

                Dim Sstr As String
                Sstr = "Die PDF-Datei" & vbNewLine & vbNewLine & """" & DocPath & _
                    """" & _
                    vbNewLine & vbNewLine & "kann nicht geöffnet werden. Sie ist entweder beschädigt " & _
                    "oder nicht mehr vorhanden oder es muß ein geeignetes Leseprogramm installiert werden!"

                TmxMsgBox.ShowError(Me, "Anzeigefehler", Sstr)

            End Try
        End If

    End Sub


    ''' <summary>
    ''' Opens the counter dialog for the current shift with this form's background, and always
    ''' disposes it afterwards; exceptions are swallowed.
    ''' </summary>
    Private Sub tmxBtnZhl_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles tmxBtnZhl.QuavitoCtrlEvent
        If Not (_ShiftData Is Nothing) Then
            Dim FrmTmp As frmShtZhlr
            FrmTmp = Nothing

            Try
                FrmTmp = New frmShtZhlr

                With FrmTmp
                    .ShowInTaskbar = False
                    If Not _ShiftData Is Nothing Then
                        .BackColor = Me.BackColor
                        .TmxInitControl(_ShiftData)
                        .StartPosition = FormStartPosition.CenterParent
                        .ShowDialog(Me)
                    End If
                End With
            Catch ex As Exception
            Finally
                If FrmTmp IsNot Nothing Then FrmTmp.Dispose()
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Labels whose background differs from the form's are treated as display fields and get the
    ''' display colours, while labels matching the form background stay as they are. Only direct
    ''' children of the form are visited, not labels inside containers.
    ''' </summary>
    Private Sub frmShiftInfo_02_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = tmxGuiColors.CtrlWindowBackground

        Dim ctrlLoop As Control
        Dim ctrTextBox As Label


        For Each ctrlLoop In Me.Controls
            If TypeOf ctrlLoop Is Label Then
                ctrTextBox = DirectCast(ctrlLoop, Label)
                If ctrTextBox.BackColor <> Me.BackColor Then
                    ctrTextBox.BackColor = tmxGuiColors.CtrlLabelDisplBack
                    ctrTextBox.ForeColor = tmxGuiColors.CtrlLabelDisplFore
                End If
                ctrTextBox = Nothing
            End If
        Next
    End Sub


    ''' <summary>
    ''' After the special-handling right check, sends the current shift's ID, the current time and
    ''' the two checkbox states to ShiftEditType; success raises TmxShiftStateChanged.
    ''' </summary>
    Private Sub btnTmxSetStates_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles btnTmxSetStates.QuavitoCtrlEvent
        _GtwAcc.OwnerControl = Me
        If Not _GtwAcc.HandleRight("FtClt\1.0\Shift\HdlSpec") Then Exit Sub

        If _GtwAcc.ShiftEditType(_ShiftData.IDint32, Now, _
                                 chkWrkst.Checked, ChkTmWchsl.Checked) Then
            RaiseEvent TmxShiftStateChanged(Me, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' The break-sheet PDF is guarded by its own export right.
    ''' </summary>
    Private Sub btnBreakTime_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles btnBreakTime.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\PDF\BrkPdf") Then Exit Sub

        GetBreakPDF()
    End Sub


    ''' <summary>
    ''' Opens the driver-change dialog for the current shift, disposes it once it closes, and raises
    ''' TmxShiftStateChanged only when it returned OK.
    ''' </summary>
    Private Sub btnChngeDrv_TmxCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles btnChngeDrv.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Shift\ChgeDrv") Then Exit Sub


        Dim FrmDrvChg As frmChngDrv
        FrmDrvChg = New frmChngDrv

        Dim RstDiaBtn As DialogResult

        With FrmDrvChg
            .ShowInTaskbar = False
            .WindowState = FormWindowState.Normal
            .StartPosition = FormStartPosition.CenterParent
            .ShowInTaskbar = False
            .QuavitoInitControl(_GtwAcc, _ShiftData)
            RstDiaBtn = .ShowDialog(Me)
            .Dispose()
        End With

        FrmDrvChg = Nothing

        Me.Refresh()
        If RstDiaBtn = Windows.Forms.DialogResult.OK Then
            RaiseEvent TmxShiftStateChanged(Me, New EventArgs)
        End If

    End Sub

#End Region

#Region " Private functions"

    ''' <summary>
    ''' Requests the break sheet for the current shift and writes it under the fixed name
    ''' "Pausenzettel.PDF" in the shift output folder, so every call targets the same path. Any
    ''' failure outside the display step is shown as an unexpected error.
    ''' </summary>
    Private Sub GetBreakPDF()
        Try
            Dim OutFileName As String = "Pausenzettel.PDF"
            Dim PreResult As Boolean
            With _GtwAcc

                If .GetPdfForShiftBreaks(_ShiftData.IDint32.ToString) Then
                    If .HasResult Then
                        ' A result typed "BLOB!PDF" (case-insensitive) is a string handed to
                        ' BlobMove; any other result is treated as the PDF bytes and written
                        ' through TmxSaveData, which counts as success only when it returns OK.
                        If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                            PreResult = .BlobMove(CStr(.Result), _GtwAcc.DirPdfOutShifts & OutFileName)
                        Else

                            Dim FileDat As TmxSaveData
                            Dim Stream1 As MemoryStream
                            FileDat = New TmxSaveData
                            Stream1 = New MemoryStream(CType(.Result, Byte()))

                            PreResult = (FileDat.SaveData(Stream1, _GtwAcc.DirPdfOutShifts & OutFileName) = Windows.Forms.DialogResult.OK)
                        End If
                    End If
                End If

            End With

            If PreResult Then
                Try
                    Dim FInfo As FileInfo
                    FInfo = New FileInfo(_GtwAcc.DirPdfOutShifts & OutFileName)

                    ' The file is checked before opening so a missing file gets a hint instead of
                    ' a failed launch; a launch failure suggests installing a PDF reader.
                    If FInfo.Exists Then
                        System.Diagnostics.Process.Start(_GtwAcc.DirPdfOutShifts & OutFileName)
                    Else
                        Dim Msg As String
                        Msg = "Die Datei " & vbNewLine & vbNewLine & _GtwAcc.DirPdfOutShifts & _
                            OutFileName & vbNewLine & vbNewLine & _
                            "existisiert nicht (mehr) oder wurde nicht erstellt."

                        TmxMsgBox.ShowHint(Me, Msg, "Datei nicht verfügbar")

                    End If

                Catch ex As Exception
                    Dim Msg As String
                    Msg = "Die Datei " & vbNewLine & vbNewLine & _GtwAcc.DirPdfOutShifts & _
                        OutFileName & vbNewLine & vbNewLine & _
                        "kann nicht angezeigt werden. Installieren Sie ggf. ein" & vbNewLine & _
                        "geeignetes Anzeige-/Leseprogramm (z.B. Adobe Acrobat Reader)"

                    TmxMsgBox.ShowHint(Me, Msg, "Fehler bei der Anzeige", ucTmxMsg.SymbolMode.Fehler)


                End Try
            End If
        Catch ex As Exception
            TmxMsgBox.ShowError(Me, "Verarbeitungsfehler", "Ein Fehler trat unerwartet auf", "ucShiftInfoSel.GetBreakPDF", ex, ucTmxMsg.SymbolMode.Exception)

        End Try

    End Sub

#End Region

End Class
