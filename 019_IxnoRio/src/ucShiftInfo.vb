' Shows one shift at a time from a shift collection: a header of labels, plus an event list with
' column totals, and buttons to step between shifts. The constructor builds eight header columns
' and eight matching footer columns on lvwSel. FillData relies on that layout, writing eight cells
' per row and totals into footers 3 to 7. QuavitoInitControl must run before any navigation,
' because it stores the collection, selects the last shift and fills the view. The Next and Prev
' buttons go through Navigation, which moves _SelIndex, clamps it, sets the button states and
' calls FillData again for the new shift.
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.Gui

Partial Public Class ucShiftInfo
    ''' <summary>
    ''' Gateway access handed in by QuavitoInitControl and held for the control's lifetime.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    ''' <summary>
    ''' Index into _ShiftData of the shift currently shown; -1 means no shift is shown, as when the
    ''' collection is empty.
    ''' </summary>
    Private _SelIndex As Integer = 0
    ''' <summary>
    ''' Shift collection passed to QuavitoInitControl; Navigation indexes into it, so it must be set
    ''' before any button is used.
    ''' </summary>
    Private _ShiftData As QuavitoShiftCol

    ''' <summary>
    ''' Builds the list layout once: eight header columns, then eight footer columns in the same
    ''' order and widths, so footer index n sits under header n.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim col As QuavitoCcListColumn

        '*** This call is required by the Windows Form Designer.
        InitializeComponent()
        '*** Add any initialization after the InitializeComponent() call.
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
        Me.Size = New Size(900, 650)

        '*** Liste des logs initialisieren...
        With CType(lvwSel, ccQuavitoList)
            ' Columns in order are event type, start, end, gap since previous event, duration,
            ' empty km, occupied km and price; FillData adds row cells in exactly this order.
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 150
                .ColumnName = "Art"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Ereignisart"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Start"
                .ColumnDataType = quavitoCciListDataTypes.DateTimeColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Beginn"
                .DataFormat = "dd/MM/ HH:mm"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Ende"
                .ColumnDataType = quavitoCciListDataTypes.DateTimeColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Ende"
                .DataFormat = "dd/MM/ HH:mm"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 120
                .ColumnName = "Warte"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = "Zwischenzeit"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Dauer"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Dauer"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 80
                .ColumnName = "lkm"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = "Leer-Km"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Bkm"
                .ColumnDataType = quavitoCciListDataTypes.FloatField2
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .DataFormat = "#,##0.0"
                .Text = "Besetzt-Km"
            End With
            .Headers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Preis"
                .ColumnDataType = quavitoCciListDataTypes.FloatField2
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .DataFormat = "#,##0.00"
                .Text = "Fahrpreis"
            End With
            .Headers.Add(col)

            ' Footers mirror the headers one to one; FillData writes totals by index into footers
            ' 3 to 7 (gap, duration, empty km, occupied km, price), while footer 2 carries the
            ' fixed "Summen:" caption.
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 150
                .ColumnName = "Art"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = ""
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Start"
                .ColumnDataType = quavitoCciListDataTypes.DateTimeColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = ""
                .DataFormat = "dd/MM/ HH:mm"
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Ende"
                .ColumnDataType = quavitoCciListDataTypes.DateTimeColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = "Summen:"
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 120
                .ColumnName = "Warte"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = ""
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Dauer"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = ""
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 80
                .ColumnName = "lkm"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = ""
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Bkm"
                .ColumnDataType = quavitoCciListDataTypes.TextColumn
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = ""
            End With
            .Footers.Add(col)
            col = New QuavitoCcListColumn
            With col
                .ColumnWidth = 100
                .ColumnName = "Preis"
                .ColumnDataType = quavitoCciListDataTypes.FloatField2
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .DataFormat = "#,##0.00"
                .Text = ""
            End With
            .Footers.Add(col)
        End With
    End Sub

    ''' <summary>
    ''' The setter ignores the value passed in and always reapplies the window background colour, so
    ''' the control's background cannot be changed from outside, including by the designer.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
        End Set
    End Property

#Region " Interface Methods "

    ''' <summary>
    ''' Stores the gateway and shift data, styles the labels and shows the last shift in the
    ''' collection. Returns True unless an exception occurs, for example when Data is Nothing, in
    ''' which case it returns False and the view may be only partly set up.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess, _
                                   ByVal Data As QuavitoShiftCol) As Boolean
        Try
            QuavitoInitControl = True
            ' Labels whose back colour already equals the control's are left as they are; any
            ' other label is restyled as a display field.
            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Label Then
                    With CType(ctrl, Label)
                        If .BackColor <> Me.BackColor Then
                            .BackColor = quavitoGuiColors.CtrlLabelDisplBack
                            .ForeColor = quavitoGuiColors.CtrlLabelDisplFore
                        End If
                    End With
                End If
            Next
            _GtwAcc = GtwAcc
            _ShiftData = Data
            ' Starts on the last shift. With 3 shifts the index is 2, Next is disabled and Prev
            ' enabled; with 1 shift the index is 0 and both are disabled; with none it is -1 and
            ' nothing is filled.
            _SelIndex = _ShiftData.Count - 1
            If _SelIndex < 1 Then
                Me.quavitoBtnNext.Enabled = False
                Me.quavitoBtnPrev.Enabled = False
            Else
                Me.quavitoBtnNext.Enabled = False
                Me.quavitoBtnPrev.Enabled = True
            End If
            If _SelIndex > -1 Then
                FillData(_ShiftData(_SelIndex))
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the summary labels and the event list for one shift, returning False if any step
    ''' throws. Shifts with both a start and an end record (fkRDStart and fkRDEnd above -1) take
    ''' their km, tour and rate figures from the shift object; for other shifts those labels are
    ''' overwritten at the end with totals summed from the listed events.
    ''' </summary>
    Private Function FillData(ByVal Shift As QuavitoShiftItem) As Boolean
        Try
            Dim ts As TimeSpan

            Dim tsAusToAll As New TimeSpan(0)
            Dim tsDauToAll As New TimeSpan(0)
            Dim kmEmpToAll As Decimal
            Dim kmOccToAll As Decimal

            Dim prf As Decimal = 0
            Dim tmp As Decimal = 0
            Dim fzg As String = String.Empty
            Dim konz As String = String.Empty

            Dim pos As Integer = 0
            Dim posSep As Integer

            With Shift
                ' VehicleInfo is split at the first slash: the part before becomes the upper-cased
                ' vehicle text, the part after becomes the konz text; without a slash both labels
                ' show the whole string.
                posSep = .VehicleInfo.IndexOf("/")
                If posSep > -1 Then
                    'quavito/xx
                    fzg = .VehicleInfo.Substring(0, posSep).Trim.ToUpper
                    konz = .VehicleInfo.Substring(posSep + 1, .VehicleInfo.Length - posSep - 1).Trim
                Else
                    konz = .VehicleInfo
                    fzg = .VehicleInfo
                End If
                lblFhr.Text = .InfoDriverName

                lblKennz.Text = fzg.ToUpper
                lblKmBes.Text = .KmBes.Difference.ToString("#,##0.0")
                lblKmTot.Text = .KmTot.Difference.ToString("#,##0.0")
                lblKonz.Text = konz
                lblStart.Text = .StartDate.Date.ToString("dd/MM/yyyy HH:mm")
                lblTour.Text = .Hirings.Difference.ToString("#,##0")
                If .fkRDStart > -1 And .fkRDEnd > -1 Then
                    lblEnde.Text = .EndDate.Date.ToString("dd/MM/yyyy HH:mm")
                    ' RecalcShift is called before any turnover value is read for a complete
                    ' shift.
                    .RecalcShift()
                    prf = .GetTotalTurnover
                    Dim r As Decimal = 0
                    Try
                        ' Turnover per total km; a zero km difference throws on Decimal division,
                        ' and the catch shows "--,--" instead.
                        r = .GetTotalTurnover / .KmTot.Difference
                        lblUmsKm.Text = r.ToString("#,##0.00")
                    Catch ex As Exception
                        lblUmsKm.Text = "--,--"
                    End Try
                    Try
                        ' Turnover per hour is turnover times 3600 divided by the shift length in
                        ' seconds, e.g. 150 over 18000 seconds (5 hours) gives 30.00; a
                        ' zero-length shift throws and shows "--,--".
                        r = (.GetTotalTurnover * 3600) / CDec((.EndDate.Date.Subtract(.StartDate.Date)).TotalSeconds)
                        lblUmsStd.Text = r.ToString("#,##0.00")
                    Catch ex As Exception
                        lblUmsStd.Text = "--,--"
                    End Try
                Else
                    lblEnde.Text = String.Empty
                    ' Without both boundary records the shown total comes from GetTotalSum, and
                    ' the per-km and per-hour rates stay blank unless recomputed further down.
                    prf = .GetTotalSum
                    lblUmsKm.Text = "--,--"
                    lblUmsStd.Text = "--,--"
                End If
                lblUms.Text = prf.ToString("#,##0.00")
            End With

            Dim row As QuavitoCcListRow = Nothing
            Dim itm As QuavitoCcListItem = Nothing
            ' Rows are cleared so that filling after navigation replaces the previous shift rather
            ' than appending to it.
            lvwSel.Rows.Clear()
            '******************************************************
            '*** Schichtbeginn...
            row = lvwSel.Rows.Add
            ' Leading pseudo-row for the shift start; it carries eight cells like every other row
            ' so the columns stay aligned.
            row.Add("Schichtbeginn")
            row.Add(Shift.StartDate.Date)
            row.Add("")
            row.Add("")
            row.Add("")
            row.Add("")
            row.Add("")
            row.Add("")
            '******************************************************

            Dim dat As Date = Shift.StartDate.Date
            ' dat holds the end of the last counted event, so each event's gap is its start minus
            ' that time; it begins at the shift start.
            Dim errDtOverb As Boolean = False
            Dim errNegt As Boolean = False
            Dim fntcolsetEr As Boolean = False
            Dim fntclr As Color = Nothing
            Dim tsDfrnc As TimeSpan
            ' prf is reused from here as the running price total for the footer, discarding the
            ' shift total it held before.
            prf = 0

            For Each ev As QuavitoTripItem In Shift.TripCol
                fntcolsetEr = False
                ' Types 210 and 211 are skipped entirely: no row, no totals, and dat is not
                ' advanced.
                If ev.RdType <> 210 And ev.RdType <> 211 Then
                    ts = ev.Start.Subtract(dat)
                    tsDfrnc = ev.End.Subtract(ev.Start)
                    ' A type 212 event does not move dat, so the next event's gap is still
                    ' measured from the last event before it.
                    If ev.RdType <> 212 Then
                        dat = ev.End
                    End If

                    row = lvwSel.Rows.Add
                    ' pos counts trips of types 120 and 320; it is only shown, as the tour count,
                    ' for incomplete shifts.
                    If ev.RdType = 120 Or ev.RdType = 320 Then pos += 1
                    ' The control's own Text property serves as the buffer for the event label; a
                    ' type not listed below leaves it empty.
                    Me.Text = String.Empty
                    Select Case ev.RdType
                        Case 1 : Me.Text = "Transaktion (TIM)"
                        Case 2 : Me.Text = "Report (TIM)"
                        Case 100 : Me.Text = "Initialisierung (TIM)"
                        Case 101 : Me.Text = "Schichtbeginn"
                        Case 102 : Me.Text = "Schichtende"
                        Case 103 : Me.Text = "Schichtsummen"
                        Case 120 : Me.Text = "Fahrt (Taxameter)"
                        Case 201 : Me.Text = "Pause (Taxameter)"
                        Case 202 : Me.Text = "Sonderfahrt"
                        Case 203 : Me.Text = "Leerfahrt"
                        Case 204 : Me.Text = "Zwischenschichtfahrt"
                        Case 205 : Me.Text = "Zusatzschichtdaten (TEX)"
                        Case 206 : Me.Text = "Zusatzfahrtdaten (TEX)"
                        Case 210 : Me.Text = "Statusänderung (TEX)"
                        Case 211 : Me.Text = "Positonsmeldung (TEX)"
                        Case 212 : Me.Text = "Stromausfall"
                        Case 213 : Me.Text = "Fahrer abwesend"
                        Case 301 : Me.Text = "Schichtbeginn (QUAVITO)"
                        Case 302 : Me.Text = "Schichtende (QUAVITO)"
                        Case 303 : Me.Text = "Schichtsummen (QUAVITO)"
                        Case 320 : Me.Text = "Fahrt (manuell / Client)"
                        Case 321 : Me.Text = "Pause (mauell /Client)"
                        Case 401 : Me.Text = "Pause (App / Portal)"
                        Case 420 : Me.Text = "Fahrt (App / Portal)"
                        Case 999 : Me.Text = "Sonderdatensatz"
                        Case 999999 : Me.Text = "Gelöschtes Ereignis"
                    End Select
                    ' Pauses of types 201, 321 and 401 shorter than 15 minutes get a warning
                    ' suffix; a 14-minute pause is flagged, a 15-minute one is not.
                    If ev.RdType = 201 Or _
                        ev.RdType = 321 Or ev.RdType = 401 Then
                        If ev.End.Subtract(ev.Start).TotalMinutes < 15 Then
                            Me.Text = Me.Text & " ZU KURZ!!"
                        End If
                    End If
                    itm = row.Add(Me.Text)

                    ' Pause and absence types are coloured dark green, 202 dark red and 212 red;
                    ' the colour is applied to the whole row only after all its cells exist.
                    Select Case ev.RdType
                        Case 201, 213, 401, 321
                            fntcolsetEr = True
                            fntclr = Color.DarkGreen
                        Case 202
                            fntcolsetEr = True
                            fntclr = Color.DarkRed
                        Case 212
                            fntcolsetEr = True
                            fntclr = Color.Red
                    End Select

                    row.Add(ev.Start)
                    row.Add(ev.End)
                    ' A negative gap, where an event starts before the previous one ended, sets
                    ' errDtOverb and shows a marker instead of a time; type 212 rows show no gap
                    ' at all.
                    If ev.RdType <> 212 Then
                        errDtOverb = errDtOverb Or (ts.Ticks < 0)
                        If ts.Ticks < 0 Then
                            row.Add("(!) --.--")
                        Else
                            row.Add(FormatTimeSpan(ts))
                        End If
                    Else
                        row.Add("--:--")
                    End If
                    row.Add(FormatTimeSpan(tsDfrnc))

                    ' Negative empty km show "-,-" and stay out of the total; zero or more is
                    ' listed and summed, including on type 212 rows.
                    If ev.kmEmpty >= 0 Then
                        row.Add(ev.kmEmpty.ToString("#,##0.0"))
                        kmEmpToAll += ev.kmEmpty
                    Else
                        row.Add("-,-")
                    End If
                    ' Occupied km above zero are always shown. Zero or less shows "-,-" for types
                    ' 200 to 299, 321 and 401, and the number otherwise; VB evaluates And before
                    ' Or, so the range test is grouped first.
                    If ev.kmOcc > 0 Then
                        row.Add(ev.kmOcc.ToString("#,##0.0"))
                    ElseIf ev.RdType > 199 And ev.RdType < 300 Or ev.RdType = 321 Or ev.RdType = 401 Then
                        row.Add("-,-")
                    Else
                        row.Add(ev.kmOcc.ToString("#,##0.0"))
                    End If
                    row.Add(ev.Price)
                    ' Type 212 rows are listed but left out of the gap, duration, occupied km and
                    ' price totals.
                    If ev.RdType <> 212 Then
                        tsAusToAll = tsAusToAll.Add(ts)
                        tsDauToAll = tsDauToAll.Add(tsDfrnc)
                        kmOccToAll += ev.kmOcc
                        prf += ev.Price
                    End If

                    ' Runs after all eight cells are added so every cell gets the colour; red and
                    ' dark green rows are also made bold, dark red ones are not.
                    If fntcolsetEr Then
                        For Each li As QuavitoCcListItem In row
                            li.FontColor = fntclr
                            li.UseStandardColor = False
                            If fntclr = Color.Red Or fntclr = Color.DarkGreen Then
                                li.Font = New Font(lvwSel.Font, FontStyle.Bold)
                                li.UseStandardFont = False
                            End If
                        Next
                    End If
                    ' Cell 3 is the gap column; a negative gap is drawn grey and bold on top of
                    ' any row colour.
                    If ts.Ticks < 0 Then
                        With row.ListItem(3)
                            .FontColor = Color.Gray
                            .UseStandardColor = False
                            .Font = New Font(lvwSel.Font, FontStyle.Bold)
                            .UseStandardFont = False
                        End With
                    End If
                End If
            Next

            ' The closing pseudo-row is added only when the shift has an end record.
            If Shift.fkRDEnd > -1 Then
                '******************************************************
                '*** Schichtende...
                row = lvwSel.Rows.Add
                row.Add("Schichtende")
                row.Add("")
                row.Add(Shift.EndDate.Date)
                row.Add("")
                row.Add("")
                row.Add("")
                row.Add("")
                row.Add("")
                '******************************************************
            End If

            ' Any negative gap replaces the gap total with a marker; the duration total is shown
            ' either way.
            If errDtOverb Then
                lvwSel.Footers(3).Text = "(!) --,--"
            Else
                lvwSel.Footers(3).Text = FormatTimeSpan(tsAusToAll)
            End If
            lvwSel.Footers(4).Text = FormatTimeSpan(tsDauToAll)
            If errNegt Then
                lvwSel.Footers(5).Text = "-,-"
            Else
                lvwSel.Footers(5).Text = kmEmpToAll.ToString("#,##0.0")
            End If
            lvwSel.Footers(6).Text = kmOccToAll.ToString("#,##0.0")
            lvwSel.Footers(7).Text = prf.ToString("#,##0.00")

            ' Incomplete shifts replace the figures set earlier: occupied km and tour count come
            ' from the listed events, while total km and the per-km rate are blanked.
            If Shift.fkRDStart < 0 Or Shift.fkRDEnd < 0 Then
                lblKmBes.Text = kmOccToAll.ToString("#,##0.0")
                lblKmTot.Text = "--,--"
                lblTour.Text = pos.ToString("#,##0")
                lblUmsKm.Text = "--,--"

                Dim r As Decimal = 0
                Try
                    ' The per-hour rate uses the span from the first TripCol entry's start to the
                    ' last one's end, including skipped types; an empty TripCol or a zero span
                    ' throws and shows "--,--".
                    r = (prf * 3600) / CDec((Shift.TripCol(Shift.TripCol.Count - 1).End.Subtract(Shift.TripCol(0).Start)).TotalSeconds)
                    lblUmsStd.Text = r.ToString("#,##0.00")
                Catch ex As Exception
                    lblUmsStd.Text = "--,--"
                End Try
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Redraw runs whether filling succeeded or failed, so a partial fill is still painted.
            lvwSel.Redraw()
        End Try
    End Function

    ''' <summary>
    ''' Formats as hh:mm, with a day count in front when the span has whole days: 1 day 2 h 5 min
    ''' gives "1 02:05", 90 minutes gives "01:30". Seconds are dropped, and a negative span gets no
    ''' day prefix, with its hours and minutes printed with minus signs, e.g. "-01:-30".
    ''' </summary>
    Private Function FormatTimeSpan(ByVal TS As TimeSpan) As String
        Try
            Dim d As Integer = TS.Days
            Dim h As Integer = TS.Hours
            Dim m As Integer = TS.Minutes
            Dim tmp As String = String.Empty
            If d > 0 Then
                tmp &= d.ToString
            End If
            If tmp.Length > 0 Then
                tmp &= " "
            End If
            tmp &= h.ToString("00")
            tmp &= ":" & m.ToString("00")
            Return tmp
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, _
                                           ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
    End Sub

#End Region

#Region " Page Navigation "

    Private Sub quavitoBtnNext_QuavitoCtrlEvent(ByVal Sender As Object, _
                                       ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnNext.QuavitoCtrlEvent
        Navigation(True)
    End Sub

    Private Sub quavitoBtnPrev_QuavitoCtrlEvent(ByVal Sender As Object, _
                                        ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnPrev.QuavitoCtrlEvent
        Navigation(False)
    End Sub


    ''' <summary>
    ''' Moves the selection by one and clamps it at the top end. The Select order matters: with one
    ''' shift, index 0 matches "Is &lt; 1" before it could match Count - 1.
    ''' </summary>
    Private Sub Navigation(ByVal ToNext As Boolean)
        If ToNext Then
            _SelIndex += 1
        Else
            _SelIndex -= 1
        End If
        If _SelIndex > (_ShiftData.Count - 1) Then _SelIndex = _ShiftData.Count - 1

        Dim yy As Boolean = False
        Select Case _SelIndex
            ' An index below zero is pinned to -1 and nothing is filled; Next stays enabled if
            ' there are shifts, so one click returns to index 0.
            Case Is < 0
                Me.quavitoBtnPrev.Enabled = False
                Me.quavitoBtnNext.Enabled = (_ShiftData.Count <> 0)
                _SelIndex = -1
            Case Is < 1
                Me.quavitoBtnPrev.Enabled = False
                Me.quavitoBtnNext.Enabled = (_ShiftData.Count <> 0)
                yy = True
            ' Last shift: Prev on, Next off. With 3 shifts, index 2 lands here and index 1 falls
            ' to Case Else with both buttons enabled.
            Case _ShiftData.Count - 1
                Me.quavitoBtnPrev.Enabled = (_ShiftData.Count <> 0)
                Me.quavitoBtnNext.Enabled = False
                yy = True
            Case Else
                Me.quavitoBtnPrev.Enabled = (_ShiftData.Count <> 0)
                Me.quavitoBtnNext.Enabled = (_ShiftData.Count <> 0)
                yy = True
        End Select
        ' FillData runs only for an index in range and a non-empty collection.
        If yy And _ShiftData.Count <> 0 Then FillData(_ShiftData(_SelIndex))
    End Sub

#End Region

End Class
