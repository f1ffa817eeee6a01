' Shows a person's addresses in a list view and reports the user's pick to the host form.
' QuavitoInitControl stores the gateway and person id, then FillListView asks the gateway for the
' address list and adds one row per returned item. Each row carries the item's clone in its Tag.
' Enter or a double-click sends that tagged item out through QuavitoListSelection. Ctrl key
' commands go out through QuavitoCtrlEvent instead. The gateway must be set before the list is
' filled, because FillListView calls it directly.
Imports Weltenor.Common.DataAcc.DataExchange

''' <summary>
''' The list stays empty until QuavitoInitControl is called with a person.
''' </summary>
Friend Class ucAdrSelect
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld
    ''' <summary>
    ''' Gateway used by FillListView; set by QuavitoInitControl or by the QuavitoGateWayAcc setter.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    Public Event QuavitoCtrlEvent(ByVal sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld) Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent
    Friend Event QuavitoListSelection As QuavitoListSelectEventHandler
    Public Sub New()
        MyBase.New()
        _IsInitialized = False
        InitializeComponent()

    End Sub
    Private _IsInitialized As Boolean
    Private _PersID As Int32

    ''' <summary>
    ''' FillListView passes its exceptions on, so a failed address load returns False and leaves the
    ''' control marked as not initialised.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal PersID As Int32, ByVal LoadData As Boolean) As Boolean
        Try
            ' The result starts as True and only the Catch block turns it to False.
            QuavitoInitControl = True
            _GtwAcc = xGtwAcc
            _PersID = PersID
            Me.FillListView(_PersID)
            ' Reached only if FillListView did not throw, so an empty address list still counts as
            ' initialised.
            _IsInitialized = True
        Catch ex As Exception
            Dim tmp As Exception = ex
            _IsInitialized = False
            QuavitoInitControl = False
        End Try
    End Function

    Friend ReadOnly Property QuavitoIsInitialized() As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Only replaces the gateway; it neither reloads the list nor changes the initialised flag.
    ''' </summary>
    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal Value As QuavitoGateWayAccess)
            _GtwAcc = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes focus on to the list so that selection keys act on it at once.
    ''' </summary>
    Private Sub ucAdrSel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        lvwSel.Focus()
    End Sub

    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+W raises cancel, Ctrl+Z raises OK and Ctrl+B raises back. Any other Ctrl
        ' combination is left to normal key handling.
        If e.Control = True Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.W
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.QuavitoCtrlCmdCancel))
                Case System.Windows.Forms.Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.QuavitoCtrlCmdOk))
                Case System.Windows.Forms.Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.QuavitoCtrlCmdBack))
                Case Else
                    e.SuppressKeyPress = False
            End Select
        Else
            ' Enter is swallowed even when nothing is selected; with a selection, the first
            ' selected item is sent.
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                If Me.lvwSel.SelectedItems.Count > 0 Then
                    ' Exceptions from the Tag cast or from event handlers are swallowed, so a bad
                    ' Tag gives no selection.
                    Try
                        RaiseEvent QuavitoListSelection(Me, New QuavitoListSelectionEventArgs(CType(Me.lvwSel.SelectedItems.Item(0).Tag, QuavitoSelectionItem)))
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub FillListView(ByVal PersID As Int32)
        Dim tmpList As QuavitoSelectionItemCollection = Nothing
        Me.lvwSel.Items.Clear()

        ' The list is cleared first and refilled only when the query returns a non-empty
        ' collection. A failed call or an empty result leaves it empty.
        If _GtwAcc.GetAddressList(PersID, False) = True Then
            If _GtwAcc.HasResult = True Then
                tmpList = CType(_GtwAcc.Result, QuavitoSelectionItemCollection)
            Else
                tmpList = Nothing
            End If
        End If

        If tmpList Is Nothing = False Then
            If tmpList.Count > 0 Then
                Dim LvItm As Windows.Forms.ListViewItem = Nothing
                For Each CeItm As QuavitoSelectionItem In tmpList
                    Dim tmpVal As Int32 = CeItm.ValueNumeric
                    ' The row text is the item's numeric value in decimal, e.g. 42 shows as "42".
                    LvItm = New ListViewItem(tmpVal.ToString)
                    LvItm.Tag = CeItm.MyClone
                    Me.lvwSel.Items.Add(LvItm)
                Next
            End If
        End If
    End Sub

    Private Sub lvwSel_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseDoubleClick
        Try
            ' Hit-tests the pointer position; a double-click on empty space finds no item and
            ' raises nothing.
            Dim tmp As Windows.Forms.ListViewItem = lvwSel.GetItemAt(e.X, e.Y)
            If tmp Is Nothing = False Then
                ' Selects the clicked row before raising the event, so SelectedItems matches the
                ' item that was sent.
                tmp.Selected = True
                RaiseEvent QuavitoListSelection(Me, New QuavitoListSelectionEventArgs(CType(tmp.Tag, QuavitoSelectionItem)))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvwSel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.Resize
        With lvwSel
            ' Keeps the column 25 pixels narrower than the list's client area, e.g. 300 gives 275.
            clmAdrNme.Width = lvwSel.ClientSize.Width - 25
        End With
    End Sub

End Class
