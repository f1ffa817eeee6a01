Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

''' <summary>
''' Shift page of the driver account (ucShtAbrSel, ucFhrAbr): lists the shifts of one person that
''' are open for accounting, together with the shifts of an account taken up for editing, each with
''' a check box. The checked shifts are the shifts of the account.
''' </summary>
Public Class ucChldShiftAccountSelect
    Implements ITmxGuiBaseMemberOld

    Private _GtwAcc As QuavitoGateWayAccess
    Private _PersID As Integer = -1
    Private _IsInternal As Boolean = False
    Private _PersAddDataCol As New TmxPersonAddData01Col
    ''' <summary>Open shifts of the person as the server returned them.</summary>
    Private _OpenShifts As New TmxShiftAccountListExt01
    ''' <summary>Shifts of the account taken up for editing; they are listed checked.</summary>
    Private _AccntShifts As New TmxShiftAccountListExt01
    Private _SelectedShifts As New TmxShiftAccountListExt01

    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent
    ''' <summary>Raised when the checked shifts change; EventData holds their number.</summary>
    Public Event QuavitoSelectionChanged As TmxGuiCommonEventHandlerOld

    Public Sub New()
        InitializeComponent()
        InitList()
    End Sub

#Region "Properties"

    Friend Property QuavitoPersAddDataCol() As TmxPersonAddData01Col
        Get
            Return _PersAddDataCol
        End Get
        Set(ByVal value As TmxPersonAddData01Col)
            _PersAddDataCol = value
            If _PersAddDataCol Is Nothing Then _PersAddDataCol = New TmxPersonAddData01Col
        End Set
    End Property

    ''' <summary>The checked shifts, recalculated.</summary>
    Friend ReadOnly Property QuavitoSelectedShifts() As TmxShiftAccountListExt01
        Get
            TmxRefreshSelShifts()
            Return _SelectedShifts
        End Get
    End Property

#End Region

#Region "Control methods"

    ''' <summary>
    ''' Takes the gateway and the person and loads the person's open shifts. Shifts of a former
    ''' account are dropped.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess, ByVal PersID As Integer) As Boolean
        _GtwAcc = GtwAcc
        _PersID = PersID
        _AccntShifts = New TmxShiftAccountListExt01
        Return QuavitoActualize()
    End Function

    ''' <summary>
    ''' Reads the open shifts of the person again (month 0: all open shifts of the work year) and
    ''' fills the list; checked shifts stay checked.
    ''' </summary>
    Friend Function QuavitoActualize() As Boolean
        Dim Checked As List(Of Integer) = GetCheckedIDs()
        Try
            _OpenShifts = New TmxShiftAccountListExt01
            If _GtwAcc Is Nothing OrElse _PersID <= 0 Then Return False
            If Not _GtwAcc.GetShiftsForAccntgExt01v2(0, 0, _PersID) Then Return False
            If _GtwAcc.HasResult AndAlso TypeOf _GtwAcc.Result Is TmxShiftAccountList Then
                _OpenShifts.AddRange(DirectCast(_GtwAcc.Result, TmxShiftAccountList))
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            FillList(Checked)
        End Try
    End Function

    ''' <summary>
    ''' Lists the shifts of an account taken up for editing, checked, besides the open shifts.
    ''' </summary>
    Friend Sub QuavitoAddAccountShifts(ByVal Shifts As TmxShiftAccountListExt01)
        Dim Checked As List(Of Integer) = GetCheckedIDs()
        _AccntShifts = New TmxShiftAccountListExt01
        If Shifts IsNot Nothing Then
            For Each Sht As TmxShiftAccountItem In Shifts
                _AccntShifts.Add(Sht)
                If Not Checked.Contains(Sht.IDint32) Then Checked.Add(Sht.IDint32)
            Next
        End If
        FillList(Checked)
        RaiseSelectionChanged()
    End Sub

    Friend Function QuavitoCtrlReset() As Boolean
        Try
            _OpenShifts = New TmxShiftAccountListExt01
            _AccntShifts = New TmxShiftAccountListExt01
            _SelectedShifts = New TmxShiftAccountListExt01
            _PersID = -1
            FillList(New List(Of Integer))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes the checked rows as the selected shifts, recalculates them and shows their sum.
    ''' </summary>
    Friend Sub TmxRefreshSelShifts()
        Dim Sel As New TmxShiftAccountListExt01
        For Each Row As QuavitoCcListRow In lvwSel.Rows
            If Row.ListItem(0).Checked AndAlso TypeOf Row.Tag Is TmxShiftAccountItem Then
                Sel.Add(DirectCast(Row.Tag, TmxShiftAccountItem))
            End If
        Next
        Sel.RecalcShifts()
        _SelectedShifts = Sel
        lblSum.Text = String.Concat(Sel.Count.ToString, " Schicht(en) gewählt, Umsatz: ", Sel.TmxGetTotalTurnover.ToString("#,##0.00"))
    End Sub

#End Region

#Region "List"

    Private Sub InitList()
        Dim Col As QuavitoCcListColumn
        With lvwSel
            Col = New QuavitoCcListColumn
            With Col
                .ColumnName = "Start"
                .Text = "Beginn"
                .ColumnWidth = 150
                .ColumnDataType = quavitoCciListDataTypes.Date
                .DataFormat = "dd.MM.yyyy HH:mm"
                .ColumnChecked = True
            End With
            .Headers.Add(Col)
            Col = New QuavitoCcListColumn
            With Col
                .ColumnName = "End"
                .Text = "Ende"
                .ColumnWidth = 130
                .ColumnDataType = quavitoCciListDataTypes.Date
                .DataFormat = "dd.MM.yyyy HH:mm"
            End With
            .Headers.Add(Col)
            Col = New QuavitoCcListColumn
            With Col
                .ColumnName = "Fzg"
                .Text = "Fahrzeug"
                .ColumnWidth = 110
                .ColumnDataType = quavitoCciListDataTypes.Text
            End With
            .Headers.Add(Col)
            Col = New QuavitoCcListColumn
            With Col
                .ColumnName = "Ums"
                .Text = "Umsatz"
                .ColumnWidth = 100
                .ColumnDataType = quavitoCciListDataTypes.Numeric
                .DataFormat = "#,##0.00"
                .HeaderAlignment = ContentAlignment.MiddleRight
                .RowAlignment = ContentAlignment.MiddleRight
            End With
            .Headers.Add(Col)
        End With
    End Sub

    ''' <summary>
    ''' Fills the list with the account's shifts first, then the open shifts not already listed;
    ''' the shifts whose ID is in Checked get their box ticked.
    ''' </summary>
    Private Sub FillList(ByVal Checked As List(Of Integer))
        Dim Listed As New List(Of Integer)
        Try
            _IsInternal = True
            lvwSel.Rows.Clear()
            Dim Lists() As TmxShiftAccountListExt01 = {_AccntShifts, _OpenShifts}
            For Each Lst As TmxShiftAccountListExt01 In Lists
                For Each Sht As TmxShiftAccountItem In Lst
                    If Listed.Contains(Sht.IDint32) Then Continue For
                    Listed.Add(Sht.IDint32)
                    Dim Row As QuavitoCcListRow = lvwSel.Rows.Add
                    With Row
                        .Tag = Sht
                        .Add(Sht.StartDate).Checked = Checked.Contains(Sht.IDint32)
                        .Add(Sht.EndDate)
                        .Add(Sht.VehicleStringID)
                        .Add(Sht.GetTotalTurnover)
                    End With
                Next
            Next
        Catch ex As Exception
        Finally
            _IsInternal = False
            lvwSel.Redraw()
            TmxRefreshSelShifts()
        End Try
    End Sub

    Private Function GetCheckedIDs() As List(Of Integer)
        Dim IDs As New List(Of Integer)
        For Each Row As QuavitoCcListRow In lvwSel.Rows
            If Row.ListItem(0).Checked AndAlso TypeOf Row.Tag Is TmxShiftAccountItem Then
                IDs.Add(DirectCast(Row.Tag, TmxShiftAccountItem).IDint32)
            End If
        Next
        Return IDs
    End Function

    Private Sub RaiseSelectionChanged()
        TmxRefreshSelShifts()
        RaiseEvent QuavitoSelectionChanged(Me, New QuavitoGuiCommonEventArgsOld(CObj(_SelectedShifts.Count)))
    End Sub

    Private Sub lvwSel_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowCheckedChanged
        If Not _IsInternal Then RaiseSelectionChanged()
    End Sub

    ''' <summary>A double-click ticks or clears the shift of that row.</summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        If e.Row Is Nothing Then Exit Sub
        e.Row.ListItem(0).Checked = Not e.Row.ListItem(0).Checked
        lvwSel.Redraw()
        RaiseSelectionChanged()
    End Sub

    ''' <summary>Enter with at least one shift checked asks the host for the next step.</summary>
    Private Sub lvwSel_QuavitoEnterPressed(ByVal Sender As Object, ByVal e As System.EventArgs) Handles lvwSel.QuavitoEnterPressed
        If _SelectedShifts.Count > 0 Then
            RaiseEvent TmxCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepNextRequst))
        End If
    End Sub

#End Region

End Class
