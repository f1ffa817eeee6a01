' Lets the user pick a PersSel or FzgSel entry and a MonSel period on a three-tab control, then
' lists the matching shifts in ShiftDisp with per-row figures and footer sums. TmxInitControl
' stores the gateway and must run before any loading, because GetShiftData, GetShift, the
' context-menu actions and the export all call through _GtwAcc. Tab 3 and every reload pass
' MonSel's selected index and the stored _FzgDbID or _PersDbID through GetShiftData into
' FillList2. FillList2 keeps each shift's KsDataRow in its list row's Tag. Double-click, the menu
' items, the dialogs' navigation events and the export read that Tag back, and _CrntSel tracks the
' row the dialogs step from.
Imports Weltenor.Common.Gui


Partial Public Class ucShiftInfoSel
    ''' <summary>
    ''' Gateway used by every data call here. It is Nothing until TmxInitControl runs, and
    ''' OwnerControl is pointed at this control before requests.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region "Declarations"
    Private _BaseLocation As Point

    Private _Start As DateTime
    Private _End As DateTime
    ''' <summary>
    ''' -1 means no ID. When both IDs are above -1, every reload uses this one and ignores
    ''' _PersDbID, because the loaders test it first.
    ''' </summary>
    Private _FzgDbID As Int32 = -1
    ''' <summary>
    ''' Used for loading only while _FzgDbID is still -1, and then with FromPerson True in
    ''' FillList2.
    ''' </summary>
    Private _PersDbID As Int32 = -1
    ''' <summary>
    ''' Index in ShiftDisp of the shift open in a dialog. The double-click handler sets it, the
    ''' navigation handlers step it by one, and any failure resets it to -1.
    ''' </summary>
    Private _CrntSel As Integer = -1
#End Region

#Region "Constructor / Destructor"

    Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' These are created with the instance but are positioned and added to Controls only in
    ''' ucShiftInfoSel_Load. PersSel and FzgSel share one spot, and the tab handler shows one at a
    ''' time.
    ''' </summary>
    Private WithEvents PersSel As New ucPSel2a
    Private WithEvents FzgSel As New ucFzgSel
    Private WithEvents MonSel As New ucMonSel
    ''' <summary>
    ''' The shift list gets eight header and eight footer columns from InitList, and its rows from
    ''' FillList2.
    ''' </summary>
    Private WithEvents ShiftDisp As New ccTmxList


    ''' <summary>
    ''' Held WithEvents so their navigation and state-change events reach the handlers below. Each
    ''' is assigned when its dialog opens and set back to Nothing in the double-click handler's
    ''' Finally.
    ''' </summary>
    Private WithEvents FrmShift As frmShiftInfo_02
    Private WithEvents FrmRep As frmShiftRepair

#End Region

#Region "Methods private"

    ''' <summary>
    ''' Builds the column layout only once. The Headers.Count test lets both the Load handler and
    ''' TmxInitControl call this in either order without doubling the columns. An exception while
    ''' building keeps whatever columns were already added.
    ''' </summary>
    Private Sub InitList()
        Dim cCol As TmxCcListColumn
        Try

            If ShiftDisp.Headers.Count = 0 Then
                With Me.ShiftDisp
                    .ContextMenuStrip = Me.cmsList
                    .ItemHeight = 20
                    .WithMouseHover = False

                    ' Headers and footers are built in the same order with the same widths, so
                    ' footer index n sits under header n: 0 Typ, 1 Start, 2 Nme/Fzg, 3 UmsU, 4
                    ' UmsG, 5 KmT, 6 KmB, 7 KmS. The list builders write their sums by these
                    ' indices.
                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 60
                        .ColumnName = "Typ"
                        .ColumnDataType = tmxCciListDataTypes.Text
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Typ"
                        .DataFormat = ""
                    End With
                    .Headers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 150
                        .ColumnName = "Start"
                        .ColumnDataType = tmxCciListDataTypes.DateTime
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Schichtbeginn"
                        ' Day/month/two-digit year, then hours:minutes on the 24-hour clock. In a
                        ' .NET custom format the "/" is replaced by the current culture's date
                        ' separator.
                        .DataFormat = "dd/MM/yy HH:mm"
                    End With
                    .Headers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 150
                        .ColumnName = "Nme/Fzg"
                        .ColumnDataType = tmxCciListDataTypes.Text
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                    End With
                    .Headers.Add(cCol)

                    ' Numeric columns from here on are right-aligned in both header and rows so
                    ' the digits line up.
                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 150
                        .ColumnName = "UmsU"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Ums. Taxameter"
                        ' Thousands grouping with two decimals. The km columns below use one
                        ' decimal.
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 140
                        .ColumnName = "UmsG"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Gesamtumsatz"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 100
                        .ColumnName = "KmT"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "km total"
                        .DataFormat = "#,##0.0"
                    End With
                    .Headers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 120
                        .ColumnName = "KmB"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "km besetzt"
                        .DataFormat = "#,##0.0"
                    End With
                    .Headers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 100
                        .ColumnName = "KmS"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        ' Holds each row's UmsG divided by its KmT, computed by the list builders
                        ' rather than read from the data.
                        .Text = "€ / km"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(cCol)

                    ' Footer cells start with empty text. The list builders fill footers 2 to 7
                    ' after each load, and the Typ and Start footers stay blank unless the sums
                    ' cannot be computed.
                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 60
                        .ColumnName = "Typ"
                        .ColumnDataType = tmxCciListDataTypes.Text
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = ""
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 150
                        .ColumnName = "Start"
                        .ColumnDataType = tmxCciListDataTypes.DateTime
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "dd/MM/yy HH:mm"
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 150
                        .ColumnName = "Nme/Fzg"
                        .ColumnDataType = tmxCciListDataTypes.Text
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 150
                        .ColumnName = "UmsU"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.00"
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 140
                        .ColumnName = "UmsG"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.00"
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 100
                        .ColumnName = "KmT"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.0"
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 120
                        .ColumnName = "KmB"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.0"
                    End With
                    .Footers.Add(cCol)

                    cCol = New TmxCcListColumn
                    With cCol
                        .ColumnWidth = 100
                        .ColumnName = "KmS"
                        .ColumnDataType = tmxCciListDataTypes.Number
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = ""
                        .DataFormat = "#,##0.00"
                    End With
                    .Footers.Add(cCol)
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region


#Region "Methods public"

    ''' <summary>
    ''' Returns True unless a step throws. It stores the gateway, sets OwnerControl, builds the
    ''' columns and sets PersSel's month window from WorkYear. Only then does it initialise both
    ''' selectors with the same gateway, so the window is in place before PersSel.QuavitoInitControl
    ''' reads its settings.
    ''' </summary>
    Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess) As Boolean
        Try
            ' The result is set True first and changed only in the Catch. A throw partway through
            ' therefore reports False, although the steps before it have already taken effect.
            TmxInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            Me.InitList()
            ' For the current work year, the window reaches back Now.Month months, for example 4
            ' in the fourth month. For any other year, it is anchored at the last second of that
            ' year, reaching back 12 months and forward none.
            If _GtwAcc.WorkYear = Now.Year Then
                Me.PersSel.QuavitoPastMonth = Now.Month
            Else
                Me.PersSel.QuavitoReferenceDate = New DateTime(_GtwAcc.WorkYear, 12, 31, 23, 59, 59)
                Me.PersSel.QuavitoPastMonth = 12
                Me.PersSel.QuavitoFutureMonth = 0
            End If
            Me.PersSel.QuavitoInitControl(_GtwAcc, False, False, False)
            Me.FzgSel.QuavitoInitControl(_GtwAcc, False, False, False)
        Catch ex As Exception
            ' Any failure here gives False, including a Nothing gateway, which throws on the
            ' OwnerControl assignment.
            TmxInitControl = False
        End Try
    End Function


#End Region


#Region "Events Form"

    ''' <summary>
    ''' Lays out the tab strip and the four child controls, all 10 pixels below tmxTab, and adds
    ''' them to Controls. Tab items 1 to 3 match the Case values handled in tmxTab_TmxNewSelection.
    ''' </summary>
    Private Sub ucShiftInfoSel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With Me.tmxTab
            .ItemWidth = 200
            .AddItem("Fahrerauswahl", 1)
            .AddItem("Fahrzeugauswahl", 2)
            .AddItem("Schichtanzeige", 3)
            .Text = "Keine Auswahl"
        End With

        ' Calling this here is harmless even if TmxInitControl already ran, because InitList only
        ' builds columns while none exist.
        Me.InitList()

        With Me.PersSel
            .Name = "PersSel"
            .Location = New Point(3, Me.tmxTab.Top + Me.tmxTab.Height + 10)
            ' The height fills the client area below the tab, minus a bottom margin. With Top and
            ' Bottom anchors the control then stretches vertically as this control resizes.
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = 400
            .QuavitoWithCheckBoxes = False
            .QuavitoWithDeletedItems = False
            .QuavitoWithHoverEffect = False
            .Visible = True
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        End With

        With Me.FzgSel
            .Name = "FzgSel"
            ' Same location and width as PersSel, but it starts hidden. The tab handler swaps the
            ' two so only one is visible.
            .Location = New Point(3, Me.tmxTab.Top + Me.tmxTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = Me.PersSel.Width
            .QuavitoWithCheckBoxes = False
            .QuavitoWithDeletedItems = False
            .QuavitoWithHoverEffect = False
            .Visible = False
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        End With

        With Me.MonSel
            .Name = "MonSel"
            ' Placed 10 pixels right of PersSel. Because FzgSel shares PersSel's left edge and
            ' width, MonSel sits beside whichever selector is showing.
            .Location = New Point(Me.PersSel.Left + Me.PersSel.Width + 10, Me.tmxTab.Top + Me.tmxTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 10
            .Visible = True
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        End With

        With Me.ShiftDisp
            .Name = "ShiftDisp"
            .Location = New Point(3, Me.tmxTab.Top + Me.tmxTab.Height + 10)
            .Height = Me.ClientRectangle.Height - .Top - 20
            ' Spans the tab's width in the same slot as the selectors, and is shown only on tab 3.
            .Width = Me.tmxTab.Width
            .Visible = False
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        End With
        Me.Controls.Add(Me.PersSel)
        Me.Controls.Add(Me.FzgSel)
        Me.Controls.Add(Me.MonSel)
        Me.Controls.Add(Me.ShiftDisp)
        ' Starts on function 1, the PersSel view.
        Me.tmxTab.QuavitoSetToFunctionID(1)
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel border. A pen stroke is centred on the outline, so insetting the rectangle
    ''' by 1 and shrinking it by 2 keeps the whole stroke inside the client area. On a
    ''' 200-pixel-wide control the outline runs from x 1 to 199, and the stroke covers pixel columns
    ''' 0–1 and 198–199. Paint errors are swallowed so a drawing failure does not interrupt the UI.
    ''' </summary>
    Private Sub ucShiftInfoSel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            With e
                Dim clientRect As Rectangle = Me.ClientRectangle
                clientRect.X += 1
                clientRect.Y += 1
                clientRect.Height -= 2
                clientRect.Width -= 2
                Using pen As New Pen(tmxGuiColors.CtrlBorder, 2)
                    .Graphics.DrawRectangle(pen, clientRect)
                End Using
            End With
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Controls Events"
    ''' <summary>
    ''' Switches views by tab ID. IDs 1 and 2 show PersSel or FzgSel with MonSel beside it. ID 3
    ''' hides both selectors and MonSel and reloads the shift list. Refresh runs after the
    ''' visibility changes, so the area is repainted before focus moves.
    ''' </summary>
    Private Sub tmxTab_TmxNewSelection(ByVal Sender As Object, ByVal e As TmxMainSelectEventArgs) Handles tmxTab.QuavitoNewSelection
        Select Case e.SelID
            Case 1
                Me.FzgSel.Visible = False
                Me.PersSel.Visible = True
                Me.MonSel.Visible = True
                Me.ShiftDisp.Visible = False
                Me.Refresh()
                Me.PersSel.Focus()
            Case 2
                Me.FzgSel.Visible = True
                Me.FzgSel.Invalidate()
                Me.PersSel.Visible = False
                Me.MonSel.Visible = True
                Me.ShiftDisp.Visible = False
                Me.Refresh()
                Me.FzgSel.Focus()
            Case 3
                Me.FzgSel.Visible = False
                Me.PersSel.Visible = False
                Me.MonSel.Visible = False
                ' Rows are cleared before the list is shown, so no earlier shifts are visible
                ' while GetShiftData runs.
                Me.ShiftDisp.Rows.Clear()
                Me.ShiftDisp.Visible = True
                Me.Refresh()
                ' MonSel's selected index picks the period. With neither ID set, the list stays
                ' empty and the footers keep their previous text.
                If _FzgDbID > -1 Then
                    ' FromPerson is False when loading by the FzgSel ID, so rows show PersName. It
                    ' is True for the PersSel ID, so rows show Kennz and KonzID.
                    Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._FzgDbID, True), False)
                ElseIf _PersDbID > -1 Then
                    Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._PersDbID, False), True)
                End If
                Me.ShiftDisp.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Every marking or list-selection change in MonSel, FzgSel or PersSel is routed to
    ''' SetSelectText.
    ''' </summary>
    Private Sub MonSel_TmxMarkingChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles MonSel.QuavitoMarkingChanged
        Me.SetSelectText()
    End Sub

    Private Sub FzgSel_TmxListSelection(ByVal Sender As Object, ByVal e As TmxListSelectionEventArgs) Handles FzgSel.QuavitoListSelection
        Me.SetSelectText()
    End Sub
    Private Sub FzgSel_TmxMarkingChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles FzgSel.QuavitoMarkingChanged
        Me.SetSelectText()
    End Sub
    Private Sub PersSel_TmxListSelection(ByVal Sender As Object, ByVal e As TmxListSelectionEventArgs) Handles PersSel.QuavitoListSelection
        Me.SetSelectText()
    End Sub
    Private Sub PersSel_TmxMarkingChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles PersSel.QuavitoMarkingChanged
        Me.SetSelectText()
    End Sub

    Private Sub PersSel_TmxSelectionChanged(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld) Handles PersSel.QuavitoSelectionChanged
    End Sub
    ''' <summary>
    ''' Maps a MonSel index to a month range, asks the gateway for each month in turn, and appends
    ''' the returned rows into one KsDataRowSet. Indexes 0–11 are single months, so 5 gives month 6
    ''' only. Indexes 12–15 are quarters, 16 and 17 halves, and 18 runs the loop once with month 0.
    ''' Any other index, including -1 for no selection, keeps the defaults -1 and -2, so the loop
    ''' never runs and an empty set comes back.
    ''' </summary>
    Private Function GetShiftData(ByVal SelectType As Integer, ByVal ID As Int32, ByVal IsFzg As Boolean) As ObleZa.Common.Server.Data.KsDataRowSet
        Try
            Dim StartMonth As Int32 = -1
            Dim EndMonth As Int32 = -2
            Dim Data As New ObleZa.Common.Server.Data.KsDataRowSet
            Select Case SelectType
                Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11
                    StartMonth = SelectType + 1
                    EndMonth = StartMonth
                Case 12
                    StartMonth = 1
                    EndMonth = 3
                Case 13
                    StartMonth = 4
                    EndMonth = 6
                Case 14
                    StartMonth = 7
                    EndMonth = 9
                Case 15
                    StartMonth = 10
                    EndMonth = 12
                Case 16
                    StartMonth = 1
                    EndMonth = 6
                Case 17
                    StartMonth = 7
                    EndMonth = 12
                Case 18
                    StartMonth = 0
                    EndMonth = 0
                Case Else
                    Data = New ObleZa.Common.Server.Data.KsDataRowSet
            End Select
            ' Rows are appended in month order, so a quarter lists all of its first month's shifts
            ' before those of the second month.
            Dim Part As New ObleZa.Common.Server.Data.KsDataRowSet
            For i As Int32 = StartMonth To EndMonth
                ' OwnerControl is set again before every monthly request.
                Me._GtwAcc.OwnerControl = Me
                ' The ID goes in the second argument when IsFzg is set and in the third otherwise,
                ' with 0 in the other slot.
                If IsFzg Then
                    Me._GtwAcc.GetShiftTreeList3(i, ID, 0)
                Else
                    Me._GtwAcc.GetShiftTreeList3(i, 0, ID)
                End If
                If Me._GtwAcc.HasResult Then
                    Try
                        ' A result that cannot be cast to KsDataRowSet counts as an empty month,
                        ' and the remaining months are still fetched.
                        Part = CType(Me._GtwAcc.Result, ObleZa.Common.Server.Data.KsDataRowSet)
                    Catch ex As Exception
                        Part = New ObleZa.Common.Server.Data.KsDataRowSet
                    End Try
                    ' KsDataRowSet rows are read 1 to RowCount, the same indexing FillList2 uses.
                    For j As Integer = 1 To Part.RowCount
                        Data.AddRow(Part.Row(j))
                    Next
                End If
            Next
            Return Data
        Catch ex As Exception
            ' Any other failure yields an empty set, which FillList2 shows as a single "Keine
            ' Daten!" row.
            Return New ObleZa.Common.Server.Data.KsDataRowSet
        End Try
    End Function

    ''' <summary>
    ''' Builds the shift list from selection items whose ValueString holds "|"-separated fields.
    ''' Fields 0–3 are the four amounts, 7 a name, 8 and 9 the pair shown in person mode, and 12–14
    ''' the type flags. It uses the same row and footer layout as FillList2. A single amount that
    ''' fails to parse sets NoErrors to False, and the footer sums are then replaced by a notice.
    ''' </summary>
    Private Sub FillList(ByVal Data As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection, ByVal FromPerson As Boolean)
        Try
            Dim FromPers As Boolean = FromPerson
            Dim ListRow As TmxCcListRow = Nothing
            Dim ListItem As TmxCcListItem = Nothing
            Dim NoErrors As Boolean = True
            Dim IsExtern As Boolean = False
            Dim UmsGesTxm, UmsGes, KMTotal, KMBes, UmsStnKM, KMSchicht As Decimal
            ' Nothing and an empty collection both produce a single row with "Keine Daten!" in the
            ' third column.
            Me.ShiftDisp.Rows.Clear()
            If Data Is Nothing Then
                ListRow = Me.ShiftDisp.Rows.Add()
                ListRow.Add("")
                ListRow.Add("")
                ListRow.Add("Keine Daten!")
            ElseIf Data.Count = 0 Then
                ListRow = Me.ShiftDisp.Rows.Add()
                ListRow.Add("")
                ListRow.Add("")
                ListRow.Add("Keine Daten!")
            Else
                Dim CrntD As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem
                Dim ShiftParts As String()
                Dim IsLeihe As Boolean = False
                Dim TypName As String = String.Empty
                For Each CrntD In Data
                    IsLeihe = False
                    ShiftParts = Nothing
                    TypName = String.Empty
                    ' Type letters: fields 12 and 13 give W, T or WT, then field 14 appends L for
                    ' "-1" or V for "1". For example, "1", "0", "1" gives "WV" and marks the row
                    ' as lent. A missing field stops only that step and keeps the letters found so
                    ' far.
                    Try
                        ShiftParts = CrntD.ValueString.Split("|".ToCharArray)
                        Try
                            Select Case True
                                Case (ShiftParts(12).Equals("1")) And (ShiftParts(13).Equals("1"))
                                    TypName = "WT"
                                Case ShiftParts(12).Equals("1")
                                    TypName = "W"
                                Case ShiftParts(13).Equals("1")
                                    TypName = "T"
                                Case Else
                                    TypName = String.Empty
                            End Select
                        Catch ex As Exception
                        End Try
                        Try
                            Select Case True
                                Case ShiftParts(14).Equals("-1")
                                    TypName &= "L"
                                Case ShiftParts(14).Equals("1")
                                    TypName &= "V"
                                    IsLeihe = True
                                Case Else
                            End Select
                        Catch ex As Exception
                        End Try
                    Catch ex As Exception
                        ShiftParts = Nothing
                    End Try
                    ListRow = Me.ShiftDisp.Rows.Add()
                    ListRow.Add(TypName)
                    Dim DtVal As DateTime
                    ' ListLabel becomes a DateTime cell when it parses, so the Start column's date
                    ' format applies. Otherwise the raw text is shown.
                    If DateTime.TryParse(CrntD.ListLabel, DtVal) Then
                        ListRow.Add(DtVal)
                    Else
                        ListRow.Add(CrntD.ListLabel)
                    End If
                    Try
                        ListRow.Tag = CrntD.MyClone
                        If ShiftParts IsNot Nothing Then
                            ' In person mode the name cell shows field 8 in upper case, then " / "
                            ' and field 9. Otherwise it shows field 7, or "[extern]" for a V row.
                            Select Case FromPers
                                Case True : ListRow.Add(ShiftParts(8).ToUpper & " / " & ShiftParts(9))
                                Case Else
                                    If IsLeihe Then
                                        ListRow.Add("[extern]")
                                    Else
                                        ListRow.Add(ShiftParts(7))
                                    End If
                            End Select
                            Dim RetD As Decimal = 0
                            ' Each amount is added to its sum only when it parses. On failure the
                            ' raw text goes into the cell and the footer later shows "Summen nicht
                            ' berechnet".
                            If Decimal.TryParse(ShiftParts(0), RetD) Then
                                ListRow.Add(RetD)
                                UmsGesTxm += RetD
                            Else
                                ListRow.Add(ShiftParts(0))
                                NoErrors = False
                            End If
                            If Decimal.TryParse(ShiftParts(1), RetD) Then
                                ListRow.Add(RetD)
                                UmsGes += RetD
                                ' UmsStnKM and KMSchicht hold only this row's values, for the
                                ' row's own € / km cell.
                                UmsStnKM = RetD
                            Else
                                ListRow.Add(ShiftParts(1))
                                NoErrors = False
                            End If
                            If Decimal.TryParse(ShiftParts(2), RetD) Then
                                ListRow.Add(RetD)
                                KMTotal += RetD
                                KMSchicht = RetD
                            Else
                                ListRow.Add(ShiftParts(2))
                                NoErrors = False
                            End If
                            If Decimal.TryParse(ShiftParts(3), RetD) Then
                                ListRow.Add(RetD)
                                KMBes += RetD
                            Else
                                ListRow.Add(ShiftParts(3))
                                NoErrors = False
                            End If
                            Try
                                ' Per-row quotient: 150.00 over 300.0 km gives 0.50. Zero km
                                ' throws on Decimal division, and the row then ends without an
                                ' eighth cell.
                                RetD = UmsStnKM / KMSchicht
                                ListRow.Add(RetD)
                            Catch ex As Exception
                            End Try
                        Else
                            ' Without parsed fields the five figure cells are left blank.
                            ListRow.Add("")
                            ListRow.Add("")
                            ListRow.Add("")
                            ListRow.Add("")
                            ListRow.Add("")
                        End If
                    Catch ex As Exception
                        ' If reading a field throws, blank cells are appended after whatever this
                        ' row already holds.
                        ListRow.Add("")
                        ListRow.Add("")
                        ListRow.Add("")
                        ListRow.Add("")
                        ListRow.Add("")
                    End Try
                Next
            End If
            ' Footer 2 carries the label under the name column, 3 to 6 the four sums, and 7 the
            ' overall quotient of summed UmsG over summed KmT.
            If NoErrors Then
                With Me.ShiftDisp.Footers
                    .Item(2).Text = "Summen:"
                    .Item(2).HeaderAlignment = ContentAlignment.MiddleRight
                    .Item(3).Text = UmsGesTxm.ToString("#,##0.00")
                    .Item(4).Text = UmsGes.ToString("#,##0.00")
                    .Item(5).Text = KMTotal.ToString("#,##0.0")
                    .Item(6).Text = KMBes.ToString("#,##0.0")
                    Try
                        .Item(7).Text = (UmsGes / KMTotal).ToString("#,##0.00")
                    Catch ex As Exception
                    End Try

                End With
            Else
                With Me.ShiftDisp.Footers
                    ' The notice goes under the Start column, and footers 2 to 6 are blanked.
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
            ' Redraw runs in Finally, so the list repaints after both a complete fill and an
            ' exception partway through.
            ShiftDisp.Redraw()
        End Try
    End Sub


    ''' <summary>
    ''' Builds the shift list from a KsDataRowSet read by named fields. Each row gets a type code,
    ''' the SortDate, a name cell, four figures and € / km, and adds its figures to the running sums
    ''' shown in the footers. Rows flagged Unfertig are shown bold and dark red with "Fehler" in
    ''' their figure cells, and are left out of the sums.
    ''' </summary>
    Private Sub FillList2(ByVal Data As ObleZa.Common.Server.Data.KsDataRowSet, ByVal FromPerson As Boolean)
        Try
            Dim FromPers As Boolean = FromPerson
            Dim ListRow As TmxCcListRow = Nothing
            Dim ListItem As TmxCcListItem = Nothing
            Dim NoErrors As Boolean = True
            Dim IsExtern As Boolean = False
            Dim UmsGesTxm, UmsGes, KMTotal, KMBes, UmsStnKM, KMSchicht As Decimal
            ' Rows are cleared and the list repainted before filling, so rows from an earlier load
            ' never stay alongside the new ones.
            Me.ShiftDisp.Rows.Clear()
            Me.ShiftDisp.Refresh()
            If Data Is Nothing Then
                ListRow = Me.ShiftDisp.Rows.Add()
                ListRow.Add("")
                ListRow.Add("")
                ListRow.Add("Keine Daten!")
            ElseIf Data.RowCount = 0 Then
                ListRow = Me.ShiftDisp.Rows.Add()
                ListRow.Add("")
                ListRow.Add("")
                ListRow.Add("Keine Daten!")
            Else
                Dim CrntD As ObleZa.Common.Server.Data.KsDataRow
                Dim ShiftParts As String()
                Dim IsLeihe As Boolean = False
                Dim TypName As String = String.Empty
                Dim Unfertig As Boolean

                For i As Integer = 1 To Data.RowCount

                    CrntD = Data.Row(i)
                    IsLeihe = False
                    ShiftParts = Nothing
                    TypName = String.Empty

                    ' Type code: "!" for Unfertig, then W for WerkSt, T for TaxamProb, then L for
                    ' ShiftTyp -1 or V for 1. An Unfertig WerkSt row with ShiftTyp 1 reads "!WV".
                    Unfertig = CrntD.Field("Unfertig").GetBoolean
                    If Unfertig Then
                        TypName = "!"
                    End If
                    If CrntD.Field("WerkSt").GetBoolean Then
                        TypName &= "W"
                    End If
                    If CrntD.Field("TaxamProb").GetBoolean Then
                        TypName &= "T"
                    End If
                    Select Case CrntD.Field("ShiftTyp").GetInt32
                        Case -1
                            TypName &= "L"
                        Case 1
                            TypName &= "V"
                            ' IsLeihe makes the name cell read "[extern]" when listing by the
                            ' FzgSel ID.
                            IsLeihe = True
                    End Select

                    ListRow = Me.ShiftDisp.Rows.Add()
                    If Unfertig Then
                        ListRow.IsBold = True
                    End If
                    ListRow.Add(TypName)
                    ListRow.Add(CrntD.Field("SortDate").GetDateTime)
                    Try
                        ' The Tag holds a new KsDataRow built from CrntD.ToDataLine. Double-click,
                        ' the navigation handlers, the context menu, SetNewData and GetBreakPDF
                        ' all read ShiftID, Unfertig, Leihe, WerkSt or TaxamProb from it.
                        ListRow.Tag = New ObleZa.Common.Server.Data.KsDataRow(CrntD.ToDataLine)

                        Select Case FromPers
                            ' FromPers True shows "Kennz / KonzID". Otherwise the cell shows
                            ' PersName, or "[extern]" for V rows.
                            Case True : ListRow.Add(CrntD.Field("Kennz").GetString & " / " & CrntD.Field("KonzID").GetString)
                            Case Else
                                If IsLeihe Then
                                    ListRow.Add("[extern]")
                                Else
                                    ListRow.Add(CrntD.Field("PersName").GetString)
                                End If
                        End Select

                        ' Unfertig rows get "Fehler" in all five figure cells and add nothing to
                        ' any sum, so the footers total only complete shifts.
                        If Unfertig Then
                            ListRow.Add("Fehler")
                            ListRow.Add("Fehler")
                            ListRow.Add("Fehler")
                            ListRow.Add("Fehler")
                            ListRow.Add("Fehler")
                        Else
                            Dim RetD As Decimal
                            RetD = CrntD.Field("UmsTaxam").GetDecimal
                            ListRow.Add(RetD)
                            UmsGesTxm += RetD
                            RetD = CrntD.Field("UmsGesamt").GetDecimal
                            ListRow.Add(RetD)
                            UmsGes += RetD
                            ' UmsStnKM and KMSchicht keep only this row's values, for its own € /
                            ' km.
                            UmsStnKM = RetD
                            RetD = CrntD.Field("KmTot").GetDecimal
                            ListRow.Add(RetD)
                            KMTotal += RetD
                            KMSchicht = RetD
                            RetD = CrntD.Field("KmBes").GetDecimal
                            ListRow.Add(RetD)
                            KMBes += RetD
                            Try
                                ' For example, 150.00 over 300.0 km gives 0.50. With 0 km the
                                ' Decimal division throws and the row ends without an eighth cell.
                                RetD = UmsStnKM / KMSchicht
                                ListRow.Add(RetD)
                            Catch ex As Exception
                            End Try
                        End If

                        ' Colouring runs after all cells exist, so every item in the row turns
                        ' dark red, including the type and date.
                        If Unfertig Then
                            For Each Itm As TmxCcListItem In ListRow
                                Itm.FontColor = Drawing.Color.DarkRed
                                Itm.UseStandardColor = False
                            Next
                        End If
                    Catch ex As Exception
                        ' If reading a field throws, blank cells follow whatever the row already
                        ' holds.
                        ListRow.Add("")
                        ListRow.Add("")
                        ListRow.Add("")
                        ListRow.Add("")
                        ListRow.Add("")
                    End Try
                Next
            End If
            If NoErrors Then
                With Me.ShiftDisp.Footers
                    ' Footer 2 carries the label under the name column, and 3 to 6 carry the sums
                    ' in the same formats the rows use.
                    .Item(2).Text = "Summen:"
                    .Item(2).HeaderAlignment = ContentAlignment.MiddleRight
                    .Item(3).Text = UmsGesTxm.ToString("#,##0.00")
                    .Item(4).Text = UmsGes.ToString("#,##0.00")
                    .Item(5).Text = KMTotal.ToString("#,##0.0")
                    .Item(6).Text = KMBes.ToString("#,##0.0")
                    Try
                        ' Overall revenue per km is taken from the summed totals, not averaged
                        ' over rows: 1,000.00 over 2,000.0 km gives 0.50. With zero total km the
                        ' division throws and this cell is cleared.
                        .Item(7).Text = (UmsGes / KMTotal).ToString("#,##0.00")
                    Catch ex As Exception
                        .Item(7).Text = ""
                    End Try
                End With
            Else
                With Me.ShiftDisp.Footers
                    ' The notice goes under the Start column, and footers 2 to 6 are blanked.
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
            ShiftDisp.Redraw()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the shift under the clicked row. It remembers the row index for navigation and loads
    ''' the full shift by the Tag's ShiftID. It then opens frmShiftInfo_02 when both fkRDStart and
    ''' fkRDEnd are above 0, or frmShiftRepair when either is below 1. For whole-number fields the
    ''' two tests are complementary, so exactly one dialog opens.
    ''' </summary>
    Private Sub ShiftDisp_TmxRowDoubleClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles ShiftDisp.QuavitoRowDoubleClicked
        'Schichteditor starten
        Try
            ' _CrntSel is the starting point the navigation handlers step from while a dialog is
            ' open.
            Me._CrntSel = Me.ShiftDisp.SelectedIndex
            Dim Sel As ObleZa.Common.Server.Data.KsDataRow = CType(e.Row.Tag, ObleZa.Common.Server.Data.KsDataRow)

            Dim ShiftData As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem = Me.GetShift(Sel.Field("ShiftID").GetInt32)
            If ShiftData IsNot Nothing Then
                If ShiftData.fkRDStart > 0 And ShiftData.fkRDEnd > 0 Then
                    Me.FrmShift = New frmShiftInfo_02
                    Me.FrmShift.TmxInitControl(Me._GtwAcc, Nothing)
                    Me.FrmShift.FillData(ShiftData)
                    Me.FrmShift.StartPosition = FormStartPosition.CenterParent
                    ' ShowDialog blocks here until the dialog closes. Navigation and state events
                    ' raised meanwhile therefore run in this control while FrmShift is still set.
                    Me.FrmShift.ShowDialog(Me.Parent)
                End If
                If ShiftData.fkRDEnd < 1 Or ShiftData.fkRDStart < 1 Then
                    Me.FrmRep = New frmShiftRepair
                    Me.FrmRep.QuavitoInitControl(Me._GtwAcc)
                    Me.FrmRep.QuavitoShift = ShiftData
                    Me.FrmRep.StartPosition = FormStartPosition.CenterParent
                    Me.FrmRep.ShowDialog(Me.Parent)
                End If
            End If
        Catch ex As Exception
            ' A failure clears the stored index, so later navigation starts from -1.
            Me._CrntSel = -1
        Finally
            ' Finally closes and disposes whichever dialogs are still referenced, including those
            ' the navigation handlers opened. It then clears both fields, so a later Sender.Equals
            ' test never matches a disposed form.
            If Me.FrmShift IsNot Nothing Then
                Try
                    Me.FrmShift.Close()
                Finally
                    Me.FrmShift.Dispose()
                    Me.FrmShift = Nothing
                End Try
            End If
            If Me.FrmRep IsNot Nothing Then
                Try
                    Me.FrmRep.Close()
                Catch ex As Exception
                Finally
                    Me.FrmRep.Dispose()
                    Me.FrmRep = Nothing
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fetches one shift's full data through GetSingleShiftInfoData and returns it deserialised
    ''' from DataStr when RetCode is 0. A non-zero RetCode shows its number and message, and a call
    ''' with no result shows a load-failure hint. A False return from the call yields Nothing with
    ''' no message. Every path except success returns Nothing, and so does any exception.
    ''' </summary>
    Private Function GetShift(ByVal ID As Int32) As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem
        Try
            Dim ShiftItm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem = Nothing
            With Me._GtwAcc
                If .GetSingleShiftInfoData(ID, True, True) Then
                    If .HasResult Then
                        Dim RetVal As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult = CType(.Result, Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult)
                        Dim Shift As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem = Nothing
                        If RetVal.RetCode = 0 Then
                            ShiftItm = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem.Deserial(RetVal.DataStr)
                        Else
                            Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Me, "Fehlernummer: " & RetVal.RetCode.ToString & vbNewLine & vbNewLine & RetVal.RetMsg, _
                                                                  "Datenbank-Fehler", ucTmxMsg.SymbolMode.ResError)
                        End If
                    Else
                        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Me, "Die angeforderte Schicht konnte nicht geladen werden!", _
                                                              "Unerwartetes Abfrageergebnis", ucTmxMsg.SymbolMode.ResError)
                    End If
                End If
            End With
            Return ShiftItm
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves to the next displayed row for whichever dialog raised the event and shows that shift
    ''' in the matching dialog. e is ByRef, so the flags set here reach the sender. Both are off
    ''' with fewer than two rows, and Next is off once the new index reaches the last row. With 5
    ''' rows, stepping from 3 to 4 disables Next.
    ''' </summary>
    Private Sub FrmShift_TmxNavNext(ByVal Sender As Object, ByRef e As ShiftNavEventArgs) Handles FrmShift.TmxNavNext, FrmRep.QuavitoNavNext
        With Me.ShiftDisp
            'Navigation setzen
            If .DisplayedRows.Count < 2 Then
                e.NextEnabled = False
                e.PrevEnabled = False
            Else
                e.NextEnabled = True
                e.PrevEnabled = True
            End If
            Me._CrntSel += 1
            If Me._CrntSel >= (.DisplayedRows.Count - 1) Then
                e.NextEnabled = False
            End If
            .SelectedIndex = Me._CrntSel
            Try
                Dim Sel As ObleZa.Common.Server.Data.KsDataRow = CType(.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow)

                Dim ShiftData As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem = Me.GetShift(Sel.Field("ShiftID").GetInt32)
                If ShiftData IsNot Nothing Then
                    ' When the next shift needs repair, the info dialog is closed and
                    ' frmShiftRepair opens modally from inside this handler. Its own navigation
                    ' events then arrive with FrmRep as Sender.
                    If Sender.Equals(Me.FrmShift) Then
                        If ShiftData.fkRDStart > 0 And ShiftData.fkRDEnd > 0 Then
                            Me.FrmShift.FillData(ShiftData)
                        Else
                            Me.FrmShift.Close()
                            Me.FrmRep = New frmShiftRepair
                            Me.FrmRep.QuavitoInitControl(Me._GtwAcc)
                            Me.FrmRep.QuavitoShift = ShiftData
                            Me.FrmRep.StartPosition = FormStartPosition.CenterParent
                            Me.FrmRep.ShowDialog(Me.Parent)
                        End If
                    End If
                    ' Mirror case: a complete shift reached from the repair dialog closes that
                    ' dialog and opens frmShiftInfo_02 for it.
                    If Sender.Equals(Me.FrmRep) Then
                        If ShiftData.fkRDEnd < 1 Or ShiftData.fkRDStart < 1 Then
                            Me.FrmRep.QuavitoShift = ShiftData
                        Else
                            Me.FrmRep.Close()
                            Me.FrmShift = New frmShiftInfo_02
                            Me.FrmShift.TmxInitControl(Me._GtwAcc, Nothing)
                            Me.FrmShift.FillData(ShiftData)
                            Me.FrmShift.ShowDialog(Me.Parent)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure while reading the row or fetching the shift clears both the stored
                ' index and the list selection.
                Me._CrntSel = -1
                .SelectedIndex = -1
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Same flow as the Next handler, but stepping back. Prev is disabled once the new index drops
    ''' below 1, as when stepping from 1 to 0.
    ''' </summary>
    Private Sub FrmShift_TmxNavPrev(ByVal Sender As Object, ByRef e As ShiftNavEventArgs) Handles FrmShift.TmxNavPrev, FrmRep.QuavitoNavPrev
        With Me.ShiftDisp
            'Navigation setzen
            If .DisplayedRows.Count < 2 Then
                e.NextEnabled = False
                e.PrevEnabled = False
            Else
                e.NextEnabled = True
                e.PrevEnabled = True
            End If
            Me._CrntSel -= 1
            If Me._CrntSel < 1 Then
                e.PrevEnabled = False
            End If
            .SelectedIndex = Me._CrntSel
            Try
                Dim Sel As ObleZa.Common.Server.Data.KsDataRow = CType(.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow)

                Dim ShiftData As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem = Me.GetShift(Sel.Field("ShiftID").GetInt32)
                If ShiftData IsNot Nothing Then
                    If Sender.Equals(Me.FrmShift) Then
                        If ShiftData.fkRDStart > 0 And ShiftData.fkRDEnd > 0 Then
                            Me.FrmShift.FillData(ShiftData)
                        Else
                            Me.FrmShift.Close()
                            Me.FrmRep = New frmShiftRepair
                            Me.FrmRep.QuavitoInitControl(Me._GtwAcc)
                            Me.FrmRep.QuavitoShift = ShiftData
                            Me.FrmRep.StartPosition = FormStartPosition.CenterParent
                            Me.FrmRep.ShowDialog(Me.Parent)
                        End If
                    End If
                    If Sender.Equals(Me.FrmRep) Then
                        If ShiftData.fkRDEnd < 1 Or ShiftData.fkRDStart < 1 Then
                            Me.FrmRep.QuavitoShift = ShiftData
                        Else
                            Me.FrmRep.Close()
                            Me.FrmShift = New frmShiftInfo_02
                            Me.FrmShift.TmxInitControl(Me._GtwAcc, Nothing)
                            Me.FrmShift.FillData(ShiftData)
                            Me.FrmShift.ShowDialog(Me.Parent)
                        End If
                    End If
                End If
            Catch ex As Exception
                Me._CrntSel = -1
                .SelectedIndex = -1
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reloads the list from the current selection after a dialog reports a change, then closes the
    ''' dialog that raised the event. The reload comes first, so the list is current when focus
    ''' returns to it. Finally restores the default cursor on every path.
    ''' </summary>
    Private Sub FrmShift_TmxShiftStateChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FrmShift.TmxShiftStateChanged, FrmRep.QuavitoShiftStateChanged
        Try
            If Me._FzgDbID > -1 Then
                Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._FzgDbID, True), False)
            ElseIf Me._PersDbID > -1 Then
                Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._PersDbID, False), True)
            End If
            If Sender.Equals(Me.FrmShift) Then
                Me.Cursor = Cursors.WaitCursor
                If Me.FrmShift IsNot Nothing Then
                    Me.FrmShift.Close()
                End If
            End If
            If Sender.Equals(Me.FrmRep) Then
                Me.Cursor = Cursors.WaitCursor
                If Me.FrmRep IsNot Nothing Then
                    Me.FrmRep.Close()
                End If
            End If
            Me.ShiftDisp.Focus()

        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ucShiftInfoSel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
    End Sub


#End Region

#Region "Controls Events"


    ''' <summary>
    ''' Context-menu reload using the same ID precedence as tab 3, under a wait cursor that Finally
    ''' restores even on failure.
    ''' </summary>
    Private Sub tsmiAct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAct.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If Me._FzgDbID > -1 Then
                Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._FzgDbID, True), False)
            ElseIf Me._PersDbID > -1 Then
                Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._PersDbID, False), True)
            End If
            Me.ShiftDisp.Focus()
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the TmWechsel flag of the selected shift. Rows with errors get message 0, a missing
    ''' right exits without a message, and rows with a non-zero Leihe get message 3. On success the
    ''' first cell and the Tag are updated in place.
    ''' </summary>
    Private Sub tsmiTmWechsel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiTmWechsel.Click
        Try
            ' With no selected row ShiftHasErrors returns True, so message 0 is shown rather than
            ' an exception.
            If Me.ShiftHasErrors(Me.ShiftDisp.SelectedRow) Then
                Me.ShowRepairInfo()
            Else
                ' The same "HdlSpec" right also guards tsmiWerkst_Click.
                If Not Me._GtwAcc.HandleRight("FtClt\1.0\Shift\HdlSpec") Then Exit Sub
                If Me.IsItemBorrowed(Me.ShiftDisp.SelectedRow) Then
                    Me.ShowBorrowInfo()
                Else
                    ' The check mark is flipped before the call, so ShiftEditType receives the new
                    ' TmWechsel state together with the current tsmiWerkst mark.
                    Me.tsmiTmWechsel.Checked = Not Me.tsmiTmWechsel.Checked
                    With Me._GtwAcc
                        If .ShiftEditType(CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow).Field("ShiftID").GetInt32, _
                                          DateTime.Now, _
                                          Me.tsmiWerkst.Checked, _
                                          Me.tsmiTmWechsel.Checked) Then
                            ' SetNewData patches the first cell and the Tag without a reload, so
                            ' ShiftDisp.Refresh is enough to show the change.
                            Me.SetNewData(Me.ShiftDisp.SelectedRow, CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow), Me.tsmiWerkst.Checked, Me.tsmiTmWechsel.Checked)
                            Me.ShiftDisp.Refresh()
                        Else
                            ' When the server call fails, the mark is flipped back so it still
                            ' matches the stored shift.
                            Me.tsmiTmWechsel.Checked = Not Me.tsmiTmWechsel.Checked
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            TmxMsgBox.ShowError(Me, "Fehler bei der Verarbeitung", "Es trat ein unerwarteter Fehler auf", _
                                "TmWechsel_Click", ex, ucTmxMsg.SymbolMode.Failure)
        End Try
    End Sub


    ''' <summary>
    ''' Opens frmChngDrv for the selected shift after the error and right checks. Only an OK result
    ''' reloads the whole list, using the same ID precedence as the other reloads. Any other result
    ''' leaves the list untouched.
    ''' </summary>
    Private Sub tsmiFhrWechsel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiFhrWechsel.Click
        If Me.ShiftHasErrors(Me.ShiftDisp.SelectedRow) Then
            Me.ShowRepairInfo()
        Else
            If Not Me._GtwAcc.HandleRight("FtClt\1.0\Shift\ChgeDrv") Then Exit Sub
            Try
                Dim ListRow As ObleZa.Common.Server.Data.KsDataRow = CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow)
                Dim Shift As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftItem = Me.GetShift(ListRow.Field("ShiftID").GetInt32)
                If Shift IsNot Nothing Then
                    Dim SetDrv As frmChngDrv = New frmChngDrv()
                    Dim Exitmode As DialogResult
                    With SetDrv
                        .ShowInTaskbar = False
                        .WindowState = FormWindowState.Normal
                        .StartPosition = FormStartPosition.CenterParent
                        .ShowInTaskbar = False
                        .QuavitoInitControl(Me._GtwAcc, Shift)
                        Exitmode = .ShowDialog(Me)
                        ' The dialog is disposed as soon as ShowDialog returns; Exitmode has
                        ' already captured its result.
                        .Dispose()
                    End With
                    If Exitmode = Windows.Forms.DialogResult.OK Then
                        If Me._FzgDbID > -1 Then
                            Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._FzgDbID, True), False)
                        ElseIf Me._PersDbID > -1 Then
                            Me.FillList2(Me.GetShiftData(Me.MonSel.lvwSel.SelectedIndex, Me._PersDbID, False), True)
                        End If
                        Me.ShiftDisp.Focus()
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as tsmiTmWechsel_Click, with the tsmiWerkst mark toggled before the call and
    ''' flipped back if ShiftEditType fails. There is no Try here, so an exception is not caught in
    ''' this handler.
    ''' </summary>
    Private Sub tsmiWerkst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiWerkst.Click
        If Me.ShiftHasErrors(Me.ShiftDisp.SelectedRow) Then
            Me.ShowRepairInfo()
        Else
            If Not Me._GtwAcc.HandleRight("FtClt\1.0\Shift\HdlSpec") Then Exit Sub
            If Me.IsItemBorrowed(Me.ShiftDisp.SelectedRow) Then
                Me.ShowBorrowInfo()
            Else
                Me.tsmiWerkst.Checked = Not Me.tsmiWerkst.Checked
                With Me._GtwAcc
                    If .ShiftEditType(CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow).Field("ShiftID").GetInt32, _
                                      DateTime.Now, Me.tsmiWerkst.Checked, Me.tsmiTmWechsel.Checked) Then
                        Me.SetNewData(Me.ShiftDisp.SelectedRow, CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow), Me.tsmiWerkst.Checked, Me.tsmiTmWechsel.Checked)
                        Me.ShiftDisp.Refresh()
                    Else
                        Me.tsmiWerkst.Checked = Not Me.tsmiWerkst.Checked
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exports break sheets for the selected row's shift only.
    ''' </summary>
    Private Sub tsmiBreakSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiBreakSelected.Click
        Me.GetBreakPDF(True)
    End Sub

    ''' <summary>
    ''' Exports break sheets for every listed row that passes the checks.
    ''' </summary>
    Private Sub tsmiBreakAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiBreakAll.Click
        Me.GetBreakPDF(False)
    End Sub

    ''' <summary>
    ''' Decides which menu items apply before the menu shows. An empty list disables all five items.
    ''' With rows but no selection, only tsmiBreakAll stays on. For a selected row,
    ''' ShiftListDataDecoder reads its Tag. When GetOkForTmWrkChange is False, the three edit items
    ''' are disabled. Otherwise the two check marks mirror the stored flags, and tsmiFhrWechsel is
    ''' disabled while either flag is set.
    ''' </summary>
    Private Sub cmsList_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsList.Opened
        If Me.ShiftDisp.Rows.Count = 0 Then
            Me.tsmiBreakAll.Enabled = False
            Me.tsmiBreakSelected.Enabled = False
            Me.tsmiTmWechsel.Enabled = False
            Me.tsmiWerkst.Enabled = False
            Me.tsmiFhrWechsel.Enabled = False
        Else
            Me.tsmiBreakAll.Enabled = True
            If Me.ShiftDisp.SelectedIndex > -1 Then
                Me.tsmiBreakSelected.Enabled = True
                Me.tsmiTmWechsel.Enabled = True
                Me.tsmiWerkst.Enabled = True
                Me.tsmiFhrWechsel.Enabled = True
                Dim DataDec As New ShiftListDataDecoder(CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow))
                If DataDec.GetOkForTmWrkChange Then
                    Me.tsmiTmWechsel.Checked = DataDec.IsTaxamWechsel
                    Me.tsmiWerkst.Checked = DataDec.IsWerkstatt
                    If DataDec.IsTaxamWechsel Or DataDec.IsWerkstatt Then
                        Me.tsmiFhrWechsel.Enabled = False
                    End If
                Else
                    Me.tsmiTmWechsel.Enabled = False
                    Me.tsmiWerkst.Enabled = False
                    Me.tsmiFhrWechsel.Enabled = False
                End If
            Else
                Me.tsmiTmWechsel.Enabled = False
                Me.tsmiWerkst.Enabled = False
                Me.tsmiFhrWechsel.Enabled = False
                Me.tsmiBreakSelected.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a toggle result back without a reload. The first cell gets W, T, WT or empty from the
    ''' two flags, and the Tag's WerkSt and TaxamProb fields take the same values, so cmsList_Opened
    ''' sees them next time. Only these letters are written; callers reach here after ShiftHasErrors
    ''' and IsItemBorrowed have turned away flagged rows.
    ''' </summary>
    Private Sub SetNewData(ByVal LstRow As Weltenor.Common.Gui.QuavitoCcListRow, ByRef SelItm As ObleZa.Common.Server.Data.KsDataRow, ByVal Werkst As Boolean, ByVal TmWechsel As Boolean)
        Dim NewText As String = String.Empty
        Select Case True
            Case (Werkst And TmWechsel)
                NewText = "WT"
            Case Werkst
                NewText = "W"
            Case TmWechsel
                NewText = "T"
            Case Else : NewText = String.Empty
        End Select
        LstRow.ListItem(0).Value = NewText

        SelItm.Field("WerkSt").Value = Werkst
        SelItm.Field("TaxamProb").Value = TmWechsel
    End Sub

    ''' <summary>
    ''' Collects ShiftIDs into a comma list with a trailing comma, such as "12,15,". It asks the
    ''' gateway for the matching PDF, saves it as Pausenzettel.PDF in DirPdfOutShifts and opens it.
    ''' Rows with errors are skipped; in selected mode that shows message 0 at once, and in all mode
    ''' message 1 after the scan. Rows with a positive Leihe still have their ID appended, and they
    ''' trigger message 2.
    ''' </summary>
    Private Sub GetBreakPDF(ByVal OnlySelected As Boolean)
        Try
            ' Without the export right the method exits before anything is collected or requested.
            If Not Me._GtwAcc.HandleRight("FtClt\1.0\Exprt\PDF\BrkPdf") Then Exit Sub
            Dim ExprtPersStr As New System.Text.StringBuilder
            Dim LentMsgShown As Boolean = False
            Dim RepairMsgShown As Boolean = False
            Dim FileName As String = "Pausenzettel.PDF"
            If OnlySelected Then
                Try
                    ' A selected row without a KsDataRow Tag adds nothing. A missing selection
                    ' throws inside this Try and also adds nothing.
                    If Me.ShiftDisp.SelectedRow.Tag Is Nothing Then
                        'Nada
                    ElseIf Not TypeOf (Me.ShiftDisp.SelectedRow.Tag) Is ObleZa.Common.Server.Data.KsDataRow Then
                        'Wieder nada
                    Else
                        If Not Me.ShiftHasErrors(Me.ShiftDisp.SelectedRow) Then
                            If Me.IsLentExtern(Me.ShiftDisp.SelectedRow) Then LentMsgShown = True
                            Dim ListRow As ObleZa.Common.Server.Data.KsDataRow = CType(Me.ShiftDisp.SelectedRow.Tag, ObleZa.Common.Server.Data.KsDataRow)
                            ExprtPersStr.Append(ListRow.Field("ShiftID").GetInt32.ToString & ",")

                        Else
                            Me.ShowRepairInfo()
                        End If
                    End If
                Catch ex As Exception
                End Try
            Else
                ' Each row is checked in its own Try, so one unreadable row does not stop the
                ' scan.
                For Each Itm As TmxCcListRow In Me.ShiftDisp.Rows
                    Try
                        If Not Me.ShiftHasErrors(Itm) Then
                            If TypeOf (Itm.Tag) Is ObleZa.Common.Server.Data.KsDataRow Then
                                If Me.IsLentExtern(Itm) Then LentMsgShown = True
                                Dim ListRow As ObleZa.Common.Server.Data.KsDataRow = CType(Itm.Tag, ObleZa.Common.Server.Data.KsDataRow)
                                ExprtPersStr.Append(ListRow.Field("ShiftID").GetInt32.ToString & ",")
                            Else
                                'Wieder nada
                            End If
                        Else
                            RepairMsgShown = True
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
            ' These messages appear before the request, so the user sees them even if the export
            ' then fails.
            If LentMsgShown Then Me.ShowLentInfo()
            If RepairMsgShown Then Me.ShowUserInfo(1)
            Dim RetVal As Boolean
            With Me._GtwAcc

                If .GetPdfForShiftBreaks(ExprtPersStr.ToString) Then
                    If .HasResult Then
                        ' A result typed "BLOB!PDF", compared without regard to case, is a String
                        ' handed to BlobMove with the target path. Any other result is taken as a
                        ' byte array and written through TmxSaveData, which counts as success only
                        ' when it returns OK.
                        If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                            ' The target path is plain string concatenation, so DirPdfOutShifts
                            ' must end with a path separator for the file to land inside that
                            ' folder.
                            RetVal = .BlobMove(CType(.Result, String), Me._GtwAcc.DirPdfOutShifts & FileName)
                        Else
                            Dim Client2 As TmxSaveData = New TmxSaveData
                            Dim RetStream As IO.MemoryStream = New IO.MemoryStream(CType(.Result, Byte()))
                            RetVal = (Client2.SaveData(RetStream, Me._GtwAcc.DirPdfOutShifts & FileName) = Windows.Forms.DialogResult.OK)
                        End If
                    End If
                End If
            End With
            If RetVal Then
                    'Resultat anzeigen
                    Try
                        ' A reported success is checked on disk before opening. A missing file
                        ' gives a hint naming the full path.
                        Dim FileInfo As IO.FileInfo = _
                            New IO.FileInfo(Me._GtwAcc.DirPdfOutShifts & FileName)
                        If FileInfo.Exists Then
                            ' Process.Start on a file path opens it with the program registered
                            ' for its type. A failure there lands in the Catch below, which shows
                            ' the viewer hint.
                            Process.Start(Me._GtwAcc.DirPdfOutShifts & FileName)
                        Else
                            Dim MsgStr As String = "Die Datei " & vbNewLine & vbNewLine & _
                                Me._GtwAcc.DirPdfOutShifts & FileName & vbNewLine & vbNewLine & _
                                "exisitiert nicht (mehr) oder wurde nicht erstellt."
                            TmxMsgBox.ShowHint(Me, MsgStr, "Datei nicht verfügbar")
                        End If
                        FileInfo = Nothing
                    Catch ex As Exception
                        Dim MsgStr As String = "Die Datei " & vbNewLine & vbNewLine & _
                            Me._GtwAcc.DirPdfOutShifts & FileName & vbNewLine & vbNewLine & _
                            "kann nicht angezeigt werden. Installieren Sie ggf. ein" & vbNewLine & _
                            "geeignetes Anzeige-/Leseprogramm (z.B. Adobe Acrobat Reader)"
                        TmxMsgBox.ShowHint(Me, MsgStr, "Fehler bei der Anzeige", ucTmxMsg.SymbolMode.Errormsg)
                    End Try
                End If
        Catch ex As Exception
            TmxMsgBox.ShowError(Me, "Verarbeitungsfehler", "Ein Fehler trat unerwartet auf", "ucShiftInfoSel.GetBreakPDF", ex, ucTmxMsg.SymbolMode.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Reads Unfertig from the row's Tag. Any failure counts as faulty, including a Nothing row or
    ''' a Tag that is not a KsDataRow. Such rows are therefore blocked from the flag toggles, the
    ''' driver change and the export.
    ''' </summary>
    Private Function ShiftHasErrors(ByVal Row As TmxCcListRow) As Boolean
        Try
            Dim SelItm As ObleZa.Common.Server.Data.KsDataRow = CType(Row.Tag, ObleZa.Common.Server.Data.KsDataRow)
            Return SelItm.Field("Unfertig").GetBoolean
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' True for any non-zero Leihe, which covers both directions. IsLentExtern is true only for
    ''' positive values.
    ''' </summary>
    Private Function IsItemBorrowed(ByVal Row As TmxCcListRow) As Boolean
        Try
            Dim SelItm As ObleZa.Common.Server.Data.KsDataRow = CType(Row.Tag, ObleZa.Common.Server.Data.KsDataRow)
            Return (SelItm.Field("Leihe").GetInt32 <> 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False on any failure, so an unreadable row never triggers message 2 in GetBreakPDF.
    ''' </summary>
    Private Function IsLentExtern(ByVal Row As TmxCcListRow) As Boolean
        Try
            Dim SelItm As ObleZa.Common.Server.Data.KsDataRow = CType(Row.Tag, ObleZa.Common.Server.Data.KsDataRow)
            Return (SelItm.Field("Leihe").GetInt32 > 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' These wrappers fix the message numbers: 3 for borrowed, 2 for lent and 0 for rows with
    ''' errors.
    ''' </summary>
    Private Sub ShowBorrowInfo()
        Me.ShowUserInfo(3)
    End Sub
    Private Sub ShowLentInfo()
        Me.ShowUserInfo(2)
    End Sub
    Private Sub ShowRepairInfo()
        Me.ShowUserInfo(0)
    End Sub

    ''' <summary>
    ''' Shows one of four fixed hints with its symbol. Only the array slot matching MsgNr is filled
    ''' and shown, and any number outside 0 to 3 returns without a message.
    ''' </summary>
    Private Sub ShowUserInfo(ByVal MsgNr As Integer)
        Dim MsgHdr(3) As String
        Dim SymMode As ucTmxMsg.SymbolMode
        Select Case MsgNr
            Case 0 '### Fehlerhafte Schichten nicht bearbeitbar / keine Pausenzettel möglich
                MsgHdr(0) = "Ein Bearbeiten von Schichten, die nicht vollständig oder anderweitig " & _
                    "fehlerhaft sind (Kennzeichnung ""!"") ist nicht möglich." & vbNewLine & vbNewLine & _
                    "Ebenso können für diese Schichten auch keine Pausenzettel ausgegeben werden."
                SymMode = ucTmxMsg.SymbolMode.Warning
            Case 1 '### Fehlerhafte Schichten: keine Pausenzettel möglich
                MsgHdr(1) = "Für Schichten, die nicht vollständig oder anderweitig " & _
                    "fehlerhaft sindkönnen keine Pausenzettel ausgegeben werden." & vbNewLine & _
                    vbNewLine & "Entsprechende Schichten werden bei dieser Ausgabe übergangen."
                SymMode = ucTmxMsg.SymbolMode.Hint
            Case 2 '### Bei verliehenen Fahrzeugen keine Teilung und keine Pausenzettel 
                MsgHdr(2) = "Ein Bearbeiten von Pausenzeiten ist bei Schichten, in denen ein " & _
                    "Fahrzeug verliehen ist (Kennzeichnung ""V"") nicht möglich." & vbNewLine & vbNewLine & _
                    "Entsprechende Schichten werden nicht mit ausgegeben"
                SymMode = ucTmxMsg.SymbolMode.Hint
            Case 3 '### Schicht die entliehen UND verliehen ist: Keine Statusänderung
                MsgHdr(3) = "Ein Ändern des Schichtstatus in ""Taxameterwechsel"" oder ""Werkstattfahrt"" " & _
                    "ist bei Schichten, in denen ein Fahrzeug ver- bzw. entliehen ist (Kennzeichnung " & _
                    """V"" oder ""L"") nicht möglich."
                SymMode = ucTmxMsg.SymbolMode.Hint
            Case Else
                Exit Sub
        End Select
        ' The box is owned by ParentForm, and its text is the one slot filled above.
        TmxMsgBox.ShowHint(Me.ParentForm, MsgHdr(MsgNr), "Gewünschte Aktion nicht (vollständig) möglich", SymMode)
    End Sub

#End Region

End Class
