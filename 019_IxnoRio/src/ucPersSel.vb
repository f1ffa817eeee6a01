Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange

''' <summary>
''' Employee selection panel: a two-column list (number, name) with sort radio buttons. Selections
''' and shortcut keys reach the host only through the QuavitoListSelection and QuavitoCtrlEvent
''' events.
''' </summary>
Friend Class ucPersSel
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld
    Private _GtwAcc As QuavitoGateWayAccess

    ''' <summary>
    ''' indicator that the control was initialized with meaningful values
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsInitialized As Boolean = False

    ''' <summary>
    ''' indicator that we show an empty element for a new entry
    ''' </summary>
    ''' <remarks></remarks>
    Private _WithNewPersInList As Boolean = False

    ''' <summary>
    ''' determine whether the list will contain also deleted employees
    ''' </summary>
    ''' <remarks></remarks>
    Private _WithDel As Boolean = False

    ''' <summary>
    ''' indicator that a key was already handled by a KeyDown event -> the KeyPress event will then 
    ''' be considered as handled
    ''' </summary>
    Private _KeyHandled As Boolean = False

    ''' <summary>
    ''' indicate that we are changing some property internally -> changes on "matching" properties 
    ''' will then have no side-effects
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsInternal As Boolean = False

    ''' <summary>
    ''' indicator that the number column of the list shows a checkbox
    ''' </summary>
    Private _Checked As Boolean = False

    ''' <summary>
    ''' minimum Width in pixels of ColumnControl "Nr."
    ''' used on startup
    ''' </summary>
    ''' <remarks></remarks>
    Private Const cCOLNRWIDTH = 70


    ''' <summary>
    ''' minimum Width in pixels of ColumnControl "Nachame, Vorname"
    ''' used on startup
    ''' </summary>
    ''' <remarks></remarks>
    Private Const cCOLNAMEMINWIDTH = 175

    ''' <summary>
    ''' event that signals to the using program that it may fetch the well-known key combinations that are 
    ''' handled by the group control - so the using program can fetch infrequent keys if requested
    ''' </summary>
    ''' <remarks></remarks>
    Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent

    ''' <summary>
    ''' event that signals that an Item is double clicked 
    ''' </summary>
    ''' <remarks></remarks>
    Public Event QuavitoListSelection As QuavitoListSelectEventHandler

    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal SortByName As Boolean, _
        ByVal WithNewPers As Boolean, ByVal xWithDel As Boolean) As Boolean
        Try
            QuavitoInitControl = True
            _WithNewPersInList = WithNewPers          ' indicator that we show an empty element for a new entry
            _WithDel = xWithDel                       ' also show deleted people
            ' Both flags must be set before this call: the sort setter it runs can refill the list
            ' at once, and FillListView reads them.
            QuavitoInitControl = QuavitoInitControl(xGtwAcc, SortByName)
        Catch ex As Exception
            ' Any failure leaves the control marked uninitialized, so QuavitoIsInitialized
            ' reports it.
            _IsInitialized = False
            QuavitoInitControl = False
        Finally
            _IsInternal = False
        End Try
    End Function

    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal SortByName As Boolean) As Boolean
        Try
            ' Keeps the BackColorChanged handler from reapplying the colours while they are being
            ' set here.
            _IsInternal = True
            QuavitoInitControl = True

            ' The gateway must be assigned before QuavitoSortByName, because that setter can
            ' trigger FillListView, which queries _GtwAcc.
            _GtwAcc = xGtwAcc                   ' standard gateway access to DB layer
            ' Toggling the radio buttons raises CheckedChanged, which loads the list. If the
            ' requested order equals the current one, no event fires and the list is not reloaded.
            QuavitoSortByName = SortByName
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground
            rbtnNbr.ForeColor = quavitoGuiColors.CtrlFontNormal
            rbtnName.ForeColor = quavitoGuiColors.CtrlFontNormal
            _IsInitialized = True

        Catch ex As Exception
            _IsInitialized = False
            QuavitoInitControl = False
        Finally
            _IsInternal = False
        End Try
    End Function

    Friend Function QuavitoClearSelection() As Boolean
        Try
            lvwSel.ClearSelection()
            QuavitoClearSelection = True
        Catch ex As Exception
            QuavitoClearSelection = False
        End Try
    End Function

    Friend Function QuavitoCtrlReset() As Boolean
        Try
            QuavitoCtrlReset = True
            ' Only empties the list. Rows come back on the next sort switch or on "Aktualisieren".
            lvwSel.Rows.Clear()
            QuavitoClearSelection()
        Catch ex As Exception
            QuavitoCtrlReset = False
        End Try
    End Function

    Friend ReadOnly Property QuavitoIsInitialized() As Boolean
        Get
            QuavitoIsInitialized = _IsInitialized
        End Get
    End Property


    ''' <summary>
    ''' assignment of a valid GatewayAcc class to the control
    ''' </summary>
    ''' <value>gateway access handle for layer communication</value>
    ''' <remarks></remarks>
    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _GtwAcc = value
        End Set
    End Property

    ''' <summary>
    ''' flag that determines whether the list has a checkbox
    ''' </summary>
    ''' <value>true = checkbox column is visible</value>
    ''' <returns>true = checkbox column is visible</returns>
    ''' <remarks></remarks>
    Friend Property QuavitoChecked() As Boolean
        Get
            QuavitoChecked = _Checked
        End Get
        Set(ByVal value As Boolean)
            _Checked = value
        End Set
    End Property

    ''' <summary>
    ''' flag that determines the sort order of the list
    ''' </summary>
    ''' <value>true = sort by name; false = sort by Number</value>
    ''' <returns>true = sort by name; false = sort by Number</returns>
    ''' <remarks></remarks>
    Friend Property QuavitoSortByName() As Boolean
        Get
            QuavitoSortByName = rbtnName.Checked
        End Get
        Set(ByVal value As Boolean)
            ' When value is False, unchecking rbtnName loads nothing; the refill comes from
            ' rbtnNbr becoming checked on the next line.
            rbtnName.Checked = value
            rbtnNbr.Checked = Not value
        End Set
    End Property

    ''' <summary>
    ''' flag shows an empty line for new people
    ''' </summary>
    ''' <value></value>
    ''' <returns>true: with new pers; false: no new pers line</returns>
    ''' <remarks></remarks>
    Friend Property QuavitoListWithNewPers() As Boolean
        Get
            QuavitoListWithNewPers = _WithNewPersInList
        End Get
        Set(ByVal value As Boolean)
            _WithNewPersInList = value
        End Set
    End Property

    ''' <summary>
    ''' flag shows all data records or drops the deleted records
    ''' </summary>
    ''' <value></value>
    ''' <returns>true: with deleted records; false: without deleted records</returns>
    ''' <remarks></remarks>
    Friend Property QuavitoWithDeletedItems() As Boolean
        Get
            QuavitoWithDeletedItems = _WithDel
        End Get
        Set(ByVal value As Boolean)
            _WithDel = value
        End Set
    End Property
    Private Sub rbtnName_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles rbtnNbr.CheckedChanged, rbtnName.CheckedChanged
        Try
            ' Each switch raises CheckedChanged on both buttons. Only the newly checked one
            ' refills, so the list loads once per switch.
            If sender.Equals(rbtnName) Then
                If rbtnName.Checked Then FillListView(True)
            Else
                If rbtnNbr.Checked Then FillListView(False)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ucPersSel_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.BackColorChanged
        ' Colours set from outside are overwritten with the theme colours; own code sets
        ' _IsInternal to skip this.
        If _IsInternal Then Exit Sub
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        rbtnNbr.ForeColor = quavitoGuiColors.CtrlFontNormal
        rbtnName.ForeColor = quavitoGuiColors.CtrlFontNormal
    End Sub

    Private Sub ucPersSel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.GotFocus
        ' Forwards focus to the list so arrow keys and type-ahead search work straight away.
        lvwSel.Focus()
    End Sub

    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown, rbtnName.KeyDown, rbtnNbr.KeyDown
        ' Ctrl+B, Ctrl+W and Ctrl+Z become host events. Every other Ctrl combination passes
        ' through, but still sets _KeyHandled.
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.B
                    e.SuppressKeyPress = True
                    _KeyHandled = True
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.BookEvent))
                Case Keys.W
                    e.SuppressKeyPress = True
                    _KeyHandled = True
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.cNEXTDECISION))
                Case Keys.Z
                    e.SuppressKeyPress = True
                    _KeyHandled = True
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.cPREVIOUSDECISION))
                Case Else
                    e.SuppressKeyPress = False
                    _KeyHandled = True
            End Select
        Else                                                    ' verify that Enter sends an Event
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                _KeyHandled = True
                ' Enter with nothing selected raises no event. The Tag passed on is the row's
                ' QuavitoSelectionItem; IDint32 -1 means the new-person row.
                If lvwSel.SelectedIndex > -1 Then
                    Try
                        RaiseEvent QuavitoListSelection(Me, New QuavitoListSelectionEventArgs(lvwSel.SelectedRow.Tag))
                    Catch ex As Exception
                    End Try
                End If
                _KeyHandled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' refills the listControl with actualized employee list
    ''' </summary>
    ''' <param name="SortByName">determines the sort order of the employee list</param>
    ''' <remarks></remarks>
    Private Sub FillListView(ByVal SortByName As Boolean)

        Try

            Dim myResCol As QuavitoSelectionItemCollection = Nothing            ' query result saver
            ' Headers(1) exists only after Load has added the columns. Before that this line
            ' throws, and the Catch leaves the list unchanged.
            lvwSel.SearchHeader = lvwSel.Headers(1)

            ' get the Pers collection
            If _GtwAcc.GetPersList("", _WithDel, SortByName) Then
                If _GtwAcc.HasResult Then
                    myResCol = CType(_GtwAcc.Result, QuavitoSelectionItemCollection)
                Else
                    myResCol = Nothing
                End If
                If Not myResCol Is Nothing Then
                    ' A failed query, no result or an empty collection keeps the old rows. The
                    ' list is cleared only when new data is there to replace it.
                    If myResCol.Count > 0 Then              ' drop the old entries because there are now new data available
                        lvwSel.Rows.Clear()
                        Dim myRow As QuavitoCcListRow = Nothing
                        Dim myItem As QuavitoCcListItem

                        ' The new-person row goes first, with IDint32 and number -1, and is marked
                        ' orange so it stands apart from real employees.
                        If _WithNewPersInList Then                  ' an empty line to flag a person with invalid ID
                            Dim myTrow As New QuavitoSelectionItem
                            With myTrow                             ' mark an empty row for new person
                                .IDint32 = -1
                                .ValueNumeric = -1
                                .ValueString = "Neues Personal anlegen"
                                .Label = .ValueString
                                .ListLabel = .ValueString
                            End With
                            myRow = lvwSel.Rows.Add
                            With myRow
                                .Tag = myTrow.MyClone           ' referenz selected object
                                .Add(myTrow.ValueNumeric)
                                .Add(myTrow.ToString)
                                .Backcolor = Color.Orange
                            End With
                        End If                                      ' with new person

                        Dim mySelItem As QuavitoSelectionItem
                        Dim myVal As Integer
                        For Each mySelItem In myResCol              ' fill the list
                            ' -1 is kept when the text has no "(...)" pair.
                            myVal = -1
                            Try
                                ' The number column takes the integer between the last "(" and the
                                ' last ")" of the text, e.g. "Name (1234)" gives 1234. Non-numeric
                                ' content such as "()" or "(abc)" falls back to ValueNumeric.
                                Dim tempStr As String = mySelItem.ToString        ' format should be "FahrerNrX (Fahrername)"
                                Dim StartPos As Integer = tempStr.LastIndexOf("(")
                                Dim EndPos As Integer = tempStr.LastIndexOf(")")
                                ' StartPos < EndPos keeps the Substring length at zero or more.
                                If ((StartPos > -1) And (EndPos > -1) And (StartPos < EndPos)) Then
                                    Dim tempStr1 As String = tempStr.Substring(StartPos + 1, (EndPos - StartPos) - 1)
                                    If Not Integer.TryParse(tempStr1, myVal) Then
                                        myVal = mySelItem.ValueNumeric
                                    End If

                                End If
                            Catch ex As Exception

                            End Try

                            myRow = lvwSel.Rows.Add
                            With myRow
                                .Tag = mySelItem.MyClone
                                .Add(myVal)
                                ' An item with IDint32 0 shows a fixed placeholder instead of its
                                ' own text.
                                If mySelItem.IDint32 = 0 Then
                                    .Add("<nicht zugeordnet>")
                                Else
                                    .Add(mySelItem.ToString)
                                End If

                                ' Deleted employees appear only when _WithDel is set. Their name
                                ' cell is struck out, based on the name column's row font.
                                If mySelItem.IsDeleted Then
                                    myItem = .ListItem(1)
                                    With myItem
                                        .UseStandardFont = False
                                        .Font = New Font(lvwSel.Headers(1).RowFont, FontStyle.Strikeout)
                                    End With
                                End If

                            End With

                        Next
                        ' In long lists the new-person row is repeated at the bottom. The count
                        ' includes the top row: 20 employees plus the top row gives 21 rows and
                        ' adds it; 19 employees gives 20 rows and does not.
                        If _WithNewPersInList And lvwSel.Rows.Count > 20 Then
                            Dim myTrow As New QuavitoSelectionItem
                            With myTrow                             ' mark an empty row for new person
                                .IDint32 = -1
                                .ValueNumeric = -1
                                .ValueString = "Neues Personal anlegen"
                                .Label = .ValueString
                                .ListLabel = .ValueString
                            End With
                            myRow = lvwSel.Rows.Add
                            With myRow
                                .Tag = myTrow.MyClone           ' referenz selected object
                                .Add(myTrow.ValueNumeric)
                                .Add(myTrow.ToString)
                                .Backcolor = Color.Orange
                            End With
                        End If
                    End If
                End If
            End If


        Catch ex As Exception

        Finally
            ' Runs in Finally so the list repaints even when the query fails.
            lvwSel.Redraw()
        End Try

    End Sub

    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) _
    Handles lvwSel.QuavitoRowDoubleClicked
        Try
            Dim myRow As QuavitoCcListRow = e.Row
            If Not myRow Is Nothing Then
                RaiseEvent QuavitoListSelection(Me, New QuavitoListSelectionEventArgs(myRow.Tag))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The name column takes the width left after the number column, but never less than
    ''' cCOLNAMEMINWIDTH. Example: 300 - 90 = 210 is used as is; 250 - 90 = 160 becomes 175.
    ''' </summary>
    Private Sub lvwSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        With lvwSel
            Dim myWidth As Integer = .DataRectangle.Width - _
                .Headers(0).ColumnWidth
            If myWidth <= cCOLNAMEMINWIDTH Then
                .Headers(1).ColumnWidth = cCOLNAMEMINWIDTH
            Else
                .Headers(1).ColumnWidth = myWidth
            End If

        End With

    End Sub

    ''' <summary>
    ''' refresh the employee list
    ''' </summary>
    ''' <param name="sender">invoking control</param>
    ''' <param name="e">not evaluated</param>
    ''' <remarks></remarks>
    Private Sub tsmiActualize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiActualize.Click
        Try
            ' The selection is remembered by IDint32 so it can be found again after the rows are
            ' rebuilt.
            Dim mySelPers As QuavitoSelectionItem = Nothing
            Try
                If lvwSel.SelectedIndex > -1 Then
                    mySelPers = lvwSel.SelectedRow.Tag
                End If
            Catch ex As Exception
                mySelPers = Nothing
            End Try
            FillListView(rbtnName.Checked)
            If Not mySelPers Is Nothing Then
                Dim myRow As QuavitoCcListRow
                For Each myRow In lvwSel.Rows
                    ' All rows added by FillListView carry a QuavitoSelectionItem Tag, so this
                    ' cast holds. If the person no longer appears, no row is reselected.
                    If CType(myRow.Tag, QuavitoSelectionItem).IDint32 = mySelPers.IDint32 Then
                        lvwSel.SelectedRow = myRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ucPersSel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles Me.KeyPress
        ' The flag lasts only until the next KeyPress, which resets it.
        If _KeyHandled Then
            _KeyHandled = False
            Exit Sub
        End If
    End Sub

    Private Sub ucPersSel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeps the BackColorChanged handler from redoing these same assignments.
        _IsInternal = True
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        rbtnNbr.ForeColor = quavitoGuiColors.CtrlFontNormal
        rbtnName.ForeColor = quavitoGuiColors.CtrlFontNormal
        _IsInternal = False

        ' define the columns
        With lvwSel
            ' Personalnr
            Dim myCol As New QuavitoCcListColumn
            With myCol
                .ColumnWidth = 90
                .ColumnName = "Fhr.-ID"
                .ColumnDataType = quavitoCciListDataTypes.uint
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
                .HeaderFont = Me.Font
                .Text = "Nr."
                ' _Checked is read only here. Changing QuavitoChecked after Load does not change
                ' the column.
                .ColumnChecked = _Checked
            End With
            .Headers.Add(myCol)
            ' Name
            myCol = New QuavitoCcListColumn
            With myCol
                .ColumnWidth = 250
                .ColumnName = "Fahrername"
                .ColumnDataType = quavitoCciListDataTypes.ustring
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Fahrername"
            End With
            .Headers.Add(myCol)
            ' Type-ahead search works on the name column.
            .SearchHeader = .Headers(1)

        End With
    End Sub

    ''' <summary>
    ''' Height is kept filling the control below the radio buttons; width follows the Anchor set in
    ''' the designer.
    ''' </summary>
    Private Sub ucPersSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' List can have the same height as usercontrol
        lvwSel.Height = Me.ClientSize.Height - (lvwSel.Top)


    End Sub
End Class
