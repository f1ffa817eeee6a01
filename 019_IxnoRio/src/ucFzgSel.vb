' Shows vehicle entries in a four-column list and reports picks, checks and markings to the host
' through events. QuavitoInitControl stores the gateway, builds the columns through InitList,
' takes ListOfVehicle.MyClone into _FzgList and calls FillListView, which sorts _FzgList by
' _SortMode and recreates every row. Header clicks and the refresh menu item run FillListView
' again. Because rows are rebuilt on each fill, the checked state is kept on each FzgListItem's
' IsChecked, and the row handler and the bulk check methods keep that in step with the first
' column. FillAddData then fills the BP and MSG columns from a bitmask per item ID.
Imports Weltenor.Common.Gui
''' <summary>
''' Signature of QuavitoListSelection, which is raised on a row double click with that row's
''' selection item.
''' </summary>
Friend Delegate Sub QuavitoListSelectEventHandler(ByVal sender As Object, ByVal e As QuavitoListSelectionEventArgs)

''' <summary>
''' Vehicle picker. It must be given a gateway through QuavitoInitControl before it lists anything,
''' and a reload goes back through the same gateway.
''' </summary>
Public Class ucFzgSel
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld

    Friend Event QuavitoCtrlEvent(ByVal sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld) Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent
    Friend Event QuavitoListSelection As QuavitoListSelectEventHandler
    Friend Event QuavitoSelectionChanged(ByVal sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)
    ''' <summary>
    ''' Raised once per row with that row's event data when a single checkbox changes; the bulk
    ''' check methods raise it once instead.
    ''' </summary>
    Friend Event QuavitoCheckedChanged As QuavitoCcListRowEventHandler
    ''' <summary>
    ''' Relays the inner list's marking event unchanged, with this control as sender.
    ''' </summary>
    Friend Event QuavitoMarkingChanged As QuavitoCcListRowEventHandler

#Region "constructors"
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

#Region "private properties"
    ''' <summary>
    ''' True only after a QuavitoInitControl call got through without an exception; either overload
    ''' sets it back to False on failure.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    Private _WithNewPersInList As Boolean = False
    Private _WithDel As Boolean = False
    Private _KeyHandled As Boolean = False
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Check mode. When False, the selection methods work on the single selected row, and the check
    ''' menu items stay hidden.
    ''' </summary>
    Private _Checked As Boolean = False
    ''' <summary>
    ''' Order that FillListView applies to _FzgList; header clicks and QuavitoInitControl change it.
    ''' </summary>
    Private _SortMode As SortMode = SortMode.KonzNrAsc
    Private _WithHover As Boolean = False

    ''' <summary>
    ''' Source for the initial list and for reloads; FillListView dereferences it only when asked to
    ''' reload.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    ''' <summary>
    ''' Rows are rebuilt from this list on every fill, so it is the data behind the displayed rows.
    ''' </summary>
    Private _FzgList As New FzgList


#End Region

#Region "constants"
    ''' <summary>
    ''' Lower limit for the second column's width when the control is resized narrow.
    ''' </summary>
    Private Const cCOLNAMEMINWIDTH As Integer = 160
#End Region


#Region "private methods"


    ''' <summary>
    ''' Builds the Konz, Kennz, BP and MSG columns in that order, so index 0 is the check column and
    ''' index 1 is the search column. Other methods address them by these indexes and names.
    ''' </summary>
    Private Sub InitList()

        Try

            ' The headers are built only once, although both Load and QuavitoInitControl call
            ' this.
            If lvwSel.Headers.Count = 0 Then

                With lvwSel
                    Dim ch As QuavitoCcListColumn

                    ch = New QuavitoCcListColumn
                    With ch

                        .ColumnWidth = 150
                        .ColumnName = "Konz"
                        .ColumnDataType = quavitoCciListDataTypes.tmxclNumber
                        .HeaderAlignment = Drawing.ContentAlignment.MiddleRight
                        .RowAlignment = Drawing.ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Konzession"
                        ' The check column follows _Checked at build time, so
                        ' QuavitoWithCheckBoxes set before init still applies.
                        .ColumnChecked = _Checked
                        ' Column 0 starts as the sorted column, which matches the KonzNrAsc set on
                        ' _SortMode just below.
                        .SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    End With
                    .Headers.Add(ch)
                    ' _SortMode is reset only when the headers are built the first time. Later
                    ' calls keep whatever sort a header click or SortByName chose.
                    _SortMode = SortMode.KonzNrAsc

                    ch = New QuavitoCcListColumn
                    With ch

                        .ColumnWidth = 150
                        .ColumnName = "Kennz"
                        .ColumnDataType = quavitoCciListDataTypes.tmxclNumber
                        .HeaderAlignment = Drawing.ContentAlignment.MiddleLeft
                        .RowAlignment = Drawing.ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Kennzeichen"
                        ' Only one column carries a sort indicator at a time; the header click
                        ' handler sets the other sortable column back to NoSort.
                        .SortMode = QuavitoCcListSortMode.tmxclNoSort
                    End With
                    .Headers.Add(ch)

                    ch = New QuavitoCcListColumn
                    With ch
                        .ColumnWidth = 60
                        .ColumnName = "BP"
                        .ColumnDataType = quavitoCciListDataTypes.tmxclNumber

                        .HeaderAlignment = Drawing.ContentAlignment.MiddleLeft
                        .RowAlignment = Drawing.ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        ' BP and MSG have empty header texts. FillAddData writes their cell values
                        ' by column name.
                        .Text = ""
                        .SortMode = QuavitoCcListSortMode.tmxclUseStandard
                    End With
                    .Headers.Add(ch)

                    ch = New QuavitoCcListColumn
                    With ch
                        .ColumnWidth = 80
                        .ColumnName = "MSG"
                        .ColumnDataType = quavitoCciListDataTypes.tmxclNumber

                        .HeaderAlignment = Drawing.ContentAlignment.MiddleLeft
                        .RowAlignment = Drawing.ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = ""
                        .SortMode = QuavitoCcListSortMode.tmxclUseStandard
                    End With
                    .Headers.Add(ch)

                End With

            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "private events"


#End Region


#Region "public properties"

    ''' <summary>
    ''' Stores the list options first, because the two-argument overload ends in FillListView, which
    ''' reads _WithNewPersInList while it builds rows.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal SortByName As Boolean, ByVal WithNewPers As Boolean, ByVal xWithDel As Boolean) As Boolean
        Dim Ret As Boolean
        Try
            Ret = True
            _WithNewPersInList = WithNewPers
            _WithDel = xWithDel
            Ret = QuavitoInitControl(xGtwAcc, SortByName)

        Catch ex As Exception
            _IsInitialized = False
            Ret = False
        Finally
            _IsInternal = False
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Sets up the control in this order: gateway, columns, sort choice, data copy, then the row
    ''' fill. If any step throws, the method returns False and leaves _IsInitialized False.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal SortByName As Boolean) As Boolean
        Dim Ret As Boolean
        Try
            _IsInternal = True
            Ret = True


            _GtwAcc = xGtwAcc

            ' Safe to call again: the column build is skipped when headers already exist.
            InitList()
            ' SortByName moves both the sort indicator and _SortMode to column 1. Without it, the
            ' current _SortMode and header state stay as they are.
            If SortByName Then
                _SortMode = SortMode.KennzAsc
                lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.tmxclNoSort
                lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.tmxclSortAsc
            End If
            ' Throws when the gateway or its list is Nothing; that lands in the Catch, so the call
            ' returns False.
            _FzgList = _GtwAcc.ListOfVehicle.MyClone
            FillListView(_SortMode, False)
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground
            _IsInitialized = True
        Catch ex As Exception
            _IsInitialized = False
            Ret = False
        Finally
            _IsInternal = False
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Returns False only if the inner list throws.
    ''' </summary>
    Friend Function QuavitoClearSelection() As Boolean
        Dim Ret As Boolean
        Try
            lvwSel.ClearSelection()
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Empties the displayed rows but keeps _FzgList and the headers, so a later header click or
    ''' refresh fills the list again from the same data.
    ''' </summary>
    Friend Function QuavitoCtrlReset() As Boolean
        Dim Ret As Boolean
        Try
            Ret = True
            lvwSel.Rows.Clear()
            QuavitoClearSelection()
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    Friend ReadOnly Property QuavitoIsInitialized() As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Returns 0, the Integer default, if reading the height throws.
    ''' </summary>
    Friend ReadOnly Property QuavitoListHeight() As Integer
        Get
            Try
                Return lvwSel.Height
            Catch ex As Exception

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Replaces the gateway without reloading. The next refresh from the context menu uses the new
    ''' one.
    ''' </summary>
    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _GtwAcc = value
        End Set
    End Property

    ''' <summary>
    ''' Turning check mode on or off updates the first column and shows or hides the four
    ''' check-related menu items.
    ''' </summary>
    Friend Property QuavitoWithCheckBoxes() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            ' Returns early when the value is unchanged, so no redraw happens.
            If value = _Checked Then Exit Property
            _Checked = value
            ' Before Load, Headers(0) may not exist yet. The error is ignored here, and InitList
            ' later reads _Checked instead.
            Try
                lvwSel.Headers(0).ColumnChecked = _Checked
            Catch ex As Exception

            End Try

            tsmiSep.Visible = _Checked
            tsmiNoSel.Visible = _Checked
            tsmiInv.Visible = _Checked
            tsmiAll.Visible = _Checked
            lvwSel.Redraw()
        End Set
    End Property

    ''' <summary>
    ''' Takes effect at the next FillListView, not at once.
    ''' </summary>
    Friend Property QuavitoListWithNewPers() As Boolean
        Get
            Return _WithNewPersInList
        End Get
        Set(ByVal value As Boolean)
            _WithNewPersInList = value
        End Set
    End Property

    Friend Property QuavitoWithDeletedItems() As Boolean
        Get
            Return _WithDel
        End Get
        Set(ByVal value As Boolean)
            _WithDel = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing and returns True when check mode is off. Otherwise it checks every row in Rows,
    ''' including rows that are not displayed, and writes the state to each FzgListItem so it
    ''' survives the next rebuild.
    ''' </summary>
    Friend Function QuavitoCheckAll() As Boolean
        Dim Ret As Boolean
        Dim xRow As QuavitoCcListRow
        Try

            Ret = True

            If _Checked = False Then
                Return Ret
            End If

            _IsInternal = True
            For Each xRow In lvwSel.Rows
                xRow.ListItem(0).Checked = True
                Try
                    ' Rows whose Tag is not an FzgListItem keep only the visual check.
                    If TypeOf xRow.Tag Is FzgListItem Then
                        CType(xRow.Tag, FzgListItem).IsChecked = True
                    End If

                Catch ex As Exception

                End Try
            Next
            _IsInternal = False

            lvwSel.Redraw()
            ' A bulk change raises QuavitoCheckedChanged once, with no row and no column, not
            ' once per row.
            RaiseEvent QuavitoCheckedChanged(Me, New QuavitoCcListEventArgs(Nothing, Nothing))

        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Does the same as QuavitoCheckAll but unchecks every row; it is also a no-op that returns
    ''' True outside check mode.
    ''' </summary>
    Friend Function QuavitoUncheckAll() As Boolean
        Dim Ret As Boolean
        Dim xRow As QuavitoCcListRow
        Try
            Ret = True
            If _Checked = False Then
                Return Ret
            End If

            _IsInternal = True
            For Each xRow In lvwSel.Rows
                xRow.ListItem(0).Checked = False
                Try
                    If TypeOf xRow.Tag Is FzgListItem Then
                        CType(xRow.Tag, FzgListItem).IsChecked = False
                    End If

                Catch ex As Exception

                End Try
            Next
            _IsInternal = False

            lvwSel.Redraw()

            RaiseEvent QuavitoCheckedChanged(Me, New QuavitoCcListEventArgs(Nothing, Nothing))

        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Flips each row's check and then copies the new value to its FzgListItem, so the stored state
    ''' always matches the row after the call.
    ''' </summary>
    Friend Function QuavitoInvCheck() As Boolean
        Dim Ret As Boolean
        Dim xRow As QuavitoCcListRow
        Try
            Ret = True

            If _Checked = False Then
                Ret = True
                Return Ret
            End If

            _IsInternal = True
            For Each xRow In lvwSel.Rows
                xRow.ListItem(0).Checked = Not xRow.ListItem(0).Checked
                Try
                    If TypeOf xRow.Tag Is FzgListItem Then
                        CType(xRow.Tag, FzgListItem).IsChecked = xRow.ListItem(0).Checked
                    End If

                Catch ex As Exception

                End Try
            Next
            _IsInternal = False

            lvwSel.Redraw()

            RaiseEvent QuavitoCheckedChanged(Me, New QuavitoCcListEventArgs(Nothing, Nothing))

        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function
    Friend Property QuavitoWithHoverEffect() As Boolean
        Get
            Return lvwSel.WithMouseHover

        End Get
        Set(ByVal value As Boolean)
            lvwSel.WithMouseHover = value
        End Set
    End Property


    ''' <summary>
    ''' Counts checks over DisplayedRows, while the bulk methods act on Rows. Returns 0 outside
    ''' check mode and -1 if reading the list throws.
    ''' </summary>
    Friend Function QuavitoGetCheckedCount() As Integer
        Dim tmpCount As Integer
        Dim xRow As QuavitoCcListRow
        Try
            If _Checked = True Then
                tmpCount = 0

                For Each xRow In lvwSel.DisplayedRows
                    If xRow.ListItem(0).Checked Then
                        tmpCount += 1
                    End If
                Next


                Return tmpCount
            Else
                Return 0
            End If

        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' In check mode, collects the selection items of all checked displayed rows. Otherwise, it
    ''' takes only the selected row. The result is never Nothing: on failure an empty collection is
    ''' returned.
    ''' </summary>
    Friend Function QuavitoGetSelectedItems() As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Dim ret As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection = Nothing
        Dim xRow As QuavitoCcListRow
        Try
            Dim tmpSel As FzgListItem

            ret = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection

            If _Checked Then
                For Each xRow In lvwSel.DisplayedRows
                    Try
                        ' A row that throws, or whose item's Tag is not a QuavitoSelectionItem, is
                        ' skipped and does not stop the loop.
                        If xRow.ListItem(0).Checked Then
                            Try
                                tmpSel = CType(xRow.Tag, FzgListItem)

                                If TypeOf tmpSel.Tag Is Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem Then
                                    ret.Add(CType(tmpSel.Tag, Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem))
                                End If

                            Catch ex As Exception

                            End Try

                        End If

                    Catch ex As Exception

                    End Try
                Next
            Else
                ' SelectedIndex -1 means nothing is selected, and the returned collection stays
                ' empty.
                If lvwSel.DisplayedRows.SelectedIndex > -1 Then
                    Try
                        tmpSel = CType(lvwSel.DisplayedRows(lvwSel.DisplayedRows.SelectedIndex).Tag, FzgListItem)

                        If TypeOf tmpSel.Tag Is Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem Then
                            ret.Add(CType(tmpSel.Tag, Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem))
                        End If

                    Catch ex As Exception

                    End Try

                End If
            End If

        Catch ex As Exception
            ret = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Finally
            QuavitoGetSelectedItems = ret
        End Try

    End Function

    ''' <summary>
    ''' Coll is keyed by an item's ID as a string and holds an Integer bitmask of AddDataIdx flags.
    ''' For example, a mask with the BP, FzgMsg and IsInvalid bits gives "BP" and a dark red "MSG!".
    ''' A mask with only IsInvalid gives neither, because IsInvalid is checked only inside the
    ''' FzgMsg branch.
    ''' </summary>
    Friend Function FillAddData(ByVal Coll As Microsoft.VisualBasic.Collection) As Boolean
        Dim tmpMask As Integer
        Dim xRow As QuavitoCcListRow
        Dim tmpItem As FzgListItem
        Try
            ' Rows built by FillListView start with empty BP and MSG cells, so this must be called
            ' again after each fill for the marks to stay.
            For Each xRow In lvwSel.Rows
                If Not xRow.Tag Is Nothing Then
                    tmpItem = CType(xRow.Tag, FzgListItem)

                    ' Items missing from Coll get both cells cleared and the standard color back.
                    If Coll.Contains(tmpItem.ID.ToString) Then
                        tmpMask = CType(Coll(tmpItem.ID.ToString), Integer)

                        If (tmpMask And AddDataIdx.BP) = AddDataIdx.BP Then
                            xRow.ListItem("BP").Value = "BP"
                        Else
                            xRow.ListItem("BP").Value = String.Empty
                        End If

                        If (tmpMask And AddDataIdx.FzgMsg) = AddDataIdx.FzgMsg Then
                            xRow.ListItem("MSG").Value = "MSG"
                            ' The standard color is restored first, so a row that was "MSG!"
                            ' earlier does not keep its dark red.
                            xRow.ListItem("MSG").UseStandardColor = True
                            If (tmpMask And AddDataIdx.IsInvalid) = AddDataIdx.IsInvalid Then
                                xRow.ListItem("MSG").Value = "MSG!"
                                xRow.ListItem("MSG").FontColor = Drawing.Color.DarkRed
                                xRow.ListItem("MSG").UseStandardColor = False
                            End If
                        Else
                            xRow.ListItem("MSG").Value = String.Empty
                            xRow.ListItem("MSG").UseStandardColor = True
                        End If
                    Else
                        xRow.ListItem("MSG").Value = String.Empty
                        xRow.ListItem("BP").Value = String.Empty
                        xRow.ListItem("MSG").UseStandardColor = True
                    End If

                End If

            Next
            ' Stays False if any row throws; the control is refreshed in both cases.
            FillAddData = True

        Catch ex As Exception

        Finally
            Me.Refresh()
        End Try

    End Function


    Private Enum SortMode
        KennzAsc = 0
        KennzDesc = 1
        KonzNrAsc = 2
        KonzNrDesc = 3
    End Enum

    ''' <summary>
    ''' Optionally reloads from the gateway, sorts _FzgList by Sorting, and then rebuilds every row.
    ''' Row cells are Konz, label, then empty BP and MSG cells, in the column order from InitList.
    ''' </summary>
    Private Sub FillListView(ByVal Sorting As SortMode, ByVal WithReload As Boolean)
        Dim tmpCol As QuavitoCcListColumn

        Dim xItem As FzgListItem
        Dim tmpRow As QuavitoCcListRow
        Dim tmpItem As QuavitoCcListItem
        Dim tmpSel As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection = Nothing

        Try
            ' Typed search works on column 1, the label column.
            lvwSel.SearchHeader = lvwSel.Headers(1)

            If WithReload Then
                ' On a failed refresh the current _FzgList is kept and a hint is shown, so the
                ' rows below are rebuilt from the old data.
                If _GtwAcc.RefreshVehicleLists Then
                    _FzgList.Clear()
                    _FzgList = _GtwAcc.ListOfVehicle.MyClone
                Else
                    QuavitoMsgBox.ShowHint(Me, "Die Fahrzeugdaten konnten nicht aktualisiert werden, die ursprünglichen Daten werden beibehalten", "Abfrage nicht erfolgreich", ucQuavitoMsg.SymbolMode.Warning)
                End If

            End If

            Select Case Sorting
                Case SortMode.KennzAsc
                    _FzgList.Sort(New FzgList.SortKennzAsc)
                Case SortMode.KennzDesc
                    _FzgList.Sort(New FzgList.SortKennzDesc)
                Case SortMode.KonzNrAsc
                    _FzgList.Sort(New FzgList.SortKonzAsc)
                Case SortMode.KonzNrDesc
                    _FzgList.Sort(New FzgList.SortKonzDesc)
            End Select

            If Not _FzgList Is Nothing Then
                lvwSel.Rows.Clear()

                ' An empty list gives no rows at all, not even the new-entry row.
                If _FzgList.Count > 0 Then

                    tmpRow = Nothing
                    tmpItem = Nothing
                    ' The new-entry row has ID -1 and wraps its own selection item with IDint32
                    ' -1. A double click on it passes that item out, so hosts can tell it apart
                    ' from real entries.
                    If _WithNewPersInList Then
                        Dim newSelItem As New Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem
                        newSelItem.IDint32 = -1
                        newSelItem.ValueNumeric = -1
                        newSelItem.ValueString = "Neues Fahrzeug anlegen"
                        newSelItem.Label = newSelItem.ValueString
                        newSelItem.ListLabel = newSelItem.ValueString
                        Dim newItem As New FzgListItem(-1, -1, "Neues Fahrzeug anlegen", "", newSelItem.MyClone)


                        tmpRow = lvwSel.Rows.Add
                        With tmpRow
                            .Tag = newItem
                            .Add(-1)
                            .Add("Neues Fahrzeug anlegen")
                            .Add("")
                            .Add("")
                        End With

                    End If

                    For Each xItem In _FzgList
                        ' DisplMode is set on each item before its ToString fills the second
                        ' column.
                        xItem.DisplMode = 1

                        tmpRow = lvwSel.Rows.Add
                        With tmpRow
                            .Tag = xItem

                            tmpItem = .Add(xItem.Konz)
                            ' The check is restored only for items with an ID of 0 or more; rows
                            ' with an ID of -1 or less always start unchecked.
                            If xItem.ID > -1 Then
                                tmpItem.Checked = xItem.IsChecked
                            End If


                            ' ID 0 shows a fixed placeholder instead of the item's text.
                            If xItem.ID = 0 Then
                                .Add("<nicht zugeordnet>")
                            Else
                                .Add(xItem.ToString)
                            End If


                            ' Deleted items get a strikeout on their label cell, based on column
                            ' 1's row font.
                            If xItem.IsDeleted Then
                                tmpItem = .ListItem(1)
                                tmpItem.UseStandardFont = False
                                tmpItem.Font = New Drawing.Font(lvwSel.Headers(1).RowFont, Drawing.FontStyle.Strikeout)
                            End If

                            .Add("")
                            .Add("")

                        End With
                    Next

                    ' Adds a second new-entry row at the end when the list is long. The count
                    ' includes the first new-entry row: 20 entries give 21 rows and a bottom row,
                    ' while 19 entries give 20 rows and no bottom row.
                    If _WithNewPersInList And lvwSel.Rows.Count > 20 Then

                        Dim newSelItem As New Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem
                        newSelItem.IDint32 = -1
                        newSelItem.ValueNumeric = -1
                        newSelItem.ValueString = "Neues Fahrzeug anlegen"
                        newSelItem.Label = newSelItem.ValueString
                        newSelItem.ListLabel = newSelItem.ValueString
                        Dim newItem As New FzgListItem(-1, -1, "Neues Fahrzeug anlegen", "", newSelItem.MyClone)


                        tmpRow = lvwSel.Rows.Add
                        With tmpRow
                            .Tag = newItem
                            .Add(-1)
                            .Add("Neues Fahrzeug anlegen")
                            .Add("")
                            .Add("")
                        End With

                    End If
                End If

            End If

        Catch ex As Exception
        Finally
            ' Redraws even after an exception, so a partial rebuild still shows.
            lvwSel.Redraw()
        End Try
    End Sub

#End Region

#Region "control events"

    ''' <summary>
    ''' The background color is set here and again in QuavitoInitControl, so it is right whether or
    ''' not the control has been initialized.
    ''' </summary>
    Private Sub ucFzgSel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _IsInternal = True
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        _IsInternal = False

        Try
            ' Load also builds the headers, so the control shows its columns before
            ' QuavitoInitControl is called.
            InitList()
            ' Menu visibility is set to match check mode, as in the QuavitoWithCheckBoxes setter,
            ' because that setter may have run before the menu items were shown.
            tsmiSep.Visible = _Checked
            tsmiNoSel.Visible = _Checked
            tsmiInv.Visible = _Checked
            tsmiAll.Visible = _Checked

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stretches the list below its top edge to fill the control. Column 1 then gets the width left
    ''' after column 0, but never less than cCOLNAMEMINWIDTH. For example, a data width of 400 with
    ''' column 0 at 150 gives 250, and a data width of 300 gives 150, which is raised to 160.
    ''' </summary>
    Private Sub ucFzgSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim tmpWidth As Integer

        Try

            lvwSel.Height = Me.ClientSize.Height - lvwSel.Top
            lvwSel.Width = Me.ClientSize.Width

            With lvwSel
                tmpWidth = .DataRectangle.Width - .Headers(0).ColumnWidth
                If tmpWidth <= cCOLNAMEMINWIDTH Then
                    .Headers(1).ColumnWidth = cCOLNAMEMINWIDTH
                Else
                    .Headers(1).ColumnWidth = tmpWidth
                End If
            End With

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Clicks on column 0 or 1 toggle that column between ascending and descending, and go to
    ''' ascending from NoSort. The other column is set back to NoSort, and the list is rebuilt in
    ''' the new order without a reload.
    ''' </summary>
    Private Sub lvwSel_QuavitoHeaderClicked(ByVal Sender As Object, ByRef e As QuavitoCcListHdrEventArgs) Handles lvwSel.QuavitoHeaderClicked
        If e.Column.ColumnIDX = 0 Then

            'Damit die Grafik im Header am richtigen Platz ist udn bleibt
            'Sonst kommt es zu Optikfehlern, wenn die Werte nicht passen!        
            Select Case e.Column.SortMode
                Case QuavitoCcListSortMode.tmxclSortAsc
                    e.Column.SortMode = QuavitoCcListSortMode.tmxclSortDesc
                    e.SortMode = QuavitoCcListSortMode.tmxclSortDesc
                    _SortMode = SortMode.KonzNrDesc
                Case QuavitoCcListSortMode.tmxclSortDesc
                    e.Column.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    e.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    _SortMode = SortMode.KonzNrAsc
                Case QuavitoCcListSortMode.tmxclNoSort
                    e.Column.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    e.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    _SortMode = SortMode.KonzNrAsc
                ' UseStandard leaves _SortMode unchanged, so the rebuild below keeps the previous
                ' order.
                Case QuavitoCcListSortMode.tmxclUseStandard
            End Select


            lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.tmxclNoSort
        ElseIf e.Column.ColumnIDX = 1 Then


            Select Case e.Column.SortMode
                Case QuavitoCcListSortMode.tmxclSortAsc
                    e.Column.SortMode = QuavitoCcListSortMode.tmxclSortDesc
                    e.SortMode = QuavitoCcListSortMode.tmxclSortDesc
                    _SortMode = SortMode.KennzDesc
                Case QuavitoCcListSortMode.tmxclSortDesc
                    e.Column.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    e.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    _SortMode = SortMode.KennzAsc
                Case QuavitoCcListSortMode.tmxclNoSort
                    e.Column.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    e.SortMode = QuavitoCcListSortMode.tmxclSortAsc
                    _SortMode = SortMode.KennzAsc
                Case QuavitoCcListSortMode.tmxclUseStandard
            End Select
            lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.tmxclNoSort
        End If

        lvwSel.Redraw()
        ' This also runs for clicks on the BP or MSG columns, so rows are rebuilt and their BP and
        ' MSG cells come back empty.
        FillListView(_SortMode, False)

    End Sub

    Private Sub lvwSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoMarkingChanged
        RaiseEvent QuavitoMarkingChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Copies the row's check to its FzgListItem before raising the event, so handlers and later
    ''' rebuilds see the new state.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowCheckedChanged
        Try

            If TypeOf e.Row.Tag Is FzgListItem Then
                CType(e.Row.Tag, FzgListItem).IsChecked = e.Row.ListItem(0).Checked
            End If

        Catch ex As Exception

        End Try

        RaiseEvent QuavitoCheckedChanged(Me, e)

    End Sub

    ''' <summary>
    ''' If the Tag is not an FzgListItem, or its Tag is not a QuavitoSelectionItem, the cast throws
    ''' and no event is raised.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Dim xRow As QuavitoCcListRow
        Dim xItem As FzgListItem
        Try
            xRow = e.Row

            If Not xRow Is Nothing Then
                xItem = CType(xRow.Tag, FzgListItem)
                RaiseEvent QuavitoListSelection(Me, New QuavitoListSelectionEventArgs(CType(xItem.Tag, Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem)))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The only path that reloads from the gateway; it keeps the current sort order.
    ''' </summary>
    Private Sub tsmiAktual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAktual.Click
        FillListView(_SortMode, True)
    End Sub

    Private Sub tsmiAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAll.Click
        QuavitoCheckAll()
    End Sub

    Private Sub tsmiInv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiInv.Click
        QuavitoInvCheck()
    End Sub

    Private Sub tsmiNoSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiNoSel.Click
        QuavitoUncheckAll()
    End Sub

#End Region


End Class
