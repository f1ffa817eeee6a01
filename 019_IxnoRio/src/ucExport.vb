' Lets the user pick vehicles in FzgSel and a period in MonSel, loads the matching shifts into the
' checkable list ShiftDisp, and exports them as a shift PDF, a break-sheet PDF, Insika XML files,
' or through OtherExp. The tab bar quavitoTab drives the flow: quavitoTab_QuavitoNewSelection
' shows one group of child controls, fills the list or prepares an export panel, and the
' checked-changed handlers enable or disable the tabs that need vehicles or checked shifts. Every
' data request goes through _GtwAcc, so QuavitoInitControl must run before the tabs are used. Two
' fields carry state between tabs: _ListSel, the vehicle and period key the list was last filled
' for, and _ShiftSelIDs, the shift IDs captured when the list is hidden. Export handlers read
' shift IDs from the row Tags and read each gateway answer from HasResult and Result right after
' the call that produced it.
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.Gui
Public Class ucExport
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Set only in QuavitoInitControl and shared with FzgSel and OtherExp. Each gateway request
    ''' here is followed directly by reading HasResult and Result, so keep no other gateway call
    ''' between a request and the read of its result.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region "private Constants"
    ''' <summary>
    ''' These are the function IDs the tab bar reports in e.SelID, not tab positions; the Insika tab
    ''' is added before the PDF tab. QuavitoDisable and QuavitoEnable take them as a ";"-joined
    ''' list, for example "2;3;4;5".
    ''' </summary>
    Private Const cSEL_FZG As Integer = 1
    Private Const cSEL_SHT As Integer = 2
    Private Const cSEL_PDF As Integer = 3
    Private Const cSEL_BRK As Integer = 4
    Private Const cSEL_ISK As Integer = 5
    ''' <summary>
    ''' Neither cSEL_FZG nor cSEL_CSV is ever passed to QuavitoDisable, so the vehicle tab and the
    ''' Excel tab stay usable whatever is selected.
    ''' </summary>
    Private Const cSEL_CSV As Integer = 6
#End Region

#Region "private variables"
    Private _Intern As Boolean
    Private _Start As Date
    Private _End As Date
    Private _FzgDbID As Integer
    Private _PersDbID As Integer
    ''' <summary>
    ''' True after a vehicle is checked (while at least one stays checked) or after the period
    ''' marking changes, False once no vehicle is checked; it is handed to
    ''' OtherExp.QuavitoUsrActiveSelection when the Excel tab opens.
    ''' </summary>
    Private _UserChgeSelection As Boolean
    ''' <summary>
    ''' Key from GetListSelectStr() the shift list was last filled for, e.g. vehicles 12 and 15 with
    ''' period index 3 give "12;15;3". The Shifts tab skips reloading while the key is unchanged,
    ''' and the export tabs compare against it to see whether the list still matches the current
    ''' choice.
    ''' </summary>
    Private _ListSel As String
    ''' <summary>
    ''' Refreshed on every tab switch from the Insika panel's text box, or from the gateway default
    ''' when that box is empty, so a folder typed there survives leaving and returning to the tab.
    ''' </summary>
    Private _LastInsikaDir As String
    ''' <summary>
    ''' Holds the target path of the break-sheet export; despite the name it defaults to the
    ''' gateway's shift-PDF folder in the cSEL_BRK branch.
    ''' </summary>
    Private _LastCSVDir As String
    Private _LastShiftDir As String
    Private _LastPdfDir As String
    ''' <summary>
    ''' Checked shift IDs joined with ";", rebuilt when the list is hidden and cleared when the
    ''' vehicle or period choice no longer matches _ListSel. Empty means no single-shift pick, so
    ''' the PDF export covers the whole period and keeps its plain file name.
    ''' </summary>
    Private _ShiftSelIDs As String
#End Region

#Region "Win Designer Controls"
    ''' <summary>
    ''' Created in the constructor and laid out and added to Controls in ucExport_Load; the tab
    ''' handler shows one group and hides the rest, so these controls share the area below the tab
    ''' bar.
    ''' </summary>
    Private WithEvents FzgSel As ucFzgSel
    Private WithEvents MonSel As ucMonSel
    Private WithEvents ShiftDisp As ccQuavitoList
    Private WithEvents CsvExp As ucChld_ExpCSV
    Private WithEvents InSkExp As ucChld_ExpInsika
    Private WithEvents OtherExp As ucChld_ExpCsvOther
#End Region

#Region "private classes"
    ''' <summary>
    ''' Orders QuavitoSelectionItem objects by their ValueDate CompareTo result, ascending;
    ''' GetAllDataExt uses it through ArrayList.Sort. Null items sort before set items and two nulls
    ''' count as equal.
    ''' </summary>
    Private Class ShiftSorter : Implements System.Collections.IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim sh1 As QuavitoSelectionItem
            Dim sh2 As QuavitoSelectionItem
            Dim retVal As Integer

            sh1 = Nothing
            sh2 = Nothing
            retVal = 0
            Try
                sh1 = CType(x, QuavitoSelectionItem)
                sh2 = CType(y, QuavitoSelectionItem)

                Select Case True
                    ' The null cases are tested before Case Else so ValueDate is only read when
                    ' both items are set.
                    Case sh1 Is Nothing And sh2 Is Nothing
                        retVal = 0
                    Case sh1 Is Nothing And Not sh2 Is Nothing
                        retVal = -1
                    Case sh2 Is Nothing And Not sh1 Is Nothing
                        retVal = 1
                    Case Else
                        retVal = sh1.ValueDate.CompareTo(sh2.ValueDate)
                End Select
            Catch ex As Exception
                ' An element that is not a QuavitoSelectionItem makes the cast throw and is
                ' treated as equal.
                retVal = 0
            End Try
            Return retVal
        End Function

    End Class
#End Region

#Region "Constructor and Init"
    ''' <summary>
    ''' Fields start at -1 or empty before InitializeComponent. An empty _ListSel never equals a key
    ''' from GetListSelectStr(), because that key always ends with the period index (even "-1"), so
    ''' the first visit to the Shifts tab always loads the list.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        _FzgDbID = -1
        _PersDbID = -1
        _UserChgeSelection = False
        _ListSel = String.Empty
        _LastInsikaDir = String.Empty
        _LastCSVDir = String.Empty
        _LastShiftDir = String.Empty
        _LastPdfDir = String.Empty
        _ShiftSelIDs = String.Empty

        ' The child controls must exist before ucExport_Load and QuavitoInitControl use them;
        ' either may run first.
        FzgSel = New ucFzgSel
        MonSel = New ucMonSel
        ShiftDisp = New ccQuavitoList
        CsvExp = New ucChld_ExpCSV
        InSkExp = New ucChld_ExpInsika
        OtherExp = New ucChld_ExpCsvOther
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds seven header columns and seven footer columns with the same names and widths (180,
    ''' 200, 150, 140, 100, 120, 80), so each footer sits under its header. FillList writes the
    ''' totals into footer items 1 to 6; footer 0 under the start column stays blank.
    ''' </summary>
    Private Sub InitList()
        Dim col As QuavitoCcListColumn

        Try

            ' InitList runs from both QuavitoInitControl and Load. This guard keeps columns from
            ' being added twice.
            If ShiftDisp.Headers.Count = 0 Then

                ' ItemHeight 20 is the row height; the rest of the columns follow the same
                ' pattern: left alignment for date and text, right alignment and a number format
                ' for decimals.
                With ShiftDisp
                    .ItemHeight = 20
                    .WithMouseHover = False
                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 180
                        .ColumnName = "Start"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DATTIM
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        ' The check box lives in the first column; every handler in this control
                        ' reads a row's check state as ListItem(0).Checked.
                        .ColumnChecked = True
                        .Text = "Schichtbeginn"
                        .DataFormat = "dd/MM/yy HH:mm"
                    End With
                    .Headers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 200
                        .ColumnName = "Nme/Fzg"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_STRING
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Fahrzeug"
                    End With
                    .Headers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 150
                        .ColumnName = "UmsU"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Ums. Taxameter"
                        ' "#,##0.00" shows two decimals with group separators from the current
                        ' culture; the km columns use one decimal.
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 140
                        .ColumnName = "UmsG"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Gesamtumsatz"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 100
                        .ColumnName = "KmT"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "km total"
                        .DataFormat = "#,##0.0"
                    End With
                    .Headers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 120
                        .ColumnName = "KmB"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "km besetzt"
                        .DataFormat = "#,##0.0"
                    End With
                    .Headers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 80
                        .ColumnName = "KmS"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "€ / km"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(col)

                    ' From here on the same columns are added again as footers, with empty text
                    ' that FillList replaces with the sums or a message.
                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 180
                        .ColumnName = "Start"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DATTIM
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "dd/MM/yy HH:mm"
                    End With
                    .Footers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 200
                        .ColumnName = "Nme/Fzg"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_STRING
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                    End With
                    .Footers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 150
                        .ColumnName = "UmsU"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.00"
                    End With
                    .Footers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 140
                        .ColumnName = "UmsG"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.00"
                    End With
                    .Footers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 100
                        .ColumnName = "KmT"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.0"
                    End With
                    .Footers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 120
                        .ColumnName = "KmB"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.0"
                    End With
                    .Footers.Add(col)

                    col = New QuavitoCcListColumn
                    With col
                        .ColumnWidth = 80
                        .ColumnName = "KmS"
                        .ColumnDataType = quavitoCciListDataTypes.TMXCCILDT_DECIMAL
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.00"
                    End With
                    .Footers.Add(col)

                End With
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the gateway, builds the list columns, hands the gateway to FzgSel and OtherExp, and
    ''' copies the default export folders. Returns False when any step throws, for example when
    ''' GtwAcc is Nothing and setting OwnerControl fails, and True otherwise.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            Call InitList()
            FzgSel.QuavitoInitControl(_GtwAcc, False, False, False)
            OtherExp.QuavitoInitControl(_GtwAcc)

            ' Default folders from the gateway; the tab handler falls back to the same gateway
            ' properties whenever a panel's path box is empty.
            _LastCSVDir = _GtwAcc.DirExptOutCSV
            _LastInsikaDir = _GtwAcc.DirExptOutInsika
            _LastShiftDir = _GtwAcc.DirPdfOutShifts
            ' Locks the tabs that need vehicles until FzgSel_QuavitoCheckedChanged sees at least
            ' one checked vehicle.
            quavitoTab.QuavitoDisable(cSEL_SHT & ";" & cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
            Me.Refresh()

        Catch ex As Exception
            QuavitoInitControl = False
        End Try

    End Function
#End Region

#Region "Me.Eventhandler"
    ''' <summary>
    ''' Adds the six tabs by function ID, so the visual order (Insika before PDF) is independent of
    ''' the IDs, then places every child control below the tab bar and adds it to Controls. The last
    ''' step selects the vehicle tab once all child controls exist.
    ''' </summary>
    Private Sub ucExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        With Me.quavitoTab
            .ItemWidth = 150
            .AddItem("Fahrzeuge", cSEL_FZG)
            .AddItem("Schichten", cSEL_SHT)
            .AddItem("INSIKA - Export", cSEL_ISK)
            .AddItem("PDF-Export", cSEL_PDF)
            .AddItem("Pausenzettel", cSEL_BRK)
            .AddItem("Excel / andere", cSEL_CSV)
            .Text = "Datenexport"
            .QuavitoDisable(cSEL_SHT & ";" & cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
        End With

        ' Same call as in QuavitoInitControl; the header-count guard inside InitList keeps the
        ' second call from adding columns again.
        InitList()

        With Me.FzgSel
            .Name = "FzgSel"
            .Location = New System.Drawing.Point(3, Me.quavitoTab.Top + Me.quavitoTab.Height + 10)
            ' Each control fills the height below its top with a margin, e.g. client height 600
            ' and Top 60 give 600 - 60 - 20 = 520; the Bottom anchor keeps that margin on resize.
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = 400
            .QuavitoWithCheckBoxes = True
            .QuavitoWithDeletedItems = False
            .QuavitoWithHoverEffect = False
            .Visible = True
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom

        End With

        With Me.MonSel
            .Name = "MonSel"
            ' Placed right of the vehicle list with a 10 pixel gap: 3 + 400 + 10 puts it at x =
            ' 413.
            .Location = New System.Drawing.Point(Me.FzgSel.Left + Me.FzgSel.Width + 10, Me.quavitoTab.Top + Me.quavitoTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 10
            .Visible = True
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        End With

        ' ShiftDisp, CsvExp, InSkExp and OtherExp get the same rectangle and start hidden;
        ' visibility alone decides which one the user sees.
        With Me.ShiftDisp
            .Name = "ShiftDisp"
            .Location = New System.Drawing.Point(3, Me.quavitoTab.Top + Me.quavitoTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = quavitoTab.Width
            .Visible = False
            .DataFont = New System.Drawing.Font("Arial", 10, FontStyle.Regular)
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
            ' The context menu gives the check-all, invert and uncheck items handled in the Mouse
            ' Events region.
            .ContextMenuStrip = Me.cmsSel
        End With

        With Me.CsvExp
            .Name = "CsvExp"
            .Location = New System.Drawing.Point(3, Me.quavitoTab.Top + Me.quavitoTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = quavitoTab.Width
            .Visible = False
        End With

        With Me.InSkExp
            .Name = "InSkExp"
            .Location = New System.Drawing.Point(3, Me.quavitoTab.Top + Me.quavitoTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = quavitoTab.Width
            .Visible = False
        End With

        With Me.OtherExp
            .Name = "OtherExp"
            .Location = New System.Drawing.Point(3, Me.quavitoTab.Top + Me.quavitoTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = quavitoTab.Width
            .Visible = False

        End With

        Me.Controls.Add(Me.FzgSel)
        Me.Controls.Add(Me.MonSel)
        Me.Controls.Add(Me.ShiftDisp)
        Me.Controls.Add(Me.CsvExp)
        Me.Controls.Add(Me.InSkExp)
        Me.Controls.Add(Me.OtherExp)
        ' Select Fahrzeuge
        quavitoTab.QuavitoSetToFunctionID(cSEL_FZG)
    End Sub

    ''' <summary>
    ''' Draws a 2 pixel border just inside the client area.
    ''' </summary>
    Private Sub ucExport_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' The pen is centred on the rectangle edge, so shrinking by 1 on each side keeps the
            ' full 2 pixel width inside the control instead of clipping half of it.
            Dim rect = Me.ClientRectangle
            rect.X += 1
            rect.Y += 1
            rect.Height -= 2
            rect.Width -= 2
            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, rect)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on every tab change with e.SelID set to one of the cSEL_ constants. Each branch shows
    ''' its own controls; the Shifts branch loads the list, the export branches check whether the
    ''' list still matches the selection and preload the panel's path. A branch not taken leaves the
    ''' other panels' fields as they were.
    ''' </summary>
    Private Sub quavitoTab_QuavitoNewSelection(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoMainSelectEventArgs) Handles quavitoTab.QuavitoNewSelection
        Dim strSel As String
        Dim strNewSel As String
        Dim strSht As String
        ' Done before the Select so the Insika folder is kept whichever tab is left or entered.
        If String.IsNullOrEmpty(InSkExp.quavitoTxtFile.Text) Then
            _LastInsikaDir = _GtwAcc.DirExptOutInsika
        Else
            _LastInsikaDir = InSkExp.quavitoTxtFile.Text
        End If

        Select Case e.SelID
            Case cSEL_FZG
                Me.FzgSel.Visible = True
                Me.MonSel.Visible = True
                Me.ShiftDisp.Visible = False
                Me.CsvExp.Visible = False
                Me.InSkExp.Visible = False
                Me.OtherExp.Visible = False
                Me.Refresh()

            ' Shows the shift list and reloads it only when the vehicle and period key differs
            ' from _ListSel.
            Case cSEL_SHT
                Me.FzgSel.Visible = False
                Me.MonSel.Visible = False
                Me.ShiftDisp.Visible = True
                Me.CsvExp.Visible = False
                Me.InSkExp.Visible = False
                Me.OtherExp.Visible = False
                Me.Refresh()
                Try
                    ' Example: returning with vehicles 12 and 15 and period index 3 still chosen
                    ' gives "12;15;3" again, so Return leaves the loaded rows and their checks
                    ' untouched. Refresh was already called above, so skipping the one at the end
                    ' does no harm.
                    strSel = GetListSelectStr()
                    If strSel.Equals(_ListSel) Then
                        'nicht noch einmal schreiben
                        Return
                    Else
                        _ListSel = strSel
                    End If

                    Cursor = Cursors.WaitCursor

                    ' FromPerson True makes FillList build the second column from fields 8 and 9
                    ' of each ValueString.
                    Call FillList(GetAllDataExt, True)
                    ShiftDisp.Redraw()
                Catch ex As Exception

                Finally
                    Cursor = Cursors.Default
                End Try

            ' The PDF tab reuses the CsvExp panel with mode 2; mode 2 sends CsvExp_QuavitoGenExp
            ' down the shift-PDF branch.
            Case cSEL_PDF
                strNewSel = GetListSelectStr()

                ' If the key differs, the rows and _ShiftSelIDs belong to an older choice, so the
                ' single-shift pick is dropped and the export covers every shift of the chosen
                ' vehicles and period.
                If Not strNewSel.Equals(_ListSel) Then
                    'Selektion war geändert und ist nicht durch Next hoch gesetzt
                    _ShiftSelIDs = String.Empty
                End If

                ' The path box is shared with the break-sheet tab, so whatever was last typed
                ' there for either tab is carried over; an empty box falls back to the gateway
                ' folder.
                If String.IsNullOrEmpty(CsvExp.quavitoTxtFile.Text) Then
                    _LastPdfDir = _GtwAcc.DirPdfOutShifts
                Else
                    _LastPdfDir = CsvExp.quavitoTxtFile.Text
                End If
                Me.FzgSel.Visible = False
                Me.MonSel.Visible = False
                Me.ShiftDisp.Visible = False
                Me.InSkExp.Visible = False
                Me.OtherExp.Visible = False
                Me.CsvExp.QuavitoExportTitle = "PDF-Export"
                Me.CsvExp.QuavitoMode = 2
                Me.CsvExp.quavitoTxtFile.Text = _LastPdfDir
                Me.CsvExp.Visible = True
                Me.CsvExp.Focus()

            ' Break sheets need at least one checked shift row; otherwise a hint is shown and the
            ' tab is switched back to the shift list.
            Case cSEL_BRK
                If Me.ShiftsSelected Then
                    strNewSel = GetListSelectStr()

                    If Not strNewSel.Equals(_ListSel) Then
                        'Selektion war geändert und ist nicht durch Next hoch gesetzt
                        _ShiftSelIDs = String.Empty
                    End If

                    ' The same shared path box feeds _LastCSVDir here; mode 4 later treats the
                    ' text as a full file name or, when it ends with a separator, as a folder.
                    If String.IsNullOrEmpty(CsvExp.quavitoTxtFile.Text) Then
                        _LastCSVDir = _GtwAcc.DirPdfOutShifts
                    Else
                        _LastCSVDir = CsvExp.quavitoTxtFile.Text
                    End If

                    Me.FzgSel.Visible = False
                    Me.MonSel.Visible = False
                    Me.ShiftDisp.Visible = False
                    Me.InSkExp.Visible = False
                    Me.OtherExp.Visible = False
                    Me.CsvExp.QuavitoExportTitle = "Pausenzettel-Export"
                    Me.CsvExp.QuavitoMode = 4
                    Me.CsvExp.quavitoTxtFile.Text = _LastCSVDir
                    Me.CsvExp.Visible = True
                    Me.CsvExp.Focus()
                Else
                    strSht = "Es sind keine Daten vorhanden und/oder ausgewählt." & vbNewLine & vbNewLine & _
                      "Bitte wählen Sie zunächst mindestens ein Fahrzeug und " & vbNewLine & _
                      "einen Zeitraum und markieren Sie dann die Schichten, " & vbNewLine & _
                      "in der Liste, für die Pausenzettel erstellt werden sollen."
                    QuavitoMsgBox.ShowHint(Me, strSht, "Fehlende Auswahl", ucQuavitoMsg.SymbolMode.TMXMBSM_Hint)
                    ' Switching tabs from inside this handler re-enters it with cSEL_SHT.
                    Me.quavitoTab.QuavitoSetToFunctionID(cSEL_SHT)
                End If

            ' The Insika panel's export button follows ShiftsSelected, so it is only enabled while
            ' a shift row carrying a QuavitoSelectionItem is checked.
            Case cSEL_ISK
                strNewSel = GetListSelectStr()

                If Not strNewSel.Equals(_ListSel) Then
                    'Selektion war geändert und ist nicht durch Next hoch gesetzt
                    _ShiftSelIDs = String.Empty
                End If

                Me.FzgSel.Visible = False
                Me.MonSel.Visible = False
                Me.ShiftDisp.Visible = False
                Me.CsvExp.Visible = False
                Me.OtherExp.Visible = False
                Me.InSkExp.quavitoTxtFile.Text = _LastInsikaDir
                Me.InSkExp.Visible = True
                Me.InSkExp.quavitoBtnExp.Enabled = ShiftsSelected()
                Me.InSkExp.Focus()

            ' The Excel panel gets the vehicle IDs, the period bounds, the user-change flag and
            ' the single-shift pick; it does its own export from these.
            Case cSEL_CSV
                strNewSel = GetListSelectStr()

                If Not strNewSel.Equals(_ListSel) Then
                    'Selektion war geändert und ist nicht durch Next hoch gesetzt
                    _ShiftSelIDs = String.Empty
                End If

                Me.FzgSel.Visible = False
                Me.MonSel.Visible = False
                Me.ShiftDisp.Visible = False
                Me.CsvExp.Visible = False
                Me.InSkExp.Visible = False
                ' Without the period index and with the outer separators trimmed, e.g. "12;15".
                Me.OtherExp.QuavitoCarDbID = GetListSelectStr(False)
                Me.GetStartEndOfSel(OtherExp.QuavitoStart, OtherExp.QuavitoEnde)

                Me.OtherExp.QuavitoUsrActiveSelection = _UserChgeSelection
                Me.OtherExp.QuavitoShftIDs = _ShiftSelIDs
                Me.OtherExp.Visible = True
                Me.OtherExp.Focus()

            Case Else

        End Select
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Disabling first and then enabling leaves the dependent tabs enabled exactly while at least
    ''' one vehicle is checked. PDF, break and Insika tabs are enabled here even before any shift
    ''' row is checked; ShiftDisp_QuavitoRowCheckedChanged narrows them once the list is used.
    ''' </summary>
    Private Sub FzgSel_QuavitoCheckedChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles FzgSel.QuavitoCheckedChanged
        Me.quavitoTab.QuavitoDisable(cSEL_SHT & ";" & cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
        If Me.FzgSel.QuavitoGetCheckedCount > 0 Then
            Me.quavitoTab.QuavitoEnable(cSEL_SHT & ";" & cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
            Me.InSkExp.quavitoBtnExp.Enabled = ShiftsSelected()
            _UserChgeSelection = True
        Else
            _UserChgeSelection = False
        End If
    End Sub

    Private Sub MonSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles MonSel.QuavitoMarkingChanged
        _UserChgeSelection = True
    End Sub

    ''' <summary>
    ''' PDF, break and Insika follow whether any shift row is checked; the Shifts tab itself stays
    ''' as it is.
    ''' </summary>
    Private Sub ShiftDisp_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles ShiftDisp.QuavitoRowCheckedChanged
        If ShiftDisp.GetCheckedRowCount > 0 Then
            Me.quavitoTab.QuavitoEnable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
        Else
            Me.quavitoTab.QuavitoDisable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
        End If
    End Sub



#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Asks the gateway for one vehicle's shift tree and returns the result as a collection. A
    ''' missing result or one that is not a QuavitoSelectionItemCollection gives an empty
    ''' collection, and any exception does too, so callers never receive Nothing from here.
    ''' </summary>
    Private Function GetShiftData(ByVal SelectType As Integer, ByVal ID As Integer) As QuavitoSelectionItemCollection
        Try
            Dim vonMon As Integer = -1
            Dim bisMon As Integer = -2
            Dim shList As New QuavitoSelectionItemCollection
            Select Case SelectType
                Case 0 To 11
                    vonMon = SelectType + 1
                    bisMon = vonMon
                Case 12 'QUARTAL_1
                    vonMon = 1
                    bisMon = 3
                Case 13 'QUARTAL_2
                    vonMon = 4
                    bisMon = 6
                Case 14 'QUARTAL_3
                    vonMon = 7
                    bisMon = 9
                Case 15 'QUARTAL_4
                    vonMon = 10
                    bisMon = 12
                Case 16 ' 1TES_HALBJAHR
                    vonMon = 1
                    bisMon = 6
                Case 17 ' 2TES_HALBJAHR
                    vonMon = 7
                    bisMon = 12
                Case 18 ' FULL_YEAR
                    vonMon = 0
                    bisMon = 0
                Case Else
                    shList = New QuavitoSelectionItemCollection
            End Select
            Dim altList As New QuavitoSelectionItemCollection
            ' The period argument is one above the list index, e.g. index 12 passes 13; the last
            ' argument is 0.
            Call _GtwAcc.GetShiftTreeList(SelectType + 1, ID, 0)

            If _GtwAcc.HasResult Then

                Try
                    shList = CType(_GtwAcc.Result, QuavitoSelectionItemCollection)
                Catch ex As Exception
                    shList = New QuavitoSelectionItemCollection
                End Try

            End If
            Return shList

        Catch ex As Exception
            Return New QuavitoSelectionItemCollection
        End Try

    End Function

    ''' <summary>
    ''' Fetches shifts vehicle by vehicle through GetShiftData and appends them in vehicle order,
    ''' without sorting. A vehicle whose fetch throws contributes nothing but does not stop the
    ''' others.
    ''' </summary>
    Private Function GetAllData() As QuavitoSelectionItemCollection
        Dim FzgData As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Dim allItemDat As New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Dim itmTemp As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem

        Try
            FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection

            For Each itmTemp In FzgSel.QuavitoGetSelectedItems

                Try
                    FzgData = GetShiftData(MonSel.lvwSel.SelectedIndex, itmTemp.IDint32)
                    If FzgData Is Nothing Then
                        FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
                    End If
                Catch ex As Exception
                    FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
                End Try

                Dim itmSt As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem

                For Each itmSt In FzgData
                    allItemDat.Add(itmSt)
                Next
            Next
            GetAllData = allItemDat

        Catch ex As Exception
            GetAllData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        End Try
    End Function
    ''' <summary>
    ''' Builds one ";"-joined string of all checked vehicle IDs, fetches every shift for them and
    ''' the chosen period in a single gateway call, and returns them sorted by ShiftSorter. Any
    ''' exception returns an empty collection, which FillList shows as "Keine Daten!".
    ''' </summary>
    Private Function GetAllDataExt() As QuavitoSelectionItemCollection
        Dim FzgData As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Dim allItemDat As New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Dim itmTemp As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem
        Dim FzgSelStr As String


        Try
            FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
            FzgSelStr = String.Empty

            For Each itmTemp In FzgSel.QuavitoGetSelectedItems
                ' The string keeps its trailing separator, e.g. vehicles 12 and 15 give "12;15;",
                ' and is passed to the gateway that way.
                FzgSelStr &= itmTemp.IDint32 & ";"

                Try
                    If FzgData Is Nothing Then
                        FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
                    End If
                Catch ex As Exception
                    FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
                End Try

                Dim itmSt As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem

                For Each itmSt In FzgData
                    allItemDat.Add(itmSt)
                Next
            Next

            ' The period index is raised by one, e.g. list index 0 passes 1 and index 18 passes
            ' 19.
            If _GtwAcc.GetShiftListData(Me.MonSel.lvwSel.SelectedIndex + 1, FzgSelStr, "") Then 'Monat 1 bis 12
                If _GtwAcc.HasResult Then

                    Try
                        ' A result of another type leaves an empty collection, so the list shows
                        ' no shifts instead of failing.
                        FzgData = CType(_GtwAcc.Result, QuavitoSelectionItemCollection)
                    Catch ex As Exception
                        FzgData = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
                    End Try

                End If

            End If


            'sort

            Dim slist As New ArrayList
            ' Copied into an ArrayList because ArrayList.Sort accepts the IComparer ShiftSorter
            ' implements.
            For Each s As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem In FzgData
                slist.Add(s)
            Next

            slist.Sort(New ShiftSorter)

            For Each s As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem In slist
                allItemDat.Add(s)
            Next

            Return allItemDat

        Catch ex As Exception
            Return New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the shift list from scratch. Each item becomes one row: start time from ListLabel,
    ''' then name, taxameter revenue, total revenue, total km, occupied km and revenue per km from
    ''' the "|"-separated fields of ValueString. Sums are kept across rows and shown in the footers
    ''' only if every numeric field parsed; the list is redrawn even when an exception stops the
    ''' fill.
    ''' </summary>
    Private Sub FillList(ByVal Data As QuavitoSelectionItemCollection, ByVal FromPerson As Boolean)
        Dim colItem As QuavitoCcListItem
        Dim rowItem As QuavitoCcListRow
        Dim WorkFromPerson As Boolean
        Dim AllDatOK As Boolean
        Dim dat As System.DateTime
        Dim dval As Decimal
        Dim SumUmt As Decimal = 0
        Dim SumUmg As Decimal = 0
        Dim SumKmT As Decimal = 0
        Dim SumKmB As Decimal = 0
        Dim SumKmG As Decimal
        Dim RowKmT As Decimal

        Try
            WorkFromPerson = FromPerson
            rowItem = Nothing
            colItem = Nothing
            AllDatOK = True

            ' Clearing first means rows are never appended to an older result.
            Me.ShiftDisp.Rows.Clear()
            ' Nothing and an empty collection both give a single "Keine Daten!" row with no Tag;
            ' AllDatOK stays True, so the footers show zero sums.
            If Data Is Nothing Then
                rowItem = Me.ShiftDisp.Rows.Add
                rowItem.Add("Keine Daten!")
            ElseIf Data.Count = 0 Then
                rowItem = Me.ShiftDisp.Rows.Add
                rowItem.Add("Keine Daten!")
            Else

                For Each itmTemp As QuavitoSelectionItem In Data
                    Dim DataStr As String()
                    DataStr = Nothing

                    Try
                        ' Field layout used below: 0 taxameter revenue, 1 total revenue, 2 total
                        ' km, 3 occupied km, 7 name for vehicle-based rows, 8 and 9 for
                        ' person-based rows.
                        DataStr = itmTemp.ValueString.Split("|".ToCharArray)

                    Catch ex As Exception
                        DataStr = Nothing
                    End Try

                    rowItem = Me.ShiftDisp.Rows.Add
                    ' Date.TryParse uses the current culture; a label that does not parse is shown
                    ' as plain text.
                    If Date.TryParse(itmTemp.ListLabel, dat) Then
                        rowItem.Add(dat)
                    Else
                        rowItem.Add(itmTemp.ListLabel)
                    End If

                    Try
                        ' Export and check handlers read the shift ID back from Tag and skip rows
                        ' whose Tag is not a QuavitoSelectionItem.
                        rowItem.Tag = itmTemp.MyClone

                        If Not DataStr Is Nothing Then
                            ' Person-based rows show field 8 in upper case, " / " and field 9,
                            ' e.g. "MEIER / 12"; a ValueString with fewer fields makes the index
                            ' throw and the Catch below appends five empty cells.
                            If WorkFromPerson Then
                                rowItem.Add(DataStr(8).ToUpper & " / " & DataStr(9))
                            Else
                                rowItem.Add(DataStr(7))
                            End If
                            ' A value that does not parse with the current culture is shown as raw
                            ' text and marks the footer totals as not computable.
                            If Decimal.TryParse(DataStr(0), dval) Then
                                rowItem.Add(dval)
                                SumUmt += dval
                            Else
                                rowItem.Add(DataStr(0))
                                AllDatOK = False
                            End If
                            If Decimal.TryParse(DataStr(1), dval) Then
                                rowItem.Add(dval)
                                SumUmg += dval
                                ' SumKmG holds this row's total revenue and RowKmT this row's
                                ' total km; both feed the per-km cell below.
                                SumKmG = dval
                            Else
                                rowItem.Add(DataStr(1))
                                AllDatOK = False
                            End If
                            If Decimal.TryParse(DataStr(2), dval) Then
                                rowItem.Add(dval)
                                SumKmT += dval
                                RowKmT = dval
                            Else
                                rowItem.Add(DataStr(2))
                                AllDatOK = False
                            End If
                            If Decimal.TryParse(DataStr(3), dval) Then
                                rowItem.Add(dval)
                                SumKmB += dval
                            Else
                                rowItem.Add(DataStr(3))
                                AllDatOK = False
                            End If
                            Try
                                ' Per-row revenue per km, e.g. 135 / 80 = 1.6875, shown with two
                                ' decimals as 1.69. Zero km throws a DivideByZeroException, which
                                ' the empty Catch swallows, so that row gets no seventh cell.
                                dval = SumKmG / RowKmT
                                rowItem.Add(dval)
                            Catch ex As Exception

                            End Try

                        Else
                            ' Five empty cells pad the name and the four numeric columns when
                            ' ValueString could not be split.
                            rowItem.Add("")
                            rowItem.Add("")
                            rowItem.Add("")
                            rowItem.Add("")
                            rowItem.Add("")
                        End If

                    Catch ex As Exception
                        rowItem.Add("")
                        rowItem.Add("")
                        rowItem.Add("")
                        rowItem.Add("")
                        rowItem.Add("")
                    End Try

                Next
            End If
            'Summen

            If AllDatOK Then
                ' Item(1) sits under the name column and takes the label; items 2 to 5 take the
                ' column sums, e.g. total revenue 270 and total km 160 give 270 / 160 = 1.6875,
                ' shown as 1.69 in Item(6).
                With ShiftDisp.Footers
                    .Item(1).Text = "Summen:"
                    .Item(1).HeaderAlignment = ContentAlignment.MiddleRight
                    .Item(2).Text = SumUmt.ToString("#,##0.00")
                    .Item(3).Text = SumUmg.ToString("#,##0.00")
                    .Item(4).Text = SumKmT.ToString("#,##0.0")
                    .Item(5).Text = SumKmB.ToString("#,##0.0")
                    Try
                        ' With zero total km, as after "Keine Daten!", the division throws and
                        ' Item(6) keeps whatever text it already had.
                        .Item(6).Text = (SumUmg / SumKmT).ToString("#,##0.00")
                    Catch ex As Exception

                    End Try
                End With
            Else
                ' A single unparsable value blanks every total, so partial sums are never shown as
                ' if complete.
                With ShiftDisp.Footers
                    .Item(1).Text = "Summen nicht berechnet"
                    .Item(1).HeaderAlignment = ContentAlignment.MiddleRight
                    .Item(2).Text = ""
                    .Item(3).Text = ""
                    .Item(4).Text = ""
                    .Item(5).Text = ""
                    Try
                        .Item(6).Text = ""
                    Catch ex As Exception

                    End Try
                End With

            End If
        Catch ex As Exception

        Finally
            ' In Finally so rows added before an exception are still painted.
            ShiftDisp.Redraw()
        End Try

    End Sub

    ''' <summary>
    ''' Key with the period index appended, the form _ListSel is compared against.
    ''' </summary>
    Private Function GetListSelectStr() As String
        Return GetListSelectStr(True)
    End Function

    ''' <summary>
    ''' Joins the checked vehicle IDs, each followed by ";". With the period index the result is
    ''' e.g. "12;15;3"; without it the separators are trimmed to "12;15". No vehicles and index 3
    ''' give "3" or an empty string; an exception gives an empty string.
    ''' </summary>
    Private Function GetListSelectStr(ByVal WithMonthSel As Boolean) As String

        Try
            Dim ItmStr As System.Text.StringBuilder
            ItmStr = New System.Text.StringBuilder

            For Each itmTemp As QuavitoSelectionItem In FzgSel.QuavitoGetSelectedItems
                ItmStr.Append(String.Concat(itmTemp.IDint32.ToString, ";"))
            Next
            If WithMonthSel Then
                ItmStr.Append(Me.MonSel.lvwSel.SelectedIndex.ToString)
                Return ItmStr.ToString()
            Else
                Return ItmStr.ToString().Trim(";".ToCharArray)
            End If


        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Checks every row, including a "Keine Daten!" row, and sets IsChecked on tags that are
    ''' FzgListItem. Returns False if the loop throws.
    ''' </summary>
    Friend Function QuavitoCheckAll() As Boolean

        Try
            QuavitoCheckAll = True
            ' Setting Checked in code here is followed by the tab update in Finally, so the tab
            ' state does not depend on the list raising its checked event.
            For Each itmTemp As QuavitoCcListRow In Me.ShiftDisp.Rows
                itmTemp.ListItem(0).Checked = True

                Try
                    If TypeOf itmTemp.Tag Is FzgListItem Then
                        CType(itmTemp.Tag, FzgListItem).IsChecked = True
                    End If

                Catch ex As Exception

                End Try
            Next
            ShiftDisp.Redraw()
            QuavitoCheckAll = True

        Catch ex As Exception
            QuavitoCheckAll = False
        Finally
            ' Finally applies the same rule as ShiftDisp_QuavitoRowCheckedChanged, so the tabs
            ' match the checks even when the loop stopped early.
            If Me.ShiftDisp.GetCheckedRowCount > 0 Then
                Me.quavitoTab.QuavitoEnable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
            Else
                Me.quavitoTab.QuavitoDisable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Unchecks every row the same way; the dependent tabs are disabled in Finally whether or not
    ''' the loop finished.
    ''' </summary>
    Friend Function QuavitoUncheckAll() As Boolean
        Try
            QuavitoUncheckAll = True
            For Each itmTemp As QuavitoCcListRow In Me.ShiftDisp.Rows
                itmTemp.ListItem(0).Checked = False
                Try
                    If TypeOf itmTemp.Tag Is FzgListItem Then
                        CType(itmTemp.Tag, FzgListItem).IsChecked = False
                    End If
                Catch ex As Exception

                End Try
            Next
            ShiftDisp.Redraw()
            QuavitoUncheckAll = True

        Catch ex As Exception
            QuavitoUncheckAll = False
        Finally

            Me.quavitoTab.QuavitoDisable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
        End Try
    End Function
    ''' <summary>
    ''' Flips each row's check and copies the new state into FzgListItem tags; the tab state is
    ''' recomputed from the checked row count afterwards.
    ''' </summary>
    Friend Function QuavitoInvCheck() As Boolean
        Try
            For Each itmTemp As QuavitoCcListRow In Me.ShiftDisp.Rows
                itmTemp.ListItem(0).Checked = Not itmTemp.ListItem(0).Checked
                Try
                    If TypeOf itmTemp.Tag Is FzgListItem Then
                        CType(itmTemp.Tag, FzgListItem).IsChecked = itmTemp.ListItem(0).Checked
                    End If

                Catch ex As Exception

                End Try
            Next
            ShiftDisp.Redraw()
            QuavitoInvCheck = True

        Catch ex As Exception
            QuavitoInvCheck = False
        Finally
            If Me.ShiftDisp.GetCheckedRowCount > 0 Then
                Me.quavitoTab.QuavitoEnable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
            Else
                Me.quavitoTab.QuavitoDisable(cSEL_PDF & ";" & cSEL_BRK & ";" & cSEL_ISK)
            End If

        End Try
    End Function
#End Region

#Region "Mouse Events"
    ''' <summary>
    ''' These three items come from the cmsSel context menu attached to ShiftDisp in ucExport_Load.
    ''' </summary>
    Private Sub tsmiAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAll.Click
        Call QuavitoCheckAll()
    End Sub

    Private Sub tsmiInv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiInv.Click
        Call QuavitoInvCheck()
    End Sub

    Private Sub tsmiNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiNo.Click
        Call QuavitoUncheckAll()
    End Sub
#End Region

#Region "Gen Export File Evt "
    ''' <summary>
    ''' Runs when the CsvExp panel asks for an export and branches on QuavitoMode. Mode 1 writes a
    ''' text file of per-shift export data, mode 2 builds a PDF of the shifts for the chosen
    ''' vehicles and period, and mode 4 builds a PDF of break sheets for the checked shifts. Any
    ''' exception that escapes a branch ends in the hint at the bottom with the exception message.
    ''' </summary>
    Private Sub CsvExp_QuavitoGenExp(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CsvExp.QuavitoGenExp
        Try
            Dim tmpList As QuavitoSelectionItemCollection
            Dim itmTemp As QuavitoSelectionItem
            Dim start_Date As System.DateTime
            Dim Ende_date As System.DateTime
            Dim OutFile As String
            Dim ActMon As Integer
            Dim inerval As System.Text.StringBuilder
            Dim DataSaver As QuavitoSaveData
            Dim myStream As System.IO.MemoryStream

            ' Mode 2 is set by the PDF tab and mode 4 by the break-sheet tab in
            ' quavitoTab_QuavitoNewSelection.
            Select Case CsvExp.QuavitoMode
                ' Collects one text block per checked row, each added with AppendLine, and saves
                ' the whole text encoded as UTF-8 to the path in the panel's text box.
                Case 1 ' Pausenzettel (Text)
                    inerval = New System.Text.StringBuilder
                    For Each Row As QuavitoCcListRow In Me.ShiftDisp.DisplayedRows

                        Try
                            If Row.ListItem(0).Checked Then


                                ' A Tag that is not a QuavitoSelectionItem makes CType throw; the
                                ' per-row Catch skips that row and goes on.
                                itmTemp = CType(Row.Tag, QuavitoSelectionItem)

                                If Not itmTemp Is Nothing Then

                                    With _GtwAcc
                                        If .GetShiftExportData(itmTemp.IDint32, 0) Then
                                            If .HasResult Then
                                                inerval.AppendLine(CStr(_GtwAcc.Result))
                                            End If
                                        End If
                                    End With

                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next

                    DataSaver = New QuavitoSaveData
                    myStream = New IO.MemoryStream((New System.Text.UTF8Encoding).GetBytes(inerval.ToString))

                    ' The show button is only enabled when the save reports OK, so a cancelled or
                    ' failed save leaves it as it was.
                    If DataSaver.SaveData(myStream, CsvExp.quavitoTxtFile.Text) = DialogResult.OK Then
                        CsvExp.quavitoBtnShow.Enabled = True
                    End If

                ' When HandleRight returns False the handler leaves without exporting and the
                ' panel stays unchanged.
                Case 2 ' PDF-Export Schichten
                    If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\PDF\ShtPdf") Then
                        Exit Sub
                    End If

                    ' Vehicle IDs are joined with "," and keep a trailing comma, e.g. "12,15,",
                    ' unlike the ";"-joined strings used elsewhere in this control.
                    inerval = New System.Text.StringBuilder

                    'Alle angekreuzten Fahrzeuge in die Liste einlesen
                    For Each itmTemp In FzgSel.QuavitoGetSelectedItems
                        Try
                            inerval.Append(CStr(itmTemp.IDint32) & ",")
                        Catch ex As Exception

                        End Try

                    Next

                    ' Placeholder bounds; every branch of the Select below replaces them.
                    start_Date = New System.DateTime(1900, 1, 1)
                    Ende_date = New System.DateTime(2100, 1, 1)
                    tmpList = New QuavitoSelectionItemCollection
                    'Monat oder Jahr auswählen:
                    ActMon = MonSel.lvwSel.SelectedIndex
                    'Auswahl des Jahres oder Monats
                    OutFile = "FzgShts_"

                    ' Maps the period index to a file name and a range from start_Date up to, but
                    ' not including, Ende_date. Example: index 2 gives the localized name of month
                    ' 3 in the name, start on 1 March and end on 1 April of WorkYear.
                    Select Case MonSel.lvwSel.SelectedIndex
                        Case 0 To 10
                            OutFile &= MonthName(MonSel.lvwSel.SelectedIndex + 1, False) & "_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, ActMon + 1, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear, ActMon + 2, 1)
                        ' December needs its own case because ActMon + 2 would be month 13; the
                        ' range ends on 1 January of the next year.
                        Case 11
                            OutFile &= MonthName(MonSel.lvwSel.SelectedIndex + 1, False) & "_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 12, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear + 1, 1, 1)
                        Case 12 'QUARTAL_1
                            OutFile &= "Quartal_1_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear, 4, 1)
                        Case 13 'QUARTAL_2
                            OutFile &= "Quartal_2_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 4, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear, 7, 1)
                        Case 14 'QUARTAL_3
                            OutFile &= "Quartal_3_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 7, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear, 10, 1)
                        Case 15 'QUARTAL_4
                            OutFile &= "Quartal_4_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 10, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear + 1, 1, 1)
                        Case 16 ' 1TES_HALBJAHR
                            OutFile &= "1tes_Halbj_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear, 7, 1)
                        Case 17 ' 2TES_HALBJAHR
                            OutFile &= "2tes_Halbj_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 7, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear + 1, 1, 1)
                        Case 18 ' FULL_YEAR
                            OutFile &= "Gesamtjahr_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear + 1, 1, 1)
                        ' Any other index, such as -1 with nothing marked, is treated like the
                        ' full year.
                        Case Else
                            OutFile &= "Gesamtjahr_" & _GtwAcc.WorkYear.ToString & ".PDF"
                            start_Date = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                            Ende_date = New System.DateTime(_GtwAcc.WorkYear + 1, 1, 1)
                    End Select

                    ' A single-shift pick gets its own name with a time stamp, e.g.
                    ' "FzgShts_<month>_<year>_Einzelauswahl_<yyyy_MM_dd_HH_mm_ss>.PDF", so
                    ' repeated picks do not overwrite one another or the period file.
                    If Not String.IsNullOrEmpty(_ShiftSelIDs) Then
                        OutFile = System.IO.Path.GetFileNameWithoutExtension(OutFile) & "_Einzelauswahl_" & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".PDF"
                    End If

                    With _GtwAcc
                        ' Sends the comma-joined vehicle list, the half-open range and the
                        ' ";"-joined single-shift IDs, which are empty when the whole period is
                        ' wanted.
                        If .GetPdfOfMultiShifts2(inerval.ToString, start_Date, _
                            Ende_date, _ShiftSelIDs) Then
                            If .HasResult Then
                                ' The type check ignores case. For "BLOB!PDF" the Result string is
                                ' handed to BlobMove with the target path; any other type is read
                                ' as a byte array and saved directly.
                                If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                                    ' The folder text and OutFile are joined without a separator,
                                    ' so quavitoTxtFile.Text must end with "\" for the file to
                                    ' land inside that folder.
                                    If .BlobMove(CStr(.Result), CsvExp.quavitoTxtFile.Text & OutFile) Then
                                        CsvExp.quavitoBtnShow.Enabled = True
                                        CsvExp.QuavitoLastFile = CsvExp.quavitoTxtFile.Text & OutFile
                                    End If
                                Else
                                    ' A Result that is not a byte array makes the cast throw,
                                    ' which ends in the export-failed hint.
                                    DataSaver = New QuavitoSaveData
                                    myStream = New IO.MemoryStream(CType(.Result, Byte()))

                                    If DataSaver.SaveData(myStream, CsvExp.quavitoTxtFile.Text & OutFile) = DialogResult.OK Then
                                        CsvExp.quavitoBtnShow.Enabled = True
                                        CsvExp.QuavitoLastFile = CsvExp.quavitoTxtFile.Text & OutFile
                                    End If

                                End If

                            End If
                        End If
                    End With

                ' Break sheets for the checked shifts are written to one PDF whose path comes from
                ' the panel's text box.
                Case 4 ' PDF-Export Pausenzettel


                    If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\PDF\BrkPdf") Then
                        Exit Sub
                    End If

                    Dim OutStr As System.Text.StringBuilder
                    Dim FLstr As String = "Pausenzettel.PDF"
                    OutStr = New System.Text.StringBuilder
                    Try
                        ' GetFileName returns an empty string when the text ends with a separator,
                        ' e.g. "Out\" becomes "Out\Pausenzettel.PDF", while "Out\x.pdf" is used
                        ' unchanged as the file name.
                        If String.IsNullOrEmpty(System.IO.Path.GetFileName(CsvExp.quavitoTxtFile.Text)) Then
                            FLstr = CsvExp.quavitoTxtFile.Text & FLstr
                        Else
                            FLstr = CsvExp.quavitoTxtFile.Text
                        End If
                    Catch ex As Exception

                    End Try

                    ' Iterates Rows and accepts only rows whose Tag is a QuavitoSelectionItem,
                    ' giving a list such as "101,102,".
                    For Each Row As QuavitoCcListRow In Me.ShiftDisp.Rows
                        Try
                            If Row.ListItem(0).Checked Then


                                If TypeOf Row.Tag Is QuavitoSelectionItem Then
                                    itmTemp = CType(Row.Tag, QuavitoSelectionItem)
                                    OutStr.Append(itmTemp.IDint32.ToString & ",")
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    Next

                    With _GtwAcc
                        ' An empty ID string is still sent when no row qualifies; what the gateway
                        ' returns then decides whether a file is written.
                        If .GetPdfForShiftBreaks(OutStr.ToString) Then
                            If .HasResult Then
                                If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                                    If .BlobMove(CStr(.Result), FLstr) Then
                                        CsvExp.quavitoBtnShow.Enabled = True
                                        CsvExp.QuavitoLastFile = FLstr
                                    End If
                                Else
                                    DataSaver = New QuavitoSaveData
                                    myStream = New IO.MemoryStream(CType(.Result, Byte()))

                                    If DataSaver.SaveData(myStream, FLstr) = DialogResult.OK Then
                                        CsvExp.quavitoBtnShow.Enabled = True
                                        CsvExp.QuavitoLastFile = FLstr
                                    End If

                                End If

                            End If
                        End If
                    End With


            End Select
        Catch ex As Exception
            ' Only exceptions outside the per-row and per-call Catch blocks reach this message.
            QuavitoMsgBox.ShowHint(Me, "Der Export konnte nicht erstellt werden." & vbNewLine & vbNewLine & ex.Message, "Export", ucQuavitoMsg.SymbolMode.TMXMBSM_Hint)
        End Try
    End Sub

    ''' <summary>
    ''' Exports Insika XML files for the checked shift rows. The gateway returns text with one
    ''' record per line, a Base64 file name and Base64 content separated by "|"; each record is
    ''' saved as name plus ".xml" in the chosen folder. Without the Insika right the handler returns
    ''' without exporting.
    ''' </summary>
    Private Sub InSkExp_QuavitoGenExp(ByVal Sender As Object, ByVal e As System.EventArgs) Handles InSkExp.QuavitoGenExp
        Try
            If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\Dta\Insika") Then
                Exit Sub
            End If
            Dim sToAllItems As System.Text.StringBuilder
            Dim VerData As System.IO.StringReader
            Dim step1 As Integer = 0
            Dim Path As String = InSkExp.quavitoTxtFile.Text
            Dim FZID As String
            sToAllItems = New System.Text.StringBuilder

            ' The trailing "\" lets Path and the file name be joined by plain concatenation and
            ' gives IsInFolder a folder path.
            If Not Path.EndsWith("\") Then Path &= "\"
            ' DirectoryInfo.Create also creates missing parent folders; an invalid path throws and
            ' ends the handler through the outer Catch.
            Dim dirInfo As New System.IO.DirectoryInfo(Path)
            If Not dirInfo.Exists Then
                dirInfo.Create()
            End If
            FZID = String.Empty

            ' Only checked rows whose Tag is a QuavitoSelectionItem add an ID, e.g. "101,102,";
            ' the trailing comma is sent as is.
            For Each Row As QuavitoCcListRow In Me.ShiftDisp.DisplayedRows
                Try
                    If Row.ListItem(0).Checked Then


                        Dim itmTemp As QuavitoSelectionItem
                        itmTemp = CType(Row.Tag, QuavitoSelectionItem)

                        If Not itmTemp Is Nothing Then

                            FZID &= itmTemp.IDint32.ToString & ","

                        End If
                    End If
                Catch ex As Exception

                End Try
            Next

            Try


                With _GtwAcc

                    If .GetShiftVerifyData(FZID) Then
                        If .HasResult Then
                            VerData = New System.IO.StringReader(CStr(.Result))
                            Dim Rowstr As String = Nothing

                            ' ReadLine returns Nothing after the last line, which ends the loop;
                            ' empty lines are skipped without touching the file system.
                            Do
                                Rowstr = VerData.ReadLine
                                If Not String.IsNullOrEmpty(Rowstr) Then
                                    Try
                                        Dim DataArray() As String
                                        DataArray = Rowstr.Split("|".ToCharArray)
                                        Dim Fname As String
                                        Dim SavData As QuavitoSaveData
                                        Dim fData As System.IO.MemoryStream
                                        ' The name is decoded as ASCII; bad Base64 or a line
                                        ' without "|" throws, and the per-line Catch drops just
                                        ' that record.
                                        Fname = (New System.Text.ASCIIEncoding).GetString(System.Convert.FromBase64String(DataArray(0)))
                                        SavData = New QuavitoSaveData
                                        fData = New System.IO.MemoryStream(System.Convert.FromBase64String(DataArray(1)))

                                        ' IsInFolder resolves the combined path, so a decoded name
                                        ' containing "..\" that leads out of Path is not saved.
                                        If IsInFolder(Path, Path & Fname & ".xml") Then
                                            If SavData.SaveData(fData, Path & Fname & ".xml") = DialogResult.OK Then
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If
                            Loop Until Rowstr Is Nothing
                            ' Enabled once a result was read, even if no record could be saved.
                            InSkExp.quavitoBtnShow.Enabled = True
                        End If
                    End If

                End With
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Like InSkExp_QuavitoGenExp, but selects by the checked vehicles and the chosen period
    ''' instead of checked shift rows, and asks the gateway with an inclusive date range.
    ''' </summary>
    Private Sub InSkExp_QuavitoGenExpSeq(ByVal Sender As Object, ByVal e As System.EventArgs) Handles InSkExp.QuavitoGenExpSeq
        Try
            If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\Dta\Insika") Then
                Exit Sub
            End If
            Dim sToAllItems As System.Text.StringBuilder
            Dim VerData As System.IO.StringReader
            Dim step1 As Integer = 0
            Dim StrtDat As System.DateTime
            Dim EndeDat As System.DateTime
            Dim Path As String = InSkExp.quavitoTxtFile.Text
            Dim FZID As String
            sToAllItems = New System.Text.StringBuilder

            If Not Path.EndsWith("\") Then Path &= "\"
            Dim dirInfo As New System.IO.DirectoryInfo(Path)
            If Not dirInfo.Exists Then
                dirInfo.Create()
            End If
            FZID = String.Empty

            ' Vehicle IDs are joined with "," and keep the trailing comma, e.g. "12,15,".
            For Each shc As QuavitoSelectionItem In Me.FzgSel.QuavitoGetSelectedItems

                Try

                    FZID &= shc.IDint32 & ","

                Catch ex As Exception

                End Try
            Next
            StrtDat = New System.DateTime(1900, 1, 1)
            EndeDat = New System.DateTime(2100, 1, 1)
            Dim tmpList As New QuavitoSelectionItemCollection
            'Monat oder Jahr auswählen:
            Dim ActMon As Integer = MonSel.lvwSel.SelectedIndex

            ' Unlike the PDF export, the range here is closed: it ends on the last day of the
            ' period rather than the first day after it.
            Select Case MonSel.lvwSel.SelectedIndex
                ' The last day is found by going back one day from the first of the next month,
                ' e.g. index 1 gives 1 March minus one day, the last day of February, leap years
                ' included. December is handled apart because month 13 would throw.
                Case 0 To 10
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, ActMon + 1, 1)
                    EndeDat = New System.DateTime(Me._GtwAcc.WorkYear, ActMon + 2, 1)
                    EndeDat = EndeDat.AddDays(-1)
                Case 11
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 12, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 12, 31)
                Case 12 'QUARTAL_1
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 3, 31)
                Case 13 'QUARTAL_2
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 4, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 6, 30)
                Case 14 'QUARTAL_3
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 7, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 9, 30)
                Case 15 'QUARTAL_4
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 10, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 12, 31)
                Case 16 ' 1TES_HALBJAHR
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 6, 30)
                Case 17 ' 2TES_HALBJAHR
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 7, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 12, 31)
                Case 18 ' FULL_YEAR
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 12, 31)
                Case Else
                    StrtDat = New System.DateTime(_GtwAcc.WorkYear, 1, 1)
                    EndeDat = New System.DateTime(_GtwAcc.WorkYear, 12, 31)
            End Select
            ' Moves the end to 23:59:59.900 of the last day, e.g. 31 December 00:00 becomes 31
            ' December 23:59:59.900, so shifts on that day fall inside the range.
            EndeDat = EndeDat.AddHours(23)
            EndeDat = EndeDat.AddMinutes(59)
            EndeDat = EndeDat.AddSeconds(59)
            EndeDat = EndeDat.AddMilliseconds(900)

            Try


                With _GtwAcc

                    If .GetShiftVerifyData3(FZID, StrtDat, EndeDat) Then
                        If .HasResult Then
                            VerData = New System.IO.StringReader(CStr(.Result))
                            Dim Rowstr As String = Nothing

                            Do
                                Rowstr = VerData.ReadLine
                                If Not String.IsNullOrEmpty(Rowstr) Then
                                    Try
                                        Dim DataArray() As String
                                        DataArray = Rowstr.Split("|".ToCharArray)
                                        Dim Fname As String
                                        Dim SavData As QuavitoSaveData
                                        Dim fData As System.IO.MemoryStream
                                        Fname = (New System.Text.ASCIIEncoding).GetString(System.Convert.FromBase64String(DataArray(0)))
                                        SavData = New QuavitoSaveData
                                        fData = New System.IO.MemoryStream(System.Convert.FromBase64String(DataArray(1)))

                                        ' Same folder check as in InSkExp_QuavitoGenExp. A name
                                        ' that resolves outside Path is skipped.
                                        If IsInFolder(Path, Path & Fname & ".xml") Then
                                            If SavData.SaveData(fData, Path & Fname & ".xml") = DialogResult.OK Then
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If
                            Loop Until Rowstr Is Nothing
                            InSkExp.quavitoBtnShow.Enabled = True
                        End If
                    End If

                End With
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' True as soon as one displayed row is checked and tagged with a QuavitoSelectionItem, so a
    ''' checked "Keine Daten!" row never counts. No rows, or an exception, give False.
    ''' </summary>
    Private Function ShiftsSelected() As Boolean

        Try
            ShiftsSelected = False
            For Each itmTemp As QuavitoCcListRow In Me.ShiftDisp.DisplayedRows

                If itmTemp.ListItem(0).Checked And TypeOf itmTemp.Tag Is QuavitoSelectionItem Then
                    Return True
                End If
            Next


        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tells whether FileName resolves to a path inside Folder. Both paths are made absolute with
    ''' GetFullPath, relative ones against the current directory, and compared ignoring case.
    ''' </summary>
    Private Shared Function IsInFolder(ByVal Folder As String, ByVal FileName As String) As Boolean
        Dim baseFull As String = System.IO.Path.GetFullPath(Folder)
        ' The trailing separator keeps a folder such as "Exp" from matching a sibling like
        ' "Export\x.xml".
        If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) Then
            baseFull &= System.IO.Path.DirectorySeparatorChar
        End If
        ' Example: Folder "Exp\" and FileName "Exp\..\x.xml" resolve to different folders, so the
        ' result is False; "Exp\a.xml" gives True.
        Return System.IO.Path.GetFullPath(FileName).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Runs whenever the shift list is hidden by a tab switch. It rebuilds _ShiftSelIDs from the
    ''' checked rows, for example "101;102;105", with the outer semicolons trimmed. Rows without a
    ''' QuavitoSelectionItem tag, such as the "Keine Daten!" row, are left out.
    ''' </summary>
    Private Sub ShiftDisp_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShiftDisp.VisibleChanged
        ' Nothing happens when the list becomes visible; the pick is captured only on hiding, so
        ' checks made while the list is shown take effect on the next tab switch.
        If Not Me.ShiftDisp.Visible Then

            Try
                _ShiftSelIDs = String.Empty
                Dim shfTxt As System.Text.StringBuilder
                shfTxt = New System.Text.StringBuilder

                ' Walks Rows, not DisplayedRows, so every checked shift row counts; with nothing
                ' checked _ShiftSelIDs ends up empty and the exports fall back to the whole
                ' period.
                For Each itmTemp As QuavitoCcListRow In Me.ShiftDisp.Rows

                    If itmTemp.ListItem(0).Checked And TypeOf itmTemp.Tag Is QuavitoSelectionItem Then
                        shfTxt.Append(CType(itmTemp.Tag, QuavitoSelectionItem).IDint32.ToString & ";")
                    End If
                Next
                _ShiftSelIDs = shfTxt.ToString
                _ShiftSelIDs = _ShiftSelIDs.Trim(";".ToCharArray)
            Catch ex As Exception

            End Try

        End If
    End Sub


End Class
