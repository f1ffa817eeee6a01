Imports Weltenor.Common.DataAcc

''' <summary>
''' Dialog for another cost of a shift (ucShtDta2, key A and the "sonst" rows): the fuel receipt
''' dialog frmTank without litres and kilometres. It books type 1600 with the VAT rate checked
''' (19 %, 7 % or 0 %), as ucTnkSonst books other costs.
''' </summary>
Public Class frmSonst
    Inherits frmTank

    Public Sub New()
        MyBase.New()
        Me.quavitoTitle.Text = "Sonstige Kosten erfassen"
        For Each Ctrl As Control In New Control() {Me.txtKm, Me.lblFhtLen, Me.txtLiter, Me.Label11, Me.Label2, Me.lblFuelPrice}
            Ctrl.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' The entry as a booking line (MyCloneStrB64), or an empty string without VAT data or when
    ''' the entry cannot be read.
    ''' </summary>
    Friend Shadows Function QuavitoGetData(ByVal VatItem As DataTransportClasses.Misc.QuavitoVatDataItem) As String
        If VatItem Is Nothing Then Return String.Empty
        Try
            Dim BkItm As New DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem
            With BkItm
                .fkDataTypeID = 1600
                Select Case True
                    Case Me.quavitoChkMwSt00.Checked : .VatIDX = 4
                    Case Me.quavitoChkMwSt07.Checked : .VatIDX = 2
                    Case Else : .VatIDX = 1
                End Select
                .VATRate = VatItem.VatRates(.VatIDX)
                .Amount = Me.txtPrice.Value
                .BasePrice = .Amount
                .Quantity = Decimal.One
                .QuantityUnit = "ohne"
                .Multiplier = Decimal.MinusOne
                .Labelling = If(String.IsNullOrEmpty(Me.txtBuch.Text), "Sonstige Kosten", Me.txtBuch.Text)
                Return .MyCloneStrB64
            End With
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>Shows a booking line; False when it cannot be read.</summary>
    Friend Shadows Function QuavitoSetData(ByVal DataString As String) As Boolean
        Try
            Dim BkItm As DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(DataString)
            Me.txtBuch.Text = BkItm.Labelling
            Me.txtPrice.Value = BkItm.Amount
            Select Case BkItm.VatIDX
                Case 0, 4 : Me.quavitoChkMwSt00.Checked = True
                Case 2 : Me.quavitoChkMwSt07.Checked = True
                Case Else : Me.quavitoChkMwSt19.Checked = True
            End Select
            Return True
        Catch ex As Exception
            Return False
        Finally
            Me.quavitoOK.Enabled = False
        End Try
    End Function

End Class
