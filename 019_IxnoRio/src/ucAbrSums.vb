Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

''' <summary>
''' Summary page of the driver account (ucFhrAbr, step 6): shows the sums of the chosen shifts, the
''' amount still open from the former account and what is to be paid; takes the amount given and
''' saves the account through the gateway.
''' </summary>
Public Class ucAbrSums

    Private _GtwAcc As QuavitoGateWayAccess
    ''' <summary>The account being edited; Nothing until TmxSetData, a new item for a new account.</summary>
    Private _Account As TmxAccountItemExt01
    Private _Shifts As New TmxShiftAccountListExt01
    Private _OpenOld As Decimal = 0D
    Private _PersID As Integer = -1

    ''' <summary>Raised after the account was written; EventData is the saved account.</summary>
    Public Event TmxAccSaveSussessful As TmxGuiCommonEventHandlerOld

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend WriteOnly Property TmxOpenOld() As Decimal
        Set(ByVal value As Decimal)
            _OpenOld = value
            ShowSums()
        End Set
    End Property

    Friend WriteOnly Property TmxPersID() As Integer
        Set(ByVal value As Integer)
            _PersID = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the account to edit (Nothing starts a new one) and the shifts chosen for it.
    ''' </summary>
    Friend Function TmxSetData(ByVal GtwAcc As QuavitoGateWayAccess, ByVal Account As TmxAccountItemExt01, ByVal Shifts As TmxShiftAccountListExt01) As Boolean
        Try
            _GtwAcc = GtwAcc
            _Account = Account
            _Shifts = Shifts
            If _Shifts Is Nothing Then _Shifts = New TmxShiftAccountListExt01
            _Shifts.RecalcShifts()
            If _Account Is Nothing Then
                txtGiven.Text = String.Empty
                txtBem.Text = String.Empty
            Else
                txtGiven.Text = _Account.GivenAmount.ToString("0.00")
                txtBem.Text = _Account.Comment
            End If
            ShowSums()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function TmxCtrlReset() As Boolean
        Try
            _Account = Nothing
            _Shifts = New TmxShiftAccountListExt01
            _OpenOld = 0D
            _PersID = -1
            txtGiven.Text = String.Empty
            txtBem.Text = String.Empty
            ShowSums()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private ReadOnly Property AmountToPay() As Decimal
        Get
            Return _Shifts.TmxGetTotalSum + _OpenOld
        End Get
    End Property

    ''' <summary>The amount given; an empty or unreadable entry counts as 0.</summary>
    Private ReadOnly Property AmountGiven() As Decimal
        Get
            Dim Val As Decimal = 0D
            If Not Decimal.TryParse(txtGiven.Text, Val) Then Val = 0D
            Return Val
        End Get
    End Property

    Private Sub ShowSums()
        lblUms.Text = _Shifts.TmxGetTotalTurnover.ToString("#,##0.00")
        lblKosten.Text = _Shifts.TmxGetCosts.ToString("#,##0.00")
        lblZahlg.Text = _Shifts.TmxGetPayment.ToString("#,##0.00")
        lblProv.Text = _Shifts.TmxGetCompensation.ToString("#,##0.00")
        lblSumme.Text = _Shifts.TmxGetTotalSum.ToString("#,##0.00")
        lblOpenOld.Text = _OpenOld.ToString("#,##0.00")
        lblTotal.Text = AmountToPay.ToString("#,##0.00")
        lblRest.Text = (AmountToPay - AmountGiven).ToString("#,##0.00")
    End Sub

    Private Sub txtGiven_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGiven.TextChanged
        lblRest.Text = (AmountToPay - AmountGiven).ToString("#,##0.00")
    End Sub

    ''' <summary>
    ''' Fills the account from the shown sums and writes it. A locked account, an account without
    ''' shifts or a failed write saves nothing.
    ''' </summary>
    Private Sub btnSave_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnSave.QuavitoCtrlEvent
        If _GtwAcc Is Nothing Then Exit Sub
        If _Shifts.Count = 0 Then
            MsgBox("Es sind keine Schichten zur Abrechnung gewählt.", MsgBoxStyle.Exclamation, "Abrechnung speichern")
            Exit Sub
        End If
        Dim Acc As TmxAccountItemExt01 = _Account
        If Acc Is Nothing Then
            Acc = New TmxAccountItemExt01
            Acc.AccountingDate = Now
        ElseIf Acc.EditLock Then
            MsgBox("Die Abrechnung ist gesperrt und kann nicht gespeichert werden.", MsgBoxStyle.Exclamation, "Abrechnung speichern")
            Exit Sub
        End If
        With Acc
            If _PersID > 0 Then .fkPersID = _PersID
            .TotalTurnover = _Shifts.TmxGetTotalTurnover
            .Costs = _Shifts.TmxGetCosts
            .Payment = _Shifts.TmxGetPayment
            .Compensation = _Shifts.TmxGetCompensation
            .OpenOld = _OpenOld
            .TotalAmount = AmountToPay
            .GivenAmount = AmountGiven
            .RemainingAmount = AmountToPay - AmountGiven
            .Comment = txtBem.Text
            .Shifts = _Shifts
        End With
        If _GtwAcc.AccntWrite2(Acc) Then
            _Account = Acc
            RaiseEvent TmxAccSaveSussessful(Me, New QuavitoGuiCommonEventArgsOld(CObj(Acc)))
        Else
            MsgBox("Die Abrechnung konnte nicht gespeichert werden.", MsgBoxStyle.Exclamation, "Abrechnung speichern")
        End If
    End Sub

End Class
