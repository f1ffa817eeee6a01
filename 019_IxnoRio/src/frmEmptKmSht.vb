' Shows empty-kilometre records in one of two modes, chosen by QuavitoCheckShifts: gaps between
' two shifts of a vehicle, or per-trip empty kilometres. The caller sets QuavitoGtwAcc and
' QuavitoCheckShifts, then calls FillWithData. FillWithData hands the list to FillList, which
' builds the columns once, sorts the list with QuavitoEmptyKmItemSorter and rebuilds the rows,
' storing each data object in its row's Tag. Header clicks move a column through a three-state
' sort cycle and re-run FillList. A double-click loads shifts through the gateway and shows
' frmShiftInfo_02 modally, whose Prev/Next events are answered from the cached shift pair or by
' moving the list selection.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc

''' <summary>
''' Dialog listing empty kilometres either between two shifts of a vehicle or per trip, chosen by
''' QuavitoCheckShifts. Double-clicking a row opens frmShiftInfo_02, whose Prev and Next buttons
''' are answered by the QuavitoNav handlers below.
''' </summary>
Public Class frmEmptKmSht
    ''' <summary>
    ''' Gateway used by GetShift and passed to frmShiftInfo_02; it must be set before any row is
    ''' double-clicked, otherwise GetShift's exception handler returns Nothing.
    ''' </summary>
    Private _gtwAcc As QuavitoGateWayAccess
    Private _DrawIntern As Boolean = False
    ''' <summary>
    ''' List handed over by FillWithData and sorted in place by FillList; its items must be of the
    ''' type that matches the current mode.
    ''' </summary>
    Private _DataList As ArrayList
    ''' <summary>
    ''' Last applied sort; FillList compares it with the requested sort to decide whether to
    ''' re-sort.
    ''' </summary>
    Private _SortMode As QuavitoEmptyKmSortModes = QuavitoEmptyKmSortModes.TeksmByKonz
    Private _SortAsc As Boolean = True
    ''' <summary>
    ''' The two shifts of the row last double-clicked in shift mode, shared with the Prev/Next
    ''' handlers: item 1 is the shift loaded from ShiftIDEnd, item 2 the one from ShiftIDStart.
    ''' </summary>
    Private _ColShft As Collection
    ''' <summary>
    ''' Selects the mode for column layout, row filling, header sorting and navigation; defaults to
    ''' the shift-gap mode.
    ''' </summary>
    Private _IsShiftKmCheck As Boolean = True
    ''' <summary>
    ''' Declared WithEvents so the TmxNavNext/TmxNavPrev handlers below are attached while the
    ''' detail dialog is open; it is Nothing otherwise.
    ''' </summary>
    Private WithEvents FrmShift As frmShiftInfo_02

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
    
    ''' <summary>
    ''' Paints a 2-pixel border in the GUI border colour around the client area; any drawing error
    ''' is swallowed.
    ''' </summary>
    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            BackColor = quavitoGuiColors.CtrlWindowBackground
            Dim rct As Rectangle = Me.ClientRectangle
            ' The rectangle is inset by one pixel on each side because the 2-pixel pen is centred
            ' on the outline, e.g. a 400x300 client area gives (1,1,398,298), so the outer half of
            ' the line still falls inside the client area.
            rct.X += 1
            rct.Y += 1
            rct.Height -= 2
            rct.Width -= 2
            Using pn As New Pen(quavitoGuiColors.CtrlBorder, 2.0F)
                e.Graphics.DrawRectangle(pn, rct)
            End Using
        Catch ex As Exception
        Finally
            _DrawIntern = False
        End Try
    End Sub

    Private Sub Me_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                ' KeyPreview is on, so Escape cancels the same way a click on the close button does,
                ' even while the list has focus.
                HandleCancle()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Must be assigned before a double-click opens the shift details.
    ''' </summary>
    Friend Property QuavitoGtwAcc() As QuavitoGateWayAccess
        Get
            Return _gtwAcc
        End Get
        Set(ByVal Value As QuavitoGateWayAccess)
            _gtwAcc = Value
        End Set
    End Property

    ''' <summary>
    ''' Set it before FillWithData: InitLists reads the flag the first time it builds the headers,
    ''' and FillList casts every list item to the type of this mode.
    ''' </summary>
    Friend Property QuavitoCheckShifts() As Boolean
        Get
            Return _IsShiftKmCheck
        End Get
        Set(ByVal Value As Boolean)
            _IsShiftKmCheck = Value
            If _IsShiftKmCheck Then
                Me.lblTitle.Text = "Zwischenschicht-Kilometer-Auswertungen"
                Me.lvwSel.Text = "Ermittelte Schichten mit Zwischenschicht-Kilometern"
            Else
                Me.lblTitle.Text = "Schicht-Leerkilometer-Auswertungen"
                Me.lvwSel.Text = "Ermittelte Leerkilometer"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replaces the data and forces a fresh sort and fill, starting in unsorted order (TeksmNone,
    ''' ascending).
    ''' </summary>
    Friend Sub FillWithData(ByVal Data As ArrayList)
        _DataList = Data
        FillList(QuavitoEmptyKmSortModes.TeksmNone, True, True)
    End Sub

    ''' <summary>
    ''' Column order here must match the order of row.Add calls in FillList, because cells are added
    ''' by position, not by column name.
    ''' </summary>
    Private Sub InitLists()
        With Me.lvwSel
            ' Headers are built only once. A later change of QuavitoCheckShifts does not rebuild
            ' them.
            If .Headers.Count > 0 Then Exit Sub
            Dim hdr As QuavitoCcListColumn
            hdr = New QuavitoCcListColumn
            If _IsShiftKmCheck Then
                With hdr
                    .ColumnWidth = 120
                    .ColumnName = "Konz"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtInteger
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Konz."
                    .DataFormat = "####0"
                    ' In this list the column's SortMode doubles as sort state: Alphabetic means
                    ' unsorted, Numeric and Ascend are the two sorted states, so Konz starts in
                    ' the Numeric state while the other sortable columns start in the Alphabetic
                    ' state.
                    .SortMode = QuavitoCcListSortMode.teslsmNumeric
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 120
                    .ColumnName = "Kennz"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtString
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Kennz."
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 100
                    .ColumnName = "KmLeer"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtInteger
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Leer-Km."
                    .DataFormat = "#,###,##0.0"
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 130
                    .ColumnName = "Ank"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtDateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Ankunft"
                    .DataFormat = "dd/MM/yy HH:mm"
                    ' Date columns get SortMode None, which GetNextSortMode never leaves, and no
                    ' header-click case matches their names, so they cannot be sorted.
                    .SortMode = QuavitoCcListSortMode.teslsmNone
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 200
                    .ColumnName = "AnFhrNme"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtString
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Fahrername Ank."
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 130
                    .ColumnName = "Abf"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtDateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Abfahrt"
                    .DataFormat = "dd/MM/yy HH:mm"
                    .SortMode = QuavitoCcListSortMode.teslsmNone
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 200
                    .ColumnName = "AbFhrNme"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtString
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Fahrername Abf."
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

            Else
                ' IsShiftKmCheck = False
                ' ===============================
                With hdr
                    ' This branch reuses the column object created before the If for its first
                    ' header instead of creating a new one.
                    .ColumnWidth = 120
                    .ColumnName = "Konz"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtInteger
                    .HeaderAlignment = ContentAlignment.MiddleRight
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Konz."
                    .DataFormat = "####0"
                    .SortMode = QuavitoCcListSortMode.teslsmNumeric
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 120
                    .ColumnName = "Kennz"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtString
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Kennz."
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 100
                    ' Trip-mode column layout: Preis is shown but has no header-click case, so
                    ' clicking it only repaints.
                    .ColumnName = "Preis"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtInteger
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Preis"
                    .DataFormat = "#,##0.00"
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 120
                    .ColumnName = "KmLeer"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtInteger
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleRight
                    .HeaderFont = Me.Font
                    .Text = "Leer-Km."
                    .DataFormat = "#,###,##0.0"
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 130
                    .ColumnName = "Abf"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtDateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Beginn"
                    .DataFormat = "dd/MM/yy HH:mm"
                    .SortMode = QuavitoCcListSortMode.teslsmNone
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 130
                    .ColumnName = "Ank"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtDateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Ende"
                    .DataFormat = "dd/MM/yy HH:mm"
                    .SortMode = QuavitoCcListSortMode.teslsmNone
                End With
                .Headers.Add(hdr)

                hdr = New QuavitoCcListColumn
                With hdr
                    .ColumnWidth = 200
                    .ColumnName = "AnFhrNme"
                    .ColumnDataType = quavitoCciListDataTypes.tcldtString
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = "Fahrername"
                    .DataFormat = ""
                    .SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    .ColumnChecked = False
                End With
                .Headers.Add(hdr)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Re-sorts _DataList when the sort mode, the direction or MustFill requires it, then rebuilds
    ''' every row from the list; exceptions are swallowed and the list is always repainted.
    ''' </summary>
    Private Sub FillList(ByVal NewSort As QuavitoEmptyKmSortModes, ByVal SortAsc As Boolean, ByVal MustFill As Boolean)
        Try
            If Me.lvwSel.Headers.Count < 1 Then Me.InitLists()

            ' MustFill forces a sort even when mode and direction are unchanged, which is needed
            ' after FillWithData supplies a new list or after a header click.
            If NewSort <> _SortMode _
            Or _SortAsc <> SortAsc _
            Or MustFill Then
                _SortMode = NewSort
                _SortAsc = SortAsc
                _DataList.Sort(New QuavitoEmptyKmItemSorter(_SortMode, _SortAsc))

            End If
            ' Rows are always cleared and rebuilt, so the display follows the current order of
            ' _DataList.
            Me.lvwSel.Rows.Clear()
            Dim row As QuavitoCcListRow = Nothing
            Dim itm As QuavitoCcListItem = Nothing
            If _IsShiftKmCheck Then
                ' The loop variable's type forces a cast of each item; an item of the other mode's
                ' type throws, and the exception handler leaves only the rows added so far.
                For Each duty As QuavitoShiftEmptyKmBtwnShiftsData In _DataList
                    row = Me.lvwSel.Rows.Add()
                    row.Add(duty.KonzNr)
                    row.Add(duty.Kennz)
                    row.Add(duty.KmDiff)
                    row.Add(duty.ShiftDateEnd)
                    row.Add(duty.PersNameEnd)
                    row.Add(duty.ShiftDateStart)
                    row.Add(duty.PersNameStart)
                    ' The Tag carries the data object that the double-click and navigation
                    ' handlers read back.
                    row.Tag = duty
                Next
            Else
                For Each data As QuavitoTripEmptyKmData In _DataList
                    row = Me.lvwSel.Rows.Add()
                    row.Add(data.KonzNr)
                    row.Add(data.Kennz)
                    row.Add(data.Price)
                    row.Add(data.KmEmpty)
                    row.Add(data.Start)
                    row.Add(data.Ende)
                    row.Add(data.PersName)
                    row.Tag = data
                Next
            End If
        Catch ex As Exception
        Finally
            ' Runs in Finally so the list is repainted even when sorting or filling failed.
            Me.lvwSel.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' When the form is shown with ShowDialog, setting DialogResult closes it and returns Cancel to
    ''' the caller.
    ''' </summary>
    Private Sub HandleCancle()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        HandleCancle()
    End Sub

    ''' <summary>
    ''' Enter pressed on the close button cancels the same way as a click.
    ''' </summary>
    Private Sub btnCancel_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles btnClose.QuavitoEnterPressed
        HandleCancle()
    End Sub

    ''' <summary>
    ''' The clicked column advances one step in the Numeric, Ascend, Alphabetic cycle, and every
    ''' other sortable column is reset to Alphabetic, the unsorted state. The new state of the
    ''' clicked column then picks the sort: Alphabetic means TeksmNone, Numeric means ascending,
    ''' Ascend means descending. Example: a click on Kennz from the start state goes Alphabetic to
    ''' Numeric and sorts ascending; the next click gives Ascend and sorts descending; the third
    ''' returns to Alphabetic and unsorted.
    ''' </summary>
    Private Sub lvwSel_QuavitoHeaderClicked(ByVal Sender As Object, ByRef e As QuavitoCcListHdrEventArgs) Handles lvwSel.QuavitoHeaderClicked
        Dim sortmode As QuavitoEmptyKmSortModes = QuavitoEmptyKmSortModes.TeksmNone
        Dim ascend As Boolean = True
        Dim RefreshIt As Boolean = False

        If Me._IsShiftKmCheck Then
            Select Case e.Column.ColumnName.ToLower()
                Case "Konz".ToLower
                    ' Konz starts in the Numeric state, so its first click gives Ascend and
                    ' therefore a descending sort by Konz; its second click gives Alphabetic and
                    ' unsorted order.
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    ' Resetting the other headers keeps only one column in a sorted state, so a
                    ' later click on one of them starts its cycle from Alphabetic.
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AbFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByKonz
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ' Ascending only in the Numeric state; in the Ascend state this yields False,
                    ' which means descending.
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "Kennz".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AbFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByKennz
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "KmLeer".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AbFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByKmEmpty
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "AnFhrNme".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AbFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByArrDrv
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "AbFhrNme".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByDepDrv
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

            End Select

        Else
            ' Trip mode has no AbFhrNme column, so only four names are handled and the reset lists
            ' leave it out; AnFhrNme holds the trip's driver name here and maps to TeksmByArrDrv.
            Select Case e.Column.ColumnName.ToLower()
                Case "Konz".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByKonz
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "Kennz".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByKennz
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "KmLeer".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("AnFhrNme").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByKmEmpty
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

                Case "AnFhrNme".ToLower
                    e.Column.SortMode = GetNextSortMode(e.Column)
                    e.SortMode = e.Column.SortMode
                    Me.lvwSel.Headers("Konz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("Kennz").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    Me.lvwSel.Headers("KmLeer").SortMode = QuavitoCcListSortMode.teslsmAlphabetic
                    sortmode = QuavitoEmptyKmSortModes.TeksmByArrDrv
                    If e.Column.SortMode = QuavitoCcListSortMode.teslsmAlphabetic Then sortmode = QuavitoEmptyKmSortModes.TeksmNone
                    ascend = e.Column.SortMode = QuavitoCcListSortMode.teslsmNumeric
                    RefreshIt = True

            End Select

        End If

        If RefreshIt Then
            ' Unsorted order is always stored as ascending, so later comparisons of _SortAsc in
            ' FillList start from a known value.
            If sortmode = QuavitoEmptyKmSortModes.TeksmNone Then ascend = True
            FillList(sortmode, ascend, RefreshIt)
        Else
            ' Clicks on columns without a case, such as the date columns or Preis, change nothing
            ' and only repaint the form.
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Returns the next state of the three-step header cycle; a column in None, like the date
    ''' columns, stays in None, and a Nothing column also yields None through the exception handler.
    ''' </summary>
    Private Function GetNextSortMode(ByVal Colum As QuavitoCcListColumn) As QuavitoCcListSortMode
        Try
            Select Case Colum.SortMode
                Case QuavitoCcListSortMode.teslsmNumeric
                    Return QuavitoCcListSortMode.teslsmAscend
                Case QuavitoCcListSortMode.teslsmAscend
                    Return QuavitoCcListSortMode.teslsmAlphabetic
                Case QuavitoCcListSortMode.teslsmAlphabetic
                    Return QuavitoCcListSortMode.teslsmNumeric
                Case Else
                    Return QuavitoCcListSortMode.teslsmNone
            End Select
        Catch ex As Exception
            Return QuavitoCcListSortMode.teslsmNone
        End Try
    End Function

    ''' <summary>
    ''' Loads one shift through the gateway and deserialises it; returns Nothing, after showing a
    ''' message where there is one, whenever the shift cannot be obtained, so callers get Nothing
    ''' instead of an exception.
    ''' </summary>
    Private Function GetShift(ByVal ID As Integer) As QuavitoShiftItem
        Dim objShft As QuavitoShiftItem = Nothing
        Try
            ' When this call returns False the method returns Nothing without any message.
            If _gtwAcc.GetSingleShiftInfoData(ID, True, True) Then
                If _gtwAcc.HasResult Then
                    Dim res As QuavitoDbAccResult = CType(_gtwAcc.Result, QuavitoDbAccResult)
                    Dim fas As QuavitoShiftItem = Nothing
                    ' RetCode 0 means DataStr holds the serialised shift; any other code is shown
                    ' to the user with RetMsg as a database error.
                    If res.RetCode = 0 Then
                        objShft = QuavitoShiftItem.Deserial(res.DataStr)
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Fehlernummer: " & res.RetCode.ToString & vbNewLine & vbNewLine & res.RetMsg, "Datenbankfehler", ucQuavitoMsg.SymbolMode.smError)
                    End If
                Else
                    QuavitoMsgBox.ShowHint(Me, "Die angeforderte Schicht konnte nicht geladen werden!", "Unerwartetes Abfrageergebnis", ucQuavitoMsg.SymbolMode.smWarning)
                End If
            End If

        Catch ex As Exception
            ' Any exception, including an unassigned gateway or a failed cast of the result, ends
            ' in Nothing.
            objShft = Nothing
        End Try
        Return objShft
    End Function

    ''' <summary>
    ''' Opens the shift detail dialog for the double-clicked row and waits until it closes; the
    ''' Prev/Next handlers run while it is open.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Try
            If _IsShiftKmCheck Then
                Dim BtwnShiftsData As QuavitoShiftEmptyKmBtwnShiftsData = CType(e.Row.Tag, QuavitoShiftEmptyKmBtwnShiftsData)
                ' The shift pair is loaded only on the first double-click of a row and cached in
                ' the row's data object, so later double-clicks of the same row do not query the
                ' gateway again.
                If BtwnShiftsData.ShiftColl.Count = 0 Then
                    ' Collection.Add with no key or position appends, so ShiftIDEnd becomes item 1
                    ' and ShiftIDStart item 2 of this 1-based collection, which the navigation
                    ' handlers rely on.
                    BtwnShiftsData.ShiftColl.Add(GetShift(BtwnShiftsData.ShiftIDEnd), Nothing, Nothing, Nothing)
                    BtwnShiftsData.ShiftColl.Add(GetShift(BtwnShiftsData.ShiftIDStart), Nothing, Nothing, Nothing)
                End If

                If BtwnShiftsData.ShiftColl.Count > 0 Then
                    ' Kept in a field so the navigation handlers can switch between the two shifts
                    ' while the dialog is open.
                    _ColShft = BtwnShiftsData.ShiftColl
                    Me.FrmShift = New frmShiftInfo_02
                    Me.FrmShift.TmxInitControl(_gtwAcc, Nothing)
                    Me.FrmShift.FillData(CType(_ColShft(1), QuavitoShiftItem))
                    ' The dialog opens on item 1, so only Next, which shows item 2, can be used at
                    ' first.
                    Me.FrmShift.tmxBtnPrev.Enabled = False
                    Me.FrmShift.StartPosition = FormStartPosition.CenterParent
                    Me.FrmShift.ShowDialog(Me)
                    ' The dialog is disposed and the field cleared right after it closes, which
                    ' also detaches the navigation handlers from it.
                    Me.FrmShift.Dispose()
                    Me.FrmShift = Nothing
                End If
            Else
                Dim TripKmData As QuavitoTripEmptyKmData = CType(e.Row.Tag, QuavitoTripEmptyKmData)
                Dim shft As QuavitoShiftItem = GetShift(TripKmData.SID)
                Me.FrmShift = New frmShiftInfo_02
                Me.FrmShift.TmxInitControl(_gtwAcc, Nothing)
                ' The trip ID is passed before FillData so the dialog has it when it fills in the
                ' shift.
                Me.FrmShift.TmxSelTripID = TripKmData.ID
                Me.FrmShift.FillData(shft)
                ' Prev and Next follow the selected row's position; e.g. with 5 rows, index 0
                ' enables only Next, index 4 only Prev and index 2 both; a single row disables
                ' both.
                If Me.lvwSel.Rows.Count > 1 Then
                    Me.FrmShift.tmxBtnPrev.Enabled = False
                    Me.FrmShift.tmxBtnNext.Enabled = False
                    If Me.lvwSel.SelectedIndex > 0 Then Me.FrmShift.tmxBtnPrev.Enabled = True
                    If Me.lvwSel.SelectedIndex < Me.lvwSel.Rows.Count - 1 Then Me.FrmShift.tmxBtnNext.Enabled = True
                Else
                    Me.FrmShift.tmxBtnPrev.Enabled = False
                    Me.FrmShift.tmxBtnNext.Enabled = False
                End If
                Me.FrmShift.StartPosition = FormStartPosition.CenterParent
                Me.FrmShift.ShowDialog(Me)
                Me.FrmShift.Dispose()
                Me.FrmShift = Nothing
            End If

        Catch ex As Exception
        Finally
            ' If an exception left the dialog assigned, it is disposed here so no form is left
            ' behind.
            If Me.FrmShift IsNot Nothing Then
                Me.FrmShift.Dispose()
                Me.FrmShift = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Answers the dialog's Next button; the ByRef event args carry the new enabled states of Prev
    ''' and Next back to the dialog, and exceptions are swallowed.
    ''' </summary>
    Private Sub FrmShift_QuavitoNavNext(ByVal Sender As Object, ByRef e As ShiftNavEventArgs) Handles FrmShift.TmxNavNext
        Try
            If _IsShiftKmCheck Then
                ' Shift mode has exactly two shifts, so Next always shows item 2, the shift loaded
                ' from ShiftIDStart, and leaves only Prev enabled.
                Me.FrmShift.FillData(CType(_ColShft(2), QuavitoShiftItem))
                e.NextEnabled = False
                e.PrevEnabled = True
            Else
                ' Trip mode moves the list selection down one row and loads that row's shift; on
                ' the last row nothing is loaded and Next is switched off.
                If Me.lvwSel.SelectedIndex < Me.lvwSel.Rows.Count - 1 Then
                    e.NextEnabled = True
                    ' Moving the list selection keeps the list and the dialog on the same row, so
                    ' the next Prev or Next continues from there.
                    Me.lvwSel.SelectedIndex += 1
                    Dim TripKmData As QuavitoTripEmptyKmData = CType(Me.lvwSel.SelectedRow.Tag, QuavitoTripEmptyKmData)
                    Me.FrmShift.TmxSelTripID = TripKmData.ID
                    Me.FrmShift.FillData(GetShift(TripKmData.SID))
                    TripKmData = Nothing
                Else
                    e.NextEnabled = False
                End If
                ' Prev is enabled whenever the selection, after any move, is not on the first row.
                If Me.lvwSel.SelectedIndex > 0 Then
                    e.PrevEnabled = True
                Else
                    e.PrevEnabled = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Answers the dialog's Prev button, mirroring the Next handler; exceptions are swallowed.
    ''' </summary>
    Private Sub FrmShift_QuavitoNavPrev(ByVal Sender As Object, ByRef e As ShiftNavEventArgs) Handles FrmShift.TmxNavPrev
        Try
            If _IsShiftKmCheck Then
                ' Prev in shift mode always returns to item 1, the shift loaded from ShiftIDEnd,
                ' and leaves only Next enabled.
                Me.FrmShift.FillData(CType(_ColShft(1), QuavitoShiftItem))
                e.NextEnabled = True
                e.PrevEnabled = False
            Else
                ' Moves the list selection up one row and loads that row's shift; on the first row
                ' nothing is loaded and Prev is switched off.
                If Me.lvwSel.SelectedIndex > 0 Then
                    e.PrevEnabled = True
                    Me.lvwSel.SelectedIndex -= 1
                    Dim TripKmData As QuavitoTripEmptyKmData = CType(Me.lvwSel.SelectedRow.Tag, QuavitoTripEmptyKmData)
                    Me.FrmShift.TmxSelTripID = TripKmData.ID
                    Me.FrmShift.FillData(GetShift(TripKmData.SID))
                    TripKmData = Nothing
                Else
                    e.PrevEnabled = False
                End If
                ' Next is enabled whenever the selection, after any move, is above the last row.
                If Me.lvwSel.SelectedIndex < Me.lvwSel.Rows.Count - 1 Then
                    e.NextEnabled = True
                Else
                    e.NextEnabled = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
