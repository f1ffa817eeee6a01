' Shows a vehicle activity list in a custom list control, with one status icon and one row per
' vehicle, and lets the user sort it and open shift details. QuavitoInitControl must run first: it
' stores the gateway access and defines the seven columns, whose order the header-click handler
' and FillList rely on by index. FillList loads the list from the gateway when passed Nothing,
' caches it in _FzgAktCol, sorts it in place by the current _DisplMode and rebuilds every row.
' Header clicks switch _DisplMode and re-render the cached list without reloading it, while the
' refresh button reloads from the gateway. A row double-click asks the gateway for that vehicle's
' shifts and opens them in a modal dialog.
Imports System.ComponentModel

Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.Gui

Partial Public Class ucFzgAktiv
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Gateway used for both the list load in FillList and the per-vehicle shift query on
    ''' double-click; it is Nothing until QuavitoInitControl has run, so neither path works before
    ''' that call.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region "Defines and Membervars"

    ''' <summary>
    ''' Sort modes in ascending/descending pairs (Aufw/Abw), numbered 0 to 13 in declaration order;
    ''' FillList maps each value to a comparer, and ToggleDispl relies on this numeric order.
    ''' </summary>
    Private Enum DisplMode
        KonzAufw
        KonzAbw
        KennzAufw
        KennzAbw
        FunkAufw
        FunkAbw
        TimAufw
        TimAbw
        DatumAufw
        DatumAbw
        FhrNmeAufw
        FhrNmeAbw
        FhrNrAufw
        FhrNrAbw
    End Enum

    Private _FirstCall As Boolean = True
    ''' <summary>
    ''' Current sort state; the header handler reads it to decide whether a click reverses the order
    ''' of the same column or starts a new column ascending.
    ''' </summary>
    Private _DisplMode As DisplMode = DisplMode.KonzAufw
    ''' <summary>
    ''' Cached activity list shared by FillList and the header handler; it starts as an empty list,
    ''' not Nothing, so a header click before the first gateway load renders no rows instead of
    ''' triggering a load.
    ''' </summary>
    Private _FzgAktCol As DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList = New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList()
    Private _DrawIntern As Boolean = False

#End Region

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'InitializeComponent() fügt Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground

    End Sub

    '##Marker: Attributes
#Region "Attributes"

    ''' <summary>
    ''' The setter ignores the assigned value and always reapplies the control's fixed background
    ''' colour, so designer or parent-form assignments cannot change it.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
        End Set
    End Property

#End Region

    '##Marker: Handle Data
#Region "Handle Data"

    ''' <summary>
    ''' Returns False if anything throws while the columns are built; the gateway reference is
    ''' stored first, so it may already be set even when the result is False.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean

        Dim Result As Boolean = True
        Try

            'Gateway-Zugriff setzen
            _GtwAcc = GtwAcc

            ' Resets the sort state to match the Konzession column's ascending SortMode set below,
            ' so the first header click on that column reverses it to descending.
            _DisplMode = DisplMode.KonzAufw

            Dim MyCol As QuavitoCcListColumn = Nothing
            With lvwSel
                'Spaltendefinitionen vornehmen
                .ColumnSpace = 10
                ' Column 0 (ColumnIDX 0). The header handler's Select Case on ColumnIDX assumes
                ' the order Konzession, Kennzeichen, Fahrer, Zeitpunkt, so adding or reordering
                ' columns here means updating that handler and the Add sequence in FillList.
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 120
                    .ColumnName = "Konzstat"
                    .ColumnDataType = quavitoCciListDataTypes.Integer
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Konzession"
                    .DataFormat = "####0"
                    .SortMode = QuavitoCcListSortMode.SdA01
                    .ColumnChecked = False
                End With
                .Headers.Add(MyCol)
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 130
                    .ColumnName = "Kennz"
                    .ColumnDataType = quavitoCciListDataTypes.AlphaNum
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Kennzeichen"
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.NotSortable
                    .ColumnChecked = False
                End With
                .Headers.Add(MyCol)
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 200
                    .ColumnName = "Fhr"
                    .ColumnDataType = quavitoCciListDataTypes.AlphaNum
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Fahrer"
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.NotSortable
                    .ColumnChecked = False
                End With
                .Headers.Add(MyCol)
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 130
                    .ColumnName = "Zeit"
                    .ColumnDataType = quavitoCciListDataTypes.DateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Zeitpunkt"
                    .DataFormat = "dd/MM/yy HH:mm"
                    .SortMode = QuavitoCcListSortMode.NotSortable
                End With
                .Headers.Add(MyCol)
                ' Column 4 shows the activity text; the header handler has no case for indexes 4
                ' to 6, so clicks there leave the sort mode unchanged.
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 130
                    .ColumnName = "Akt"
                    .ColumnDataType = quavitoCciListDataTypes.AlphaNum
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "letzte Aktivität"
                    .DataFormat = ""
                End With
                .Headers.Add(MyCol)
                ' Columns 5 and 6 receive either a Decimal rate or the placeholder "--,--" from
                ' FillList, depending on the activity type and whether the rate could be computed.
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 120
                    .ColumnName = "UmsPerKM"
                    .ColumnDataType = quavitoCciListDataTypes.Integer
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .DataFormat = "#,##0.00"
                    .Text = "Ums. / Km (€)"
                End With
                .Headers.Add(MyCol)
                MyCol = New QuavitoCcListColumn
                With MyCol
                    .ColumnWidth = 120
                    .ColumnName = "UmsPerStd"
                    .ColumnDataType = quavitoCciListDataTypes.Integer
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .DataFormat = "#,##0.00"
                    .Text = "Ums. / Std. (€)"
                End With
                .Headers.Add(MyCol)

            End With

        Catch ex As Exception
            Result = False
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Draws the control's border. Exceptions are swallowed so a failed draw never escapes the
    ''' paint event, and the Finally block always clears _DrawIntern.
    ''' </summary>
    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try

            Dim MySize As New System.Drawing.Rectangle
            MySize = Me.ClientRectangle

            ' Insets the rectangle by 1 pixel on each side because the 2-pixel pen is centred on
            ' the outline, which keeps the whole border inside the client area; for example, a
            ' 200x100 client gives the rectangle (1,1,198,98).
            MySize.X += 1
            MySize.Y += 1
            MySize.Height -= 2
            MySize.Width -= 2
            Using MyPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(MyPen, MySize)
            End Using

        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try
    End Sub

#End Region

    '##Marker: Handle LVW event
#Region "Handle LVW Events"

    ''' <summary>
    ''' e is ByRef, so the SortMode written to e is returned to the list control for its header
    ''' display. The actual row order comes from FillList, which re-sorts the cached list by
    ''' _DisplMode after the Select.
    ''' </summary>
    Private Sub lvwSel_QuavitoHeaderClicked(ByVal Sender As Object, ByRef e As QuavitoCcListHdrEventArgs) Handles lvwSel.QuavitoHeaderClicked
        ' For each of the first four columns, the other three of that group are marked NotSortable
        ' so only one header shows a sort state. A second click on the same column flips ascending
        ' and descending. Coming from any other column, the Case Else branch starts ascending: for
        ' example, from KonzAbw a click on Kennzeichen gives KennzAufw.
        Select Case e.Column.ColumnIDX
            Case 0 'Konzstat
                lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(2).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(3).SortMode = QuavitoCcListSortMode.NotSortable
                Select Case _DisplMode
                    Case DisplMode.KonzAufw
                        _DisplMode = DisplMode.KonzAbw
                        e.Column.SortMode = QuavitoCcListSortMode.SdD02
                        e.SortMode = QuavitoCcListSortMode.SdD02
                    Case DisplMode.KonzAbw
                        _DisplMode = DisplMode.KonzAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                    Case Else
                        _DisplMode = DisplMode.KonzAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                End Select
            Case 1 'Kennz
                lvwSel.Headers(3).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(2).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.NotSortable
                Select Case _DisplMode
                    Case DisplMode.KennzAufw
                        _DisplMode = DisplMode.KennzAbw
                        e.Column.SortMode = QuavitoCcListSortMode.SdD02
                        e.SortMode = QuavitoCcListSortMode.SdD02
                    Case DisplMode.KennzAbw
                        _DisplMode = DisplMode.KennzAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                    Case Else
                        _DisplMode = DisplMode.KennzAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                End Select
            Case 2 'Fhr
                lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(3).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.NotSortable
                Select Case _DisplMode
                    Case DisplMode.FhrNmeAufw
                        _DisplMode = DisplMode.FhrNmeAbw
                        e.Column.SortMode = QuavitoCcListSortMode.SdD02
                        e.SortMode = QuavitoCcListSortMode.SdD02
                    Case DisplMode.FhrNmeAbw
                        _DisplMode = DisplMode.FhrNmeAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                    Case Else
                        _DisplMode = DisplMode.FhrNmeAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                End Select
            ' The Zeitpunkt column uses the Datum modes, which FillList sorts by date; the Tim
            ' modes are never set here.
            Case 3 'Time
                lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.NotSortable
                lvwSel.Headers(2).SortMode = QuavitoCcListSortMode.NotSortable
                Select Case _DisplMode
                    Case DisplMode.DatumAufw
                        _DisplMode = DisplMode.DatumAbw
                        e.Column.SortMode = QuavitoCcListSortMode.SdD02
                        e.SortMode = QuavitoCcListSortMode.SdD02
                    Case DisplMode.DatumAbw
                        _DisplMode = DisplMode.DatumAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                    Case Else
                        _DisplMode = DisplMode.DatumAufw
                        e.Column.SortMode = QuavitoCcListSortMode.SdA01
                        e.SortMode = QuavitoCcListSortMode.SdA01
                End Select
            ' Clicks on columns 4 to 6 still fall through to FillList, which rebuilds the rows in
            ' the unchanged current order.
            Case Else 'Sonstige
        End Select

        'Liste füllen
        FillList(_FzgAktCol, _DisplMode)

    End Sub

    ''' <summary>
    ''' Opens detail information for the vehicle on the double-clicked row. Its row Tag is the
    ''' activity record that FillList attached to it.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As System.Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        'Nun die Aktivitäten einer Aktivität anzeigen...
        Dim ID As Integer = -1
        Dim QuavitoDat As DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityData = Nothing
        Try
            ' The cast throws if the Tag is missing or of another type; ID then stays -1 and the
            ' handler does nothing.
            ID = CType(e.Row.Tag, DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityData).fkTaxiID
            QuavitoDat = CType(e.Row.Tag, DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityData)
        Catch ex As Exception
            ID = -1
        End Try
        If ID > -1 Then
            ' DataTypeID 0 is the "no data yet" case that FillList labels "Keine Daten". The
            ' listed activity types trigger a gateway query, and any other value gets a notice
            ' that includes the unknown ID.
            Select Case QuavitoDat.DataTypeID
                Case 0
                    Dim MyMsg As New frmMsg
                    With MyMsg
                        .Symbol = frmMsg.SymbolMode.ARZgruen
                        .quavitoLblTitle.Text = "Hinweis zu Fahrzeugaktivitäten"
                        .Text = "Dieses Fahrzeug hat noch keine Daten an das System übertragen!" + ControlChars.NewLine + ControlChars.NewLine + _
                        "Sofern das Fahrzeug bereits aktiviert ist lassen Sie bitte die" + ControlChars.NewLine + _
                        "Fahrzeuginstallation überprüfen."
                        .ShowInTaskbar = False
                        .StartPosition = FormStartPosition.CenterParent
                        .ShowDialog(Me)
                        .Dispose()
                    End With
                Case QuavitoShift.QuavitoActivityType.Fahrt, QuavitoShift.QuavitoActivityType.Fahrtende, QuavitoShift.QuavitoActivityType.Initialisierung, QuavitoShift.QuavitoActivityType.Leerfahrt, QuavitoShift.QuavitoActivityType.leereKasse, _
                     QuavitoShift.QuavitoActivityType.pause, QuavitoShift.QuavitoActivityType.Schichtbeginn, QuavitoShift.QuavitoActivityType.Schichtende, QuavitoShift.QuavitoActivityType.sonderfahrt, QuavitoShift.QuavitoActivityType.Taxameter, _
                     QuavitoShift.QuavitoActivityType.zwischenschichtfahrt, QuavitoShift.QuavitoActivityType.Strom_aus, QuavitoShift.QuavitoActivityType.Fahrer_abwesend
                    ' GtwOk only tracks gateway failures: a failed request or no result. If the
                    ' result cannot be cast to a shift collection, neither the dialog nor the
                    ' error message is shown.
                    Dim GtwOk As Boolean = True
                    'Aktive Schichten anfordern
                    If _GtwAcc.GetFzgAktivData(ID) Then
                        If _GtwAcc.HasResult Then
                            Dim MyCol As DataTransportClasses.ShiftTripMovement.TmxShiftCol = Nothing
                            Try
                                MyCol = CType(_GtwAcc.Result, DataTransportClasses.ShiftTripMovement.TmxShiftCol)
                            Catch ex As Exception
                                MyCol = Nothing
                            End Try
                            If MyCol IsNot Nothing Then
                                Dim frmSI As New frmShiftInfo_01
                                With frmSI
                                    .QuavitoGateWayAcc = _GtwAcc
                                    .QuavitoShiftsActive = MyCol
                                    .StartPosition = FormStartPosition.CenterParent
                                    .CallControl = Me
                                    ' Shown modally over the parent; Refresh runs after the dialog
                                    ' closes, so the control repaints before the form is disposed.
                                    .ShowDialog(Me.Parent)
                                    Me.Refresh()
                                    .Dispose()
                                End With
                            End If
                        Else
                            GtwOk = False
                        End If
                    Else
                        GtwOk = False
                    End If
                    If Not GtwOk Then
                        Dim MyMsg As New frmMsg
                        With MyMsg
                            .Symbol = frmMsg.SymbolMode.ARZrot
                            .quavitoLblTitle.Text = "Fehler bei der Aktivitätsabfrate"
                            .Text = "Bei der Abfrage der Daten ist es zu Fehlern gekommen"
                            .ShowInTaskbar = False
                            .StartPosition = FormStartPosition.CenterParent
                            .ShowDialog(Me)
                            .Dispose()
                        End With
                    End If
                Case Else
                    Dim MyMsg As New frmMsg
                    With MyMsg
                        .Symbol = frmMsg.SymbolMode.ARZgelb
                        .quavitoLblTitle.Text = "Hinweis zu Fahrzeugaktivitäten"
                        .Text = "Es wurde ein Ereignis empfangen, das mit dieser Software-Version nicht dargestellt werden kann (Ereignis-ID: " + QuavitoDat.DataTypeID.ToString + ")" + ControlChars.NewLine + ControlChars.NewLine + _
                        "Bitte führen Sie ggf. ein Update Ihrer Software aus oder wenden Sie sich an weltenor."
                        .ShowInTaskbar = False
                        .StartPosition = FormStartPosition.CenterParent
                        .ShowDialog(Me)
                        .Dispose()
                    End With
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Returns False when no data is available or rendering throws; in both cases the Finally block
    ''' still refreshes the list control, which may then show no rows or only some of them.
    ''' </summary>
    Private Function FillList(ByVal Data As DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList, ByVal MyDispMode As DisplMode) As Boolean

        Dim Result As Boolean = True
        Try

            'Load from Data-Server if no list is passed
            If Data Is Nothing Then
                ' Only a successful gateway call with a result replaces the cache and updates the
                ' caption timestamp. If either step fails, Data stays Nothing and the method exits
                ' below without touching the existing rows.
                If _GtwAcc.GetFzgAktiv() Then
                    If _GtwAcc.HasResult Then
                        _FzgAktCol = CType(_GtwAcc.Result, DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList)
                        Data = _FzgAktCol
                        lvwSel.Text = "Aktivitäten, Stand " + Now.ToString("HH:mm:ss")
                    End If
                End If
            End If
            If Data Is Nothing Then
                Result = False
                ' Exit Try leaves the Try block but still runs the Finally refresh.
                Exit Try
            End If

            'Get Sort-Mode:
            Select Case MyDispMode
                Case DisplMode.FunkAbw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDateDesc)
                Case DisplMode.FunkAufw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDateAsc)
                Case DisplMode.KennzAbw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortKennzStrDesc)
                Case DisplMode.KennzAufw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortKennzStrAsc)
                Case DisplMode.KonzAbw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortKonzDesc)
                Case DisplMode.KonzAufw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortKonzAsc)
                Case DisplMode.TimAbw
                Case DisplMode.TimAufw
                Case DisplMode.DatumAbw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDateDesc)
                Case DisplMode.DatumAufw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDateAsc)
                Case DisplMode.FhrNmeAbw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDriverNmeDesc)
                Case DisplMode.FhrNmeAufw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDriverNmeAsc)
                Case DisplMode.FhrNrAbw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDriverIDDesc)
                Case DisplMode.FhrNrAufw
                    Data.Sort(New DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.SortDriverIDAsc)
            End Select

            'Get ActEntries:
            Dim MyRow As QuavitoCcListRow = Nothing
            Dim MyItem As QuavitoCcListItem = Nothing
            ' Every row is rebuilt from scratch. Each row must receive seven items in column
            ' order: licence, plate, driver, date, activity text, and two rates. Every branch
            ' below adds exactly three items after the date to keep the count.
            lvwSel.Rows.Clear()
            For Each QuavitoData As DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityData In Data
                MyRow = lvwSel.Rows.Add
                MyRow.Tag = QuavitoData
                MyItem = MyRow.Add(QuavitoData.LicenceID)
                Select Case QuavitoData.DataTypeID
                    Case 0
                        MyItem.ImageKey = "arz_gruen"
                    Case QuavitoShift.QuavitoActivityType.Schichtbeginn, QuavitoShift.QuavitoActivityType.Fahrt
                        ' The status icon depends on time since the last activity for driving and
                        ' shift-start records. For example, 50 minutes falls in the 45 to 75 band
                        ' and gives "gelb", while 80 minutes gives "rot". A last date in the
                        ' future gives a negative span and therefore "gruen".
                        Dim MyT As TimeSpan = Now.Subtract(QuavitoData.GetLastDate)
                        Dim MyMinutes As Double = MyT.TotalMinutes
                        If MyMinutes < 45.0 Then
                            MyItem.ImageKey = "gruen"
                        ElseIf MyMinutes >= 45.0 AndAlso MyMinutes <= 75.0 Then
                            MyItem.ImageKey = "gelb"
                        ElseIf MyMinutes > 75.0 Then
                            MyItem.ImageKey = "rot"
                        Else
                            MyItem.ImageKey = "arz_rot"
                        End If
                    Case QuavitoShift.QuavitoActivityType.Initialisierung, QuavitoShift.QuavitoActivityType.Schichtende
                        ' Initialisation and shift-end records use hours instead of minutes. For
                        ' example, 18 hours falls in the 12 to 23 band and gives "gelb", while 30
                        ' hours gives "rot".
                        Dim MyT As TimeSpan = Now.Subtract(QuavitoData.GetLastDate)
                        Dim MyHours As Double = MyT.TotalHours
                        If MyHours < 12.0 Then
                            MyItem.ImageKey = "gruen"
                        ElseIf MyHours >= 12 AndAlso MyHours <= 23 Then
                            MyItem.ImageKey = "gelb"
                        ElseIf MyHours > 23 Then
                            MyItem.ImageKey = "rot"
                        Else
                            MyItem.ImageKey = "arz_rot"
                        End If
                    Case QuavitoShift.QuavitoActivityType.Taxameter, QuavitoShift.QuavitoActivityType.pause, QuavitoShift.QuavitoActivityType.Leerfahrt
                        MyItem.ImageKey = "gruen"
                    Case QuavitoShift.QuavitoActivityType.sonderfahrt
                        MyItem.ImageKey = "arz_orange"
                    Case QuavitoShift.QuavitoActivityType.zwischenschichtfahrt
                        MyItem.ImageKey = "arz_gruen"
                    Case QuavitoShift.QuavitoActivityType.Strom_aus
                        MyItem.ImageKey = "arz_rot"
                    Case QuavitoShift.QuavitoActivityType.Fahrer_abwesend
                        MyItem.ImageKey = "arz_gruen"
                    Case Else
                        MyItem.ImageKey = "arz_rot"
                End Select
                MyRow.Add(QuavitoData.TraficLicence.ToUpper)
                MyRow.Add(QuavitoData.DriverName)
                ' For records without data and with a last date before the year 2000, today's date
                ' is shown instead of that date.
                If QuavitoData.DataTypeID = 0 And QuavitoData.GetLastDate.Year < 2000 Then
                    MyRow.Add(Now.Date)
                Else
                    MyRow.Add(QuavitoData.GetLastDate)
                End If
                Select Case QuavitoData.DataTypeID
                    Case 0
                        MyRow.Add("Keine Daten")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.Initialisierung
                        MyRow.Add("Initialisierung")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.Schichtbeginn
                        MyRow.Add("Schichtbeginn")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.Schichtende
                        MyRow.Add("Schichtende")
                        ' The rate helpers return -1 on any exception, such as division by zero,
                        ' and any negative result is shown as "--,--". This means a genuinely
                        ' negative turnover also shows the placeholder. Each helper is called
                        ' twice per row: once for the test and once for the value.
                        If UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal))
                        End If
                        If UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)))
                        End If
                    Case QuavitoShift.QuavitoActivityType.Fahrt
                        MyRow.Add("Fahrt")
                        If UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal))
                        End If
                        If UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)))
                        End If
                    Case QuavitoShift.QuavitoActivityType.Taxameter
                        MyRow.Add("Taxameter akt.")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.pause
                        MyRow.Add("Pause")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.sonderfahrt
                        MyRow.Add("Sonderfahrt")
                        If UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal))
                        End If
                        If UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)))
                        End If
                    Case QuavitoShift.QuavitoActivityType.Leerfahrt
                        MyRow.Add("Leerfahrt")
                        If UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProKm(QuavitoData.TurnOver, QuavitoData.KmTotal))
                        End If
                        If UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)) < 0 Then
                            MyRow.Add("--,--")
                        Else
                            MyRow.Add(UmsProStd(QuavitoData.TurnOver, QuavitoData.End.Subtract(QuavitoData.Start)))
                        End If
                    Case QuavitoShift.QuavitoActivityType.zwischenschichtfahrt
                        MyRow.Add("Zwischenschichtfahrt")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.Strom_aus
                        MyRow.Add("Stromausfall")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case QuavitoShift.QuavitoActivityType.Fahrer_abwesend
                        MyRow.Add("Fahrer abwesend")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                    Case Else
                        MyRow.Add("nicht hinterlegt")
                        MyRow.Add("--,--")
                        MyRow.Add("--,--")
                End Select
            Next

        Catch ex As Exception
            Result = False
        Finally
            lvwSel.Refresh()
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Advances Mode to the next enum value and wraps to KonzAufw (0) once Limit is passed. For
    ''' example, KonzAbw (1) with Limit KennzAbw (3) gives KennzAufw (2), and KennzAbw (3) with the
    ''' same limit gives KonzAufw.
    ''' </summary>
    Private Function ToggleDispl(ByVal Mode As DisplMode, ByVal Limit As DisplMode) As DisplMode
        Dim ToggledMode As DisplMode

        Try
            Dim MyToggle As Integer = CInt(Mode) + 1
            If MyToggle > CInt(Limit) Then
                ToggledMode = DisplMode.KonzAufw
            Else
                ToggledMode = CType(MyToggle, DisplMode)
            End If
        Catch ex As Exception
            ToggledMode = DisplMode.KonzAufw
        End Try

        Return ToggledMode

    End Function

    ''' <summary>
    ''' Turnover per hour, computed as turnover times 3600 divided by the duration in seconds. For
    ''' example, 45 over 1.5 hours (5400 s) gives 45 × 3600 / 5400 = 30. A zero duration throws in
    ''' the Decimal division and returns -1.
    ''' </summary>
    Private Function UmsProStd(ByVal Ums As Decimal, ByVal Zeit As TimeSpan) As Decimal
        Try
            Return CType((Ums * 3600D) / CType(Zeit.TotalSeconds, Decimal), Decimal)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Turnover per kilometre: for example, 90 over 60 km gives 1.5. Zero km throws in the Decimal
    ''' division and returns -1, which FillList displays as "--,--".
    ''' </summary>
    Private Function UmsProKm(ByVal Ums As Decimal, ByVal Km As Decimal) As Decimal
        Try
            Return CType(Ums / Km, Decimal)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Passing Nothing makes FillList reload from the gateway while keeping the current sort mode.
    ''' </summary>
    Private Sub quavitoBtnAktual_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnAktual.QuavitoCtrlEvent
        FillList(Nothing, _DisplMode)
    End Sub

#End Region

End Class
