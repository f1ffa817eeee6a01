' Hosts a two-column person picker (number and name) on a list control. Rows are filled from the
' gateway's person list and filtered by entry and exit dates around a reference date.
' QuavitoInitControl must run first: it creates the columns, stores the gateway, takes the list
' from ListOfPersons.MyClone and calls FillListView, which sorts that list and rebuilds every row.
' Each row's Tag holds its PersListItem, whose IsChecked keeps the checkmark across rebuilds
' caused by header clicks or the refresh menu item. Selections leave the control through
' QuavitoGetSelectedItems and the double-click event, both reading the QuavitoSelectionItem in
' PersListItem.Tag.
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.Gui

Public Class ucPSel2a
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld

#Region "Member Declarations"
    ''' <summary>
    ''' Sort order applied to the person list before rows are built. FillListView maps each value to
    ''' one PersonalList comparer. Only the header-click handler, InitList and QuavitoInitControl
    ''' change it.
    ''' </summary>
    Enum SortMode
        NrAsc = 2
        NrDesc = 3
        NameAsc = 0
        NameDesc = 1
    End Enum

    ''' <summary>
    ''' True only after QuavitoInitControl has completed without an exception.
    ''' </summary>
    Private _IsInitialized As Boolean = False

    ''' <summary>
    ''' Supplies ListOfPersons and RefreshPersLists. It must be set before FillListView runs, as
    ''' QuavitoInitControl does.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    ''' <summary>
    ''' When True, FillListView puts a 'Neues Personal anlegen' row with ID -1 at the top. A second
    ''' one goes at the bottom once the list has more than 20 rows.
    ''' </summary>
    Private _WithNewPersInList As Boolean = False

    ''' <summary>
    ''' When False, rows whose PersListItem is deleted are left out; this only affects rows the date
    ''' rule already kept.
    ''' </summary>
    Private _WithDel As Boolean = False

    Private _KeyHandled As Boolean = False

    ''' <summary>
    ''' Set while the control updates itself during initialisation and bulk check changes, then
    ''' cleared again afterwards.
    ''' </summary>
    Private _IsInternal As Boolean = False

    ''' <summary>
    ''' Checkbox mode. Governs the checkbox of column 0 and the visibility of the check menu items.
    ''' It also decides whether the check functions and QuavitoGetCheckedCount do anything.
    ''' </summary>
    Private _Checked As Boolean = False

    ''' <summary>
    ''' Read by FillListView on every rebuild, so a reload keeps the order the user last chose.
    ''' </summary>
    Private _SortMode As SortMode = SortMode.NrAsc

    Private _WithHover As Boolean = False

    ''' <summary>
    ''' Working list the rows are built from. It is replaced by ListOfPersons.MyClone on init and on
    ''' a successful reload.
    ''' </summary>
    Private _PersLst As New PersonalList

    ''' <summary>
    ''' Centre of the date window. It is taken once when the control is created and does not advance
    ''' on its own.
    ''' </summary>
    Private _ReferenceDate As DateTime = Now

    ''' <summary>
    ''' Months after the reference date in which people who have not yet started are already listed.
    ''' </summary>
    Private _FutureMonth As Integer = 0

    ''' <summary>
    ''' Months before the reference date in which people who already left are still listed.
    ''' </summary>
    Private _PastMonth As Integer = 1

    ''' <summary>
    ''' True hides people outside the month window. False lists everyone and only marks those
    ''' outside the reference date.
    ''' </summary>
    Private _UseDates As Boolean = True

#End Region

    Friend Event QuavitoCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent

#Region "Select Control"
    ''' <summary>
    ''' Raised on a row double click, carrying the row's QuavitoSelectionItem.
    ''' </summary>
    Friend Event QuavitoListSelection As QuavitoListSelectEventHandler

    Friend Event QuavitoSelectionChanged As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld

    ''' <summary>
    ''' Raised once per row with that row's arguments, and once with empty arguments after each bulk
    ''' check operation.
    ''' </summary>
    Friend Event QuavitoCheckedChanged As Weltenor.Common.Gui.QuavitoCcListRowEventHandler

    ''' <summary>
    ''' Forwarded unchanged from the list control.
    ''' </summary>
    Friend Event QuavitoMarkingChanged As Weltenor.Common.Gui.QuavitoCcListRowEventHandler

    ''' <summary>
    ''' Any exception is swallowed, so a failure leaves the list without headers. Later Headers(0)
    ''' or Headers(1) accesses then throw inside their own Try blocks.
    ''' </summary>
    Private Sub InitList()
        Try
            ' Columns are created only once, so repeated calls from Load and QuavitoInitControl
            ' don't duplicate them. Column 0 holds the checkboxes, which is why all check logic
            ' reads ListItem(0).
            If Me.lvwSel.Headers.Count = 0 Then
                With Me.lvwSel
                    Dim C As New QuavitoCcListColumn
                    With C
                        .ColumnWidth = 90
                        .ColumnName = "Fhr.-ID"
                        .ColumnDataType = quavitoCciListDataTypes.quavitoCciIntegerValue
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Nr."
                        ' Picks up a QuavitoWithCheckBoxes value that was set before the columns
                        ' existed.
                        .ColumnChecked = _Checked
                        ' The number column starts as the sorted one, matching the NrAsc set just
                        ' below.
                        .SortMode = QuavitoCcListSortMode.Ascending
                    End With
                    .Headers.Add(C)
                    Me._SortMode = ucPSel2a.SortMode.NrAsc

                    C = New QuavitoCcListColumn
                    With C
                        .ColumnWidth = 250
                        .ColumnName = "Fahrername"
                        .ColumnDataType = quavitoCciListDataTypes.quavitoCciStringValue
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Fahrername"
                        ' The name column is the search field. The column that isn't currently
                        ' sorting carries SearchField as its sort mode, and the header-click
                        ' handler swaps the two.
                        .SortMode = QuavitoCcListSortMode.SearchField
                    End With
                    .Headers.Add(C)
                    .SearchHeader = .Headers(1)
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <param name="WithNewPers">Wenn dieser Parameter gestzt ist, wird die Option angeboten, eine neue Person anzulegen.</param>
    ''' <param name="xWithDel">True, wenn gelöschte Personen mit variierter Darstellung mitangezeigt werden sollen.</param>
    ''' <remarks>Initialisierung des Steuerelements. Wenn der Parameter <paramref>WithNewPers</paramref>
    ''' gesetzt ist, wird in der Liste der Personen ein Eintrag 'Neues Personal anlegen' mit der ID -1 angelegt.
    ''' </remarks>
    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal SortByName As Boolean, ByVal WithNewPers As Boolean, ByVal xWithDel As Boolean) As Boolean
        ' Both flags are stored first because the two-argument overload ends in FillListView,
        ' which reads them. The result is that overload's result; this Catch only covers the flag
        ' assignments.
        Try
            QuavitoInitControl = True
            Me._WithNewPersInList = WithNewPers
            Me._WithDel = xWithDel
            QuavitoInitControl = QuavitoInitControl(xGtwAcc, SortByName)
        Catch ex As Exception
            Me._IsInitialized = False
            QuavitoInitControl = False
        Finally
            Me._IsInternal = False
        End Try
    End Function

    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal SortByName As Boolean) As Boolean
        Try
            ' _IsInternal is cleared again in Finally, so an exception in this method can't leave
            ' it set.
            Me._IsInternal = True
            QuavitoInitControl = True

            ' Columns must exist before the header sort modes below are touched; otherwise
            ' Headers(0) throws and the method returns False.
            Me.InitList()
            ' Without SortByName the current _SortMode stays, which is NrAsc after the first
            ' InitList.
            If SortByName Then
                Me._SortMode = ucPSel2a.SortMode.NameAsc
                Me.lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.SearchField
                Me.lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.Ascending
            End If
            ' The gateway is stored before its list is read. A Nothing gateway throws on the next
            ' line and leaves the control uninitialised.
            Me._GtwAcc = xGtwAcc
            Me._PersLst = Me._GtwAcc.ListOfPersons.MyClone

            ' Rows are built only now, after sort mode, flags and list are all in place.
            Me.FillListView(Me._SortMode)

            Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
            ' Reached only if nothing above threw.
            Me._IsInitialized = True
        Catch ex As Exception
            Me._IsInitialized = False
            QuavitoInitControl = False
        Finally
            Me._IsInternal = False
        End Try
    End Function

    Friend Function QuavitoClearSelection() As Boolean
        Try
            Me.lvwSel.ClearSelection()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function QuavitoCtrlReset() As Boolean
        Try
            QuavitoCtrlReset = True

            ' Empties the view only; _PersLst keeps its data. The next FillListView, for example
            ' from a header click, brings the rows back.
            Me.lvwSel.Rows.Clear()
            Me.QuavitoClearSelection()
        Catch ex As Exception
            QuavitoCtrlReset = False
        End Try
    End Function

    ''' <value>Referenzzeitpunkt, zu dem Personen anhand ihres Ein- und Austrittsdatums eingeblendet oder ausgeblendet werden. Als Standard wird Aktuelles Datum und Zeit gewählt.</value>
    Friend Property QuavitoReferenceDate() As Date
        Get
            Return Me._ReferenceDate
        End Get
        Set(ByVal value As Date)
            Me._ReferenceDate = value
        End Set
    End Property

    ''' <value>Default ist 0. Maximal ist 12.</value>
    ''' <returns>Anzahl der Monate, um die das Referenzdatum in die Zukunft verschoben wird. </returns>
    Friend Property QuavitoFutureMonth() As Integer
        Get
            Return Me._FutureMonth
        End Get
        Set(ByVal value As Integer)
            ' Clamps to 0..12: for example -3 and 0 give 0, 5 stays 5, 20 becomes 12.
            Select Case value
                Case Is < 1
                    Me._FutureMonth = 0
                Case 1 To 12
                    Me._FutureMonth = value
                Case Else
                    Me._FutureMonth = 12
            End Select
        End Set
    End Property

    ''' <value>Default ist 1. Maximal ist 12</value>
    ''' <returns>Anzahl der Monate, um die das Referenzdatum in die Vergangenheit verschoben wird.</returns>
    Friend Property QuavitoPastMonth() As Integer
        Get
            Return Me._PastMonth
        End Get
        Set(ByVal value As Integer)
            ' Same clamping as QuavitoFutureMonth.
            Select Case value
                Case Is < 1
                    Me._PastMonth = 0
                Case 1 To 12
                    Me._PastMonth = value
                Case Else
                    Me._PastMonth = 12
            End Select
        End Set
    End Property

    ''' <value>True, wenn Personen außerhalb des Zeitraums um das Referenzdatum ausgeblendet werden.</value>
    Friend Property QuavitoUseDates() As Boolean
        Get
            Return Me._UseDates
        End Get
        Set(ByVal value As Boolean)
            Me._UseDates = value
        End Set
    End Property

    ''' <returns>Steuerelement wurde erfolgreich initialisiert</returns>
    Friend ReadOnly Property QuavitoIsInitialized() As Boolean
        Get
            Return Me._IsInitialized
        End Get
    End Property

    ''' <returns>Höhe der Liste.</returns>
    Friend ReadOnly Property QuavitoListHeight() As Integer
        Get
            Try
                Return Me.lvwSel.Height
            Catch ex As Exception
            End Try
        End Get
    End Property

    ''' <value>GateWayAccess-Objekt, das ident zum Hauptprogramm-Objekt ist.</value>
    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            ' Replaces the gateway without reloading. The new one is first used on the next
            ' refresh from the context menu.
            Me._GtwAcc = value
        End Set
    End Property

    ''' <value>True, wenn Checkboxen dargestellt und Auswahl gesteuert werden muß.</value>
    ''' <returns>Art der Auswahl von Elementen aus dem Steuerelement: True, wenn Checkboxen dargestellt und Auswahl gesteuert werden muß.</returns>
    Friend Property QuavitoWithCheckBoxes() As Boolean
        Get
            Return Me._Checked
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change updates the header and menus. Before the columns exist, the
            ' header access throws and is ignored; InitList then applies _Checked when it creates
            ' column 0.
            If value <> Me._Checked Then
                Me._Checked = value
                Try
                    Me.lvwSel.Headers(0).ColumnChecked = Me._Checked
                Catch ex As Exception
                End Try
                ' The four check menu items are shown only in checkbox mode, matching the check
                ' functions, which do nothing otherwise.
                Me.tsmiSep.Visible = Me._Checked
                Me.tsmiNoSel.Visible = Me._Checked
                Me.tsmiInv.Visible = Me._Checked

                Me.tsmiAll.Visible = Me._Checked
                Me.lvwSel.Redraw()
            End If
        End Set
    End Property

    ''' <value>True, wenn in der Liste ein Eintrag zum Anlegen von neuem Personal angeboten wird.</value>
    Friend Property QuavitoListWithNewPers() As Boolean
        Get
            Return Me._WithNewPersInList
        End Get
        Set(ByVal value As Boolean)
            Me._WithNewPersInList = value
        End Set
    End Property

    Friend Property QuavitoWithDeletedItems() As Boolean
        Get
            Return Me._WithDel
        End Get
        Set(ByVal value As Boolean)
            Me._WithDel = value
        End Set
    End Property

    ''' <summary>Nur aktiv, wenn die Checkeigenschaft gesetzt ist.</summary>
    ''' <returns>Wert, ob Aktion von Erfolg gekrönt war.</returns>
    Friend Function QuavitoCheckAll() As Boolean
        Try
            QuavitoCheckAll = True

            ' Outside checkbox mode nothing changes and the function returns True.
            If Not Me._Checked Then Exit Function
            Dim itm As QuavitoCcListRow
            Me._IsInternal = True
            For Each itm In Me.lvwSel.Rows
                ' Every row is checked, including a 'Neues Personal anlegen' row if one is
                ' present.
                itm.ListItem(0).Checked = True
                Try
                    ' The checkmark is mirrored into PersListItem.IsChecked so that the next
                    ' FillListView restores it.
                    If TypeOf itm.Tag Is PersListItem Then
                        CType(itm.Tag, PersListItem).IsChecked = True
                    End If
                Catch ex As Exception
                End Try
            Next
            Me._IsInternal = False
            Me.lvwSel.Redraw()

            ' One event with empty row arguments covers the whole operation instead of one event
            ' per row.
            RaiseEvent QuavitoCheckedChanged(Me, New QuavitoCcListEventArgs(Nothing, Nothing))
        Catch ex As Exception
            QuavitoCheckAll = False
        End Try
    End Function

    ''' <summary>Nur aktiv, wenn die Checkeigenschaft gesetzt ist.</summary>
    ''' <returns>Wert, ob Aktion von Erfolg gekrönt war.</returns>
    Friend Function QuavitoUncheckAll() As Boolean
        Try
            QuavitoUncheckAll = True

            If Not Me._Checked Then Exit Function

            Dim itm As QuavitoCcListRow
            Me._IsInternal = True
            For Each itm In Me.lvwSel.Rows
                itm.ListItem(0).Checked = False
                Try
                    If TypeOf itm.Tag Is PersListItem Then
                        CType(itm.Tag, PersListItem).IsChecked = False
                    End If
                Catch ex As Exception
                End Try
            Next
            Me._IsInternal = False
            Me.lvwSel.Redraw()

            RaiseEvent QuavitoCheckedChanged(Me, New QuavitoCcListEventArgs(Nothing, Nothing))
        Catch ex As Exception
            QuavitoUncheckAll = False
        End Try
    End Function

    ''' <summary>Nur aktiv, wenn die Checkeigenschaft gesetzt ist.</summary>
    ''' <returns>Wert, ob Aktion von Erfolg gekrönt war.</returns>
    Friend Function QuavitoInvCheck() As Boolean
        Try
            QuavitoInvCheck = True

            ' Same effect as Exit Function in the sibling functions: True, with no change.
            If Not Me._Checked Then Return True

            Dim itm As QuavitoCcListRow
            Me._IsInternal = True
            For Each itm In Me.lvwSel.Rows
                ' Each row flips on its own: two checked rows out of five become three checked and
                ' two unchecked.
                itm.ListItem(0).Checked = Not itm.ListItem(0).Checked
                Try
                    If TypeOf itm.Tag Is PersListItem Then
                        CType(itm.Tag, PersListItem).IsChecked = itm.ListItem(0).Checked
                    End If
                Catch ex As Exception
                End Try
            Next
            Me._IsInternal = False
            Me.lvwSel.Redraw()

            RaiseEvent QuavitoCheckedChanged(Me, New QuavitoCcListEventArgs(Nothing, Nothing))
        Catch ex As Exception
            QuavitoInvCheck = False
        End Try
    End Function

    Friend Property QuavitoWithHoverEffect() As Boolean
        Get
            ' Reads and writes the list control's own setting directly.
            Return Me.lvwSel.WithMouseHover
        End Get
        Set(ByVal value As Boolean)
            Me.lvwSel.WithMouseHover = value
        End Set
    End Property

    ''' <summary>Anzahl von Personen, bei welchen die Markierung der Checkspalte gesetzt ist.</summary>
    Friend Function QuavitoGetCheckedCount() As Integer
        Try
            If Not Me._Checked Then Return 0
            Dim i As Integer
            ' Counts over DisplayedRows rather than Rows, like QuavitoGetSelectedItems. Returns 0
            ' outside checkbox mode and -1 if enumeration fails.
            For Each tmp As QuavitoCcListRow In Me.lvwSel.DisplayedRows
                If tmp.ListItem(0).Checked Then
                    i += 1
                End If
            Next
            Return i
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>Personenauswahliste für die interne Verarbeitung.</summary>
    ''' <returns>Ausgewählte Personen, wenn die Checkbox-Eigenschaft gesetzt ist, ansonsten eine Liste mit einem Eintrag oder keinem Eintrag ohne Checkbox-Kontrolle.</returns>
    ''' <remarks>Funktion zum Aufruf einer Liste von Personen, die im Checkmodus ausgewählt wurden.</remarks>
    Friend Function QuavitoGetSelectedItems() As QuavitoSelectionItemCollection
        ' Any failure outside the per-row Try blocks yields an empty collection through Catch and
        ' Finally instead of Nothing.
        Dim retVal As QuavitoSelectionItemCollection = Nothing
        Try
            retVal = New QuavitoSelectionItemCollection
            ' In check mode every checked displayed row is returned; otherwise at most the single
            ' selected row. Only rows whose PersListItem carries a QuavitoSelectionItem are
            ' included.
            If Me._Checked Then
                For Each tmp As QuavitoCcListRow In Me.lvwSel.DisplayedRows
                    Try
                        If tmp.ListItem(0).Checked Then
                            Try
                                ' A row whose Tag is not a PersListItem throws here and is skipped
                                ' by the inner Catch.
                                Dim tmps As PersListItem = tmp.Tag
                                If TypeOf tmps.Tag Is QuavitoSelectionItem Then
                                    retVal.Add(tmps.Tag)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Else
                ' Without checkboxes only the row at DisplayedRows.SelectedIndex is returned. An
                ' index of -1 means nothing is selected and gives an empty collection.
                If Me.lvwSel.DisplayedRows.SelectedIndex > -1 Then
                    Try
                        Dim tmps As PersListItem = Me.lvwSel.DisplayedRows(Me.lvwSel.DisplayedRows.SelectedIndex).Tag
                        If TypeOf tmps.Tag Is QuavitoSelectionItem Then
                            retVal.Add(tmps.Tag)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
            retVal = New QuavitoSelectionItemCollection
        Finally
            QuavitoGetSelectedItems = retVal
        End Try
    End Function
#End Region

#Region "Helper Functions"
    ''' <summary>
    ''' Rebuilds all rows from _PersLst in the given order, optionally reloading from the gateway
    ''' first. Exceptions are swallowed, and Redraw in Finally runs even after a failure, so a
    ''' partly filled list can be shown.
    ''' </summary>
    Private Sub FillListView(ByVal Sorting As SortMode, Optional ByVal WithReload As Boolean = False)
        Try
            Dim SelI As QuavitoSelectionItemCollection = Nothing
            ' The name column is made the search column on every fill.
            Me.lvwSel.SearchHeader = Me.lvwSel.Headers(1)
            Dim HdrSortByName As Boolean = (Sorting = SortMode.NameAsc Or Sorting = SortMode.NameDesc)

            ' On reload the list is replaced only if RefreshPersLists reports success. Otherwise a
            ' hint is shown and the old list is filled again.
            If WithReload Then
                If Me._GtwAcc.RefreshPersLists Then
                    Me._PersLst.Clear()
                    Me._PersLst = Me._GtwAcc.ListOfPersons.MyClone
                Else
                    Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Me, "Die Personaldaten konnten nicht aktualisiert werden, die ursprünglichen Daten werden beibehalten", "Abfrage nicht erfolgreich", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Warning)
                End If
            End If

            ' Sorting the list rather than the rows means rows come out in order as they are added
            ' below.
            Select Case Sorting
                Case SortMode.NameAsc
                    Me._PersLst.Sort(New PersonalList.SortNameAsc)
                Case SortMode.NameDesc
                    Me._PersLst.Sort(New PersonalList.SortNameDesc)
                Case SortMode.NrAsc
                    Me._PersLst.Sort(New PersonalList.SortPnrAsc)
                Case SortMode.NrDesc
                    Me._PersLst.Sort(New PersonalList.SortPnrDesc)
            End Select

            If Not Me._PersLst Is Nothing Then
                ' Rows are cleared before rebuilding, so checkmarks survive only through
                ' PersListItem.IsChecked.
                Me.lvwSel.Rows.Clear()
                If Me._PersLst.Count > 0 Then
                    Dim pLi As PersListItem

                    Dim r As QuavitoCcListRow = Nothing
                    Dim i As QuavitoCcListItem = Nothing
                    ' The top entry is a PersListItem with ID -1 whose Tag is a
                    ' QuavitoSelectionItem with IDint32 -1. It therefore travels through
                    ' QuavitoGetSelectedItems and the double-click event like a person.
                    If Me._WithNewPersInList Then
                        'Workaround to force this will of the programmer
                        Dim Selitm As New QuavitoSelectionItem
                        With Selitm
                            .IDint32 = -1
                            .ValueNumeric = -1
                            .ValueString = "Neues Personal anlegen"
                            .Label = .ValueString
                            .ListLabel = .ValueString
                        End With
                        pLi = New PersListItem(-1, -1, "Neues Personal anlegen", "", Selitm.MyClone)

                        r = Me.lvwSel.Rows.Add
                        With r
                            .Tag = pLi
                            .Add(-1)
                            .Add("Neues Personal anlegen")
                        End With
                    End If
                    Dim DateExclude As Boolean = False
                    Dim c As Boolean = True
                    Dim px As String = ""
                    For Each pLi In Me._PersLst
                        ' Every row gets the same display mode before ToString produces its name
                        ' text below.
                        pLi.DisplMode = PersListItem.DisplayMode.PersNr1Inv
                        DateExclude = False
                        c = True
                        px = String.Empty
                        ' A person who left before the reference date is kept only if the exit
                        ' lies within _PastMonth months before it. One who starts after it is kept
                        ' only if the entry lies within _FutureMonth months after it. Kept people
                        ' outside the reference date get a '<- ' or '-> ' prefix and italics.
                        ' Example with _PastMonth 1: an exit two weeks earlier is shown in
                        ' italics, and one three months earlier is hidden. _PastMonth 0 hides
                        ' every past exit.
                        If Me._UseDates Then
                            If pLi.Austritt < Me._ReferenceDate Then
                                c = pLi.Austritt > Me._ReferenceDate.AddMonths(Me._PastMonth * -1)
                                DateExclude = c
                                px = "<- "
                            ElseIf pLi.Eintritt > Me._ReferenceDate Then
                                c = pLi.Eintritt < Me._ReferenceDate.AddMonths(Me._FutureMonth)
                                DateExclude = c
                                px = "-> "
                            Else
                                DateExclude = False
                                c = True
                                px = String.Empty
                            End If
                        Else
                            ' Without the window nobody is hidden by date, since c stays True.
                            ' People outside the reference date are still prefixed and italic.
                            If pLi.Austritt < Me._ReferenceDate Then
                                DateExclude = True
                                px = "<- "
                            ElseIf pLi.Eintritt > Me._ReferenceDate Then
                                DateExclude = True
                                px = "-> "
                            Else
                                DateExclude = False
                            End If
                        End If

                        ' Deleted people are checked after the date rule, so a deleted person
                        ' hidden by dates stays hidden even when QuavitoWithDeletedItems is set.
                        If c AndAlso pLi.IsDeleted Then
                            c = Me._WithDel
                        End If

                        If c Then
                            r = Me.lvwSel.Rows.Add
                            With r
                                .Tag = pLi
                                i = .Add(pLi.PersNr)
                                ' Only real persons restore their stored checkmark; ID -1 rows
                                ' keep the control's default.
                                If pLi.ID > -1 Then
                                    i.Checked = pLi.IsChecked
                                End If
                                ' ID 0 shows a fixed placeholder instead of the person's text and
                                ' date prefix.
                                If pLi.ID = 0 Then
                                    .Add("<nicht zugeordnet>")
                                Else
                                    .Add(px & pLi.ToString)
                                End If
                                ' Deleted styling (bold and struck through) takes precedence over
                                ' the italic date marking.
                                If pLi.IsDeleted Then
                                    With .ListItem(1)
                                        .UseStandardFont = False
                                        .Font = New Font(Me.lvwSel.DataFont, FontStyle.Bold Or FontStyle.Strikeout)
                                    End With
                                ElseIf DateExclude Then
                                    With .ListItem(1)
                                        .UseStandardFont = False
                                        .Font = New Font(Me.lvwSel.DataFont, FontStyle.Italic)
                                    End With
                                End If
                            End With
                        End If
                    Next
                    ' Adds a second entry at the bottom for long lists. The count includes the top
                    ' entry, so 20 shown persons give 21 rows and trigger it, while 19 don't.
                    If Me._WithNewPersInList And Me.lvwSel.Rows.Count > 20 Then
                        'Workaround to force this will of the programmer
                        Dim Selitm As New QuavitoSelectionItem
                        With Selitm
                            .IDint32 = -1
                            .ValueNumeric = -1
                            .ValueString = "Neues Personal anlegen"
                            .Label = .ValueString
                            .ListLabel = .ValueString
                        End With
                        pLi = New PersListItem(-1, -1, "Neues Personal anlegen", "", Selitm.MyClone)

                        r = Me.lvwSel.Rows.Add
                        With r
                            .Tag = pLi
                            .Add(-1)
                            .Add("Neues Personal anlegen")
                        End With
                    End If
                End If
            Else
                Dim r As QuavitoCcListRow = Nothing
                Dim i As QuavitoCcListItem = Nothing

                If Me._WithNewPersInList Then
                    'Workaround to force this will of the programmer
                    Dim Selitm As New QuavitoSelectionItem
                    With Selitm
                        .IDint32 = -1
                        .ValueNumeric = -1
                        .ValueString = "Neues Personal anlegen"
                        .Label = .ValueString
                        .ListLabel = .ValueString
                    End With
                    Dim pLi As New PersListItem(-1, -1, "Neues Personal anlegen", "", Selitm.MyClone)

                    r = Me.lvwSel.Rows.Add
                    With r
                        .Tag = pLi
                        .Add(-1)
                        .Add("Neues Personal anlegen")
                    End With
                End If
            End If
        Catch ex As Exception
        Finally
            Me.lvwSel.Redraw()
        End Try
    End Sub
#End Region

#Region "Event Handler"
    ''' <summary>
    ''' Builds the columns and sets menu visibility from _Checked, so a QuavitoWithCheckBoxes value
    ''' set before loading takes effect. Rows only appear after QuavitoInitControl.
    ''' </summary>
    Private Sub ucPSel2a_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me._IsInternal = True
        Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
        Me._IsInternal = False
        Try
            Me.InitList()

            Me.tsmiSep.Visible = Me._Checked
            Me.tsmiNoSel.Visible = Me._Checked
            Me.tsmiInv.Visible = Me._Checked
            Me.tsmiAll.Visible = Me._Checked
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lower bound for the name column width in Resize.
    ''' </summary>
    Private Const cCOLNAMEMINWIDTH As Integer = 150

    Private Sub ucPSel2a_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' The list fills the control below its top offset and across its full width.
            Me.lvwSel.Height = Me.ClientSize.Height - Me.lvwSel.Top
            Me.lvwSel.Width = Me.ClientSize.Width
            With Me.lvwSel
                ' The name column takes whatever data width column 0 leaves. A data width of 400
                ' gives 310; 200 gives 110, which is raised to 150. Before the columns exist, the
                ' Headers access throws and is ignored.
                Dim colWidth As Integer = .DataRectangle.Width - .Headers(0).ColumnWidth
                If colWidth > cCOLNAMEMINWIDTH Then
                    .Headers(1).ColumnWidth = colWidth
                Else
                    .Headers(1).ColumnWidth = cCOLNAMEMINWIDTH
                End If
            End With

        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvwSel_QuavitoHeaderClicked(ByVal Sender As Object, ByRef e As Weltenor.Common.Gui.QuavitoCcListHdrEventArgs) Handles lvwSel.QuavitoHeaderClicked
        ' Column 0 is the number column. Clicking the sorted column flips its direction, and
        ' clicking the column marked SearchField makes it ascending. The other column is then
        ' marked SearchField and the rows are rebuilt in the new _SortMode. Example: with number
        ' ascending, a click on the name header gives NameAsc and the number header becomes
        ' SearchField.
        If e.Column.ColumnIDX = 0 Then
            ' - Case of persnr -

            Select Case e.Column.SortMode
                Case QuavitoCcListSortMode.Ascending
                    e.Column.SortMode = QuavitoCcListSortMode.Descending
                    e.SortMode = QuavitoCcListSortMode.Descending
                    Me._SortMode = ucPSel2a.SortMode.NrDesc

                Case QuavitoCcListSortMode.Descending
                    e.Column.SortMode = QuavitoCcListSortMode.Ascending
                    e.SortMode = QuavitoCcListSortMode.Ascending
                    Me._SortMode = ucPSel2a.SortMode.NrAsc

                Case QuavitoCcListSortMode.SearchField
                    e.Column.SortMode = QuavitoCcListSortMode.Ascending
                    e.SortMode = QuavitoCcListSortMode.Ascending
                    Me._SortMode = ucPSel2a.SortMode.NrAsc

                ' None leaves _SortMode unchanged, so the refill keeps the previous order.
                Case QuavitoCcListSortMode.None
            End Select
            Me.lvwSel.Headers(1).SortMode = QuavitoCcListSortMode.SearchField
        Else
            ' - Case of persname -
            Select Case e.Column.SortMode
                Case QuavitoCcListSortMode.Ascending
                    e.Column.SortMode = QuavitoCcListSortMode.Descending
                    e.SortMode = QuavitoCcListSortMode.Descending
                    Me._SortMode = ucPSel2a.SortMode.NameDesc

                Case QuavitoCcListSortMode.Descending
                    e.Column.SortMode = QuavitoCcListSortMode.Ascending
                    e.SortMode = QuavitoCcListSortMode.Ascending
                    Me._SortMode = ucPSel2a.SortMode.NameAsc

                Case QuavitoCcListSortMode.SearchField
                    e.Column.SortMode = QuavitoCcListSortMode.Ascending
                    e.SortMode = QuavitoCcListSortMode.Ascending
                    Me._SortMode = ucPSel2a.SortMode.NameAsc

                Case QuavitoCcListSortMode.None
            End Select
            Me.lvwSel.Headers(0).SortMode = QuavitoCcListSortMode.SearchField
        End If
        Me.lvwSel.Redraw()

        Me.FillListView(Me._SortMode)
    End Sub

    Private Sub lvwSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoMarkingChanged
        RaiseEvent QuavitoMarkingChanged(Me, e)
    End Sub

    Private Sub lvwSel_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowCheckedChanged
        Try
            ' The row's checkmark is copied into its PersListItem before the event goes out, so
            ' handlers and later rebuilds see the new state. The event is raised even if that copy
            ' fails.
            If TypeOf e.Row.Tag Is PersListItem Then
                CType(e.Row.Tag, PersListItem).IsChecked = e.Row.ListItem(0).Checked
            End If
        Catch ex As Exception

        End Try
        RaiseEvent QuavitoCheckedChanged(Me, e)
    End Sub

    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Try
            ' The Tag is read as a PersListItem, and its own Tag, the QuavitoSelectionItem, is
            ' what listeners receive. A row with another kind of Tag throws, and no event is
            ' raised.
            Dim itm As Weltenor.Common.Gui.QuavitoCcListRow = e.Row
            If Not itm Is Nothing Then
                Dim Selection As PersListItem = itm.Tag
                RaiseEvent QuavitoListSelection(Me, New QuavitoListSelectionEventArgs(Selection.Tag))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tsmiAktual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAktual.Click
        ' Reloads from the gateway and refills using the current sort order.
        Me.FillListView(Me._SortMode, True)
    End Sub

    Private Sub tsmiAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAll.Click
        ' These menu items are visible only in checkbox mode, and the called functions return
        ' early otherwise.
        Me.QuavitoCheckAll()
    End Sub

    Private Sub tsmiInv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiInv.Click
        Me.QuavitoInvCheck()
    End Sub

    Private Sub tsmiNoSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiNoSel.Click
        Me.QuavitoUncheckAll()
    End Sub

#End Region

End Class
