Imports Weltenor.Common.DataAcc

''' <summary>
''' Dialog for the tip of a shift (ucShtDta2, Shift/Ctrl+T and the "tip" rows): the fuel receipt
''' dialog frmTank without litres and kilometres. As in ucTnkSonst, a driver's tip is booked
''' without VAT (type 1120), the owner's (chief's) tip with 7 % (1121) or 19 % (1122).
''' </summary>
Public Class frmTip
    Inherits frmTank

    Private _DvrIsChief As Boolean = False

    Public Sub New()
        MyBase.New()
        Me.quavitoTitle.Text = "Trinkgeld erfassen"
        For Each Ctrl As Control In New Control() {Me.txtKm, Me.lblFhtLen, Me.txtLiter, Me.Label11, Me.Label2, Me.lblFuelPrice}
            Ctrl.Visible = False
        Next
        QuavitoDvrIsChief = False
    End Sub

    ''' <summary>
    ''' True when the driver is the owner: then 7 % and 19 % can be chosen; a driver's tip has 0 %.
    ''' </summary>
    Friend Property QuavitoDvrIsChief() As Boolean
        Get
            Return _DvrIsChief
        End Get
        Set(ByVal value As Boolean)
            _DvrIsChief = value
            Me.quavitoChkMwSt00.Enabled = Not value
            Me.quavitoChkMwSt07.Enabled = value
            Me.quavitoChkMwSt19.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' The tip as a booking line (MyCloneStrB64), or an empty string without VAT data or when the
    ''' entry cannot be read.
    ''' </summary>
    Friend Shadows Function QuavitoGetData(ByVal VatItem As DataTransportClasses.Misc.QuavitoVatDataItem) As String
        If VatItem Is Nothing Then Return String.Empty
        Try
            Dim BkItm As New DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem
            With BkItm
                Select Case True
                    Case Not _DvrIsChief, Me.quavitoChkMwSt00.Checked
                        .fkDataTypeID = 1120
                        .VatIDX = 4
                    Case Me.quavitoChkMwSt07.Checked
                        .fkDataTypeID = 1121
                        .VatIDX = 2
                    Case Else
                        .fkDataTypeID = 1122
                        .VatIDX = 1
                End Select
                .VATRate = VatItem.VatRates(.VatIDX)
                .Amount = Me.txtPrice.Value
                .BasePrice = .Amount
                .Quantity = Decimal.One
                .QuantityUnit = "ohne"
                .Multiplier = Decimal.One
                .Labelling = If(String.IsNullOrEmpty(Me.txtBuch.Text), "Trinkgeld", Me.txtBuch.Text)
                Return .MyCloneStrB64
            End With
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>Shows a tip booking line; False when it cannot be read.</summary>
    Friend Shadows Function QuavitoSetData(ByVal DataString As String) As Boolean
        Try
            Dim BkItm As DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(DataString)
            Me.txtBuch.Text = BkItm.Labelling
            Me.txtPrice.Value = BkItm.Amount
            Select Case BkItm.fkDataTypeID
                Case 1121 : Me.quavitoChkMwSt07.Checked = True
                Case 1122 : Me.quavitoChkMwSt19.Checked = True
                Case Else : Me.quavitoChkMwSt00.Checked = True
            End Select
            Return True
        Catch ex As Exception
            Return False
        Finally
            Me.quavitoOK.Enabled = False
        End Try
    End Function

End Class
