Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

''' <summary>
''' Account page of ucShtAbrSel: lists the accounts of one person. A double-click (or Enter) reads
''' the account for editing and hands it on through QuavitoAccntToEdit; "Neue Abrechnung" hands on
''' Nothing, which starts a new account.
''' </summary>
Public Class ucAbrSelect

    Private _GtwAcc As QuavitoGateWayAccess
    Private _PersID As Integer = -1
    Private _Accounts As New TmxAccountItemList
    ''' <summary>The account taken up for editing, Nothing for a new account.</summary>
    Private _EditAccount As TmxAccountItemExt01 = Nothing

    ''' <summary>EventData is the account read for editing, or Nothing for a new account.</summary>
    Public Event QuavitoAccntToEdit As TmxGuiCommonEventHandlerOld

    Public Sub New()
        InitializeComponent()
        InitList()
    End Sub

    ''' <summary>
    ''' What the person still owes from former accounts: the account being edited keeps its own
    ''' OpenOld, a new account takes the remaining amount of the person's latest account.
    ''' </summary>
    Friend ReadOnly Property TmxOpenOld() As Decimal
        Get
            If _EditAccount IsNot Nothing Then Return _EditAccount.OpenOld
            Dim Latest As TmxAccountItem = Nothing
            For Each Acc As TmxAccountItem In _Accounts
                If Latest Is Nothing OrElse Acc.AccountingDate > Latest.AccountingDate Then Latest = Acc
            Next
            If Latest Is Nothing Then Return 0D
            Return Latest.RemainingAmount
        End Get
    End Property

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess, ByVal PersID As Integer) As Boolean
        _GtwAcc = GtwAcc
        _PersID = PersID
        _EditAccount = Nothing
        Return QuavitoActualize()
    End Function

    ''' <summary>Reads the person's accounts again (month 0: the whole work year).</summary>
    Friend Function QuavitoActualize() As Boolean
        Try
            _Accounts = New TmxAccountItemList
            If _GtwAcc Is Nothing OrElse _PersID <= 0 Then Return False
            If Not _GtwAcc.AccntGetList(0, _PersID) Then Return False
            If _GtwAcc.HasResult AndAlso TypeOf _GtwAcc.Result Is TmxAccountItemList Then
                _Accounts = DirectCast(_GtwAcc.Result, TmxAccountItemList)
                _Accounts.Sort(New TmxAccountItemList.SortDesc)
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            FillList()
        End Try
    End Function

    Friend Function QuavitoCtrlReset() As Boolean
        Try
            _Accounts = New TmxAccountItemList
            _EditAccount = Nothing
            _PersID = -1
            FillList()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub InitList()
        Dim Col As QuavitoCcListColumn
        Col = New QuavitoCcListColumn
        With Col
            .ColumnName = "Dat"
            .Text = "Datum"
            .ColumnWidth = 100
            .ColumnDataType = quavitoCciListDataTypes.Date
            .DataFormat = "dd.MM.yyyy"
        End With
        lvwSel.Headers.Add(Col)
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
        lvwSel.Headers.Add(Col)
        Col = New QuavitoCcListColumn
        With Col
            .ColumnName = "Rest"
            .Text = "Rest"
            .ColumnWidth = 100
            .ColumnDataType = quavitoCciListDataTypes.Numeric
            .DataFormat = "#,##0.00"
            .HeaderAlignment = ContentAlignment.MiddleRight
            .RowAlignment = ContentAlignment.MiddleRight
        End With
        lvwSel.Headers.Add(Col)
        Col = New QuavitoCcListColumn
        With Col
            .ColumnName = "Sta"
            .Text = "Status"
            .ColumnWidth = 110
            .ColumnDataType = quavitoCciListDataTypes.Text
        End With
        lvwSel.Headers.Add(Col)
    End Sub

    Private Sub FillList()
        Try
            lvwSel.Rows.Clear()
            For Each Acc As TmxAccountItem In _Accounts
                Dim Row As QuavitoCcListRow = lvwSel.Rows.Add
                With Row
                    .Tag = Acc
                    .Add(Acc.AccountingDate)
                    .Add(Acc.TotalTurnover)
                    .Add(Acc.RemainingAmount)
                    If Acc.EditLock Then
                        .Add("gesperrt")
                    ElseIf Acc.IsClosed Then
                        .Add("abgeschlossen")
                    Else
                        .Add("offen")
                    End If
                End With
            Next
        Catch ex As Exception
        Finally
            lvwSel.Redraw()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the account of the row for editing and hands it on. A failed read shows nothing and
    ''' hands nothing on.
    ''' </summary>
    Private Sub EditAccount(ByVal Row As QuavitoCcListRow)
        If Row Is Nothing OrElse Not TypeOf Row.Tag Is TmxAccountItem Then Exit Sub
        Try
            If _GtwAcc.AccntGetItemForEdit2(DirectCast(Row.Tag, TmxAccountItem).ID) AndAlso _GtwAcc.HasResult _
               AndAlso TypeOf _GtwAcc.Result Is TmxAccountItemExt01 Then
                _EditAccount = DirectCast(_GtwAcc.Result, TmxAccountItemExt01)
                RaiseEvent QuavitoAccntToEdit(Me, New QuavitoGuiCommonEventArgsOld(CObj(_EditAccount)))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        EditAccount(e.Row)
    End Sub

    Private Sub lvwSel_QuavitoEnterPressed(ByVal Sender As Object, ByVal e As System.EventArgs) Handles lvwSel.QuavitoEnterPressed
        EditAccount(lvwSel.SelectedRow)
    End Sub

    Private Sub btnNew_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnNew.QuavitoCtrlEvent
        _EditAccount = Nothing
        RaiseEvent QuavitoAccntToEdit(Me, New QuavitoGuiCommonEventArgsOld(CObj(Nothing)))
    End Sub

End Class
