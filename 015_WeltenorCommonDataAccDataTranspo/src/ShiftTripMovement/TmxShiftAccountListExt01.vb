' Adds further totals for shifts of the extended item type: distances, trip counts, turnover split
' by VAT rate, taxameter turnover, corrections, tips, and fuel, other-cost and payment bookings.
' RecalcShifts first runs the base recalculation, then resets and rebuilds these totals from each
' shift and its booking items. It finishes by deriving turnover per km. The read-only properties
' only return what that call left. GetAddBkData parses a prefixed line from each payment booking's
' additional data to decide how the payment is counted.
Imports System.ComponentModel
Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc

Namespace ShiftTripMovement
<Serializable()> _
Public Class TmxShiftAccountListExt01
    Inherits TmxShiftAccountList

    ''' <summary>
    ''' Each entry is converted to TmxShiftAccountItemExt01. If an entry of another type is reached
    ''' before the match, the conversion throws and the method returns Nothing. Otherwise it returns
    ''' the first entry with a matching IDint32, or Nothing.
    ''' </summary>
    Public Function FindByID(ByVal ID As Integer) As TmxShiftAccountItemExt01
        Try
            Dim tmpItm As TmxShiftAccountItemExt01 = Nothing
            For Each itmX In Me
                Dim itm As TmxShiftAccountItemExt01 = itmX
                If itm.IDint32 = ID Then
                    tmpItm = itm
                    Exit For
                End If
            Next
            Return tmpItm
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Totals rebuilt by RecalcShifts. All of them are zero before its first call.
    ''' </summary>
    Private _tmpKmGes As Decimal
    Private _tmpKmBes As Decimal
    Private _tmpAnzTouren As Decimal

    Private _tmpKmSchnUhr As Decimal
    Private _tmpKmSchnGes As Decimal

    Private _tmpUmsMwstOhne As Decimal
    Private _tmpUmsMwstVoll As Decimal
    Private _tmpUmsMwstErm As Decimal

    Private _tmpUmsTaxam As Decimal
    Private _tmpUmsKorrekt As Decimal
    Private _tmpBetrTank As Decimal
    Private _tmpBetrSonst As Decimal
    Private _tmpBetrVerr As Decimal
    Private _tmpBetrVerr2 As Decimal
    Private _tmpBetrTipDrv As Decimal
    Private _TmpBetrTipChf As Decimal
    Private _TmpBetrTipChfCash As Decimal

    Public ReadOnly Property TmxGetTotalKmGes() As Decimal
        Get
            Return _tmpKmGes
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalKmBes() As Decimal
        Get
            Return _tmpKmBes
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTripCount() As Decimal
        Get
            Return _tmpAnzTouren
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalKmRateTxm() As Decimal
        Get
            Return _tmpKmSchnUhr
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalKmRate() As Decimal
        Get
            Return _tmpKmSchnGes
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTaxameterTurnover() As Decimal
        Get
            Return _tmpUmsTaxam
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTurnOverNoVAT() As Decimal
        Get
            Return _tmpUmsMwstOhne
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTurnoverReducedVAT() As Decimal
        Get
            Return _tmpUmsMwstErm
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTurnoverFullVAT() As Decimal
        Get
            Return _tmpUmsMwstVoll
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalFuelCosts() As Decimal
        Get
            Return _tmpBetrTank
        End Get
    End Property
    Public ReadOnly Property TmxGetTotalMiscCosts() As Decimal
        Get
            Return _tmpBetrSonst
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalChequeAmount() As Decimal
        Get
            Return _tmpBetrVerr
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalChequeAmount2() As Decimal
        Get
            Return _tmpBetrVerr2
        End Get
    End Property


    Public ReadOnly Property TmxGetTotalTurnOverCorrect() As Decimal
        Get
            Return _tmpUmsKorrekt
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTipDriver() As Decimal
        Get
            Return _tmpBetrTipDrv
        End Get
    End Property
    Public ReadOnly Property TmxGetTotalTipChief() As Decimal
        Get
            Return _TmpBetrTipChf
        End Get
    End Property

    Public ReadOnly Property TmxGetTotalTipChiefCash() As Decimal
        Get
            Return _TmpBetrTipChfCash
        End Get
    End Property

    Public Overloads Sub RecalcShifts()
        ' The base call must come first: it recalculates every shift and sets TmxGetTotalTurnover,
        ' which the km rate at the end divides.
        MyBase.RecalcShifts()
        Me._tmpKmGes = 0
        Me._tmpKmBes = 0
        Me._tmpAnzTouren = 0

        Me._tmpKmSchnUhr = 0
        Me._tmpKmSchnGes = 0

        Me._tmpUmsMwstOhne = 0
        Me._tmpUmsMwstVoll = 0
        Me._tmpUmsMwstErm = 0

        Me._tmpUmsTaxam = 0
        Me._tmpUmsKorrekt = 0
        Me._tmpBetrSonst = 0
        Me._tmpBetrTank = 0
        Me._tmpBetrVerr = 0
        Me._tmpBetrVerr2 = 0
        Me._tmpBetrTipDrv = 0
        Me._TmpBetrTipChf = 0
        Me._TmpBetrTipChfCash = 0

        For Each shtx In Me
            ' Every entry must be of the extended type, otherwise this conversion throws out of
            ' the method.
            Dim sht As TmxShiftAccountItemExt01 = shtx
            Me._tmpKmGes += sht.ShiftKmTotal
            Me._tmpKmBes += sht.ShiftKmOccupied
            Me._tmpAnzTouren += sht.TaxamTripCount

            ' The item's indexed value and TurnoverCorr use the same index: 2 goes to the no-VAT
            ' total, 1 to reduced VAT and 0 to full VAT.
            Me._tmpUmsMwstOhne += sht(2) + sht.TurnoverCorr(2)
            Me._tmpUmsMwstErm += sht(1) + sht.TurnoverCorr(1)
            Me._tmpUmsMwstVoll += sht(0) + sht.TurnoverCorr(0)

            Me._tmpUmsTaxam += sht.TaxamTurnOver + sht.TaxamSurCharge
            Me._tmpUmsKorrekt += sht.GetTurnOverCorrSum
            Me._TmpBetrTipChf += sht.GetTips(TmxShiftTipModeEnm.TipOwnerTot)
            Me._TmpBetrTipChfCash += sht.GetTips(TmxShiftTipModeEnm.TipOwnerTotCash)
            Me._tmpBetrTipDrv += sht.GetTips(TmxShiftTipModeEnm.TipEmpl)
            For Each bi As TmxShiftAddBookItem In sht.BookItemCol
                ' Only bookings with IsStorno False and fkStornoID equal to -1 are counted.
                ' Because And is used, both conditions are always evaluated.
                If Not bi.IsStorno And bi.fkStornoID = -1 Then
                    Select Case bi.fkDataTypeID
                        Case 1200 To 1299 'Treibstoff
                            Me._tmpBetrTank += bi.GetValue
                        Case 1600 To 1699 'Sonst.Kosten
                            Me._tmpBetrSonst += bi.GetValue
                        Case 1300 To 1399 'Zahlungen
                            ' When the additional data parses, a payment counts only if ZahlartID
                            ' is above 0, and the second total leaves out the tip. For example, a
                            ' value of 50 with TipAmnt 5 adds 50 and 45. When the data does not
                            ' parse, the full value goes to the first total only.
                            Dim tmpSbi As TmxSpecialBookData = Me.GetAddBkData(bi.AddData)
                            If Not tmpSbi Is Nothing Then
                                'Bew.Verr.
                                If tmpSbi.ZahlartID > 0 Then
                                    Me._tmpBetrVerr = Me._tmpBetrVerr + bi.GetValue
                                    Me._tmpBetrVerr2 = Me._tmpBetrVerr2 + (bi.GetValue - tmpSbi.TipAmnt)
                                End If
                            Else
                                'Bew.Verr.
                                Me._tmpBetrVerr = Me._tmpBetrVerr + bi.GetValue
                            End If
                    End Select
                End If
            Next
        Next
        'KM-Schn.
        If Not Me._tmpKmGes = 0 Then
            ' Runs only when total km is non-zero, so otherwise both rates stay 0. Results are
            ' rounded to two places away from zero. For example, a turnover of 301 over 200 km is
            ' 1.505, which gives 1.51.
            Me._tmpKmSchnUhr = Math.Round(Me._tmpUmsTaxam / Me._tmpKmGes, 2, MidpointRounding.AwayFromZero)
            Me._tmpKmSchnGes = Math.Round(Me.TmxGetTotalTurnover / Me._tmpKmGes, 2, MidpointRounding.AwayFromZero)
        End If
    End Sub

    ''' <summary>
    ''' Reads every line and builds a TmxSpecialBookData from the last line whose trimmed start
    ''' matches TypePrefix case-insensitively. The untrimmed line is what gets passed on. If no line
    ''' matches, the result is Nothing. Nothing as input, or an exception from the constructor, also
    ''' gives Nothing.
    ''' </summary>
    Private Function GetAddBkData(ByVal Data As String) As TmxSpecialBookData
        Try
            Dim tempString As String = TmxSpecialBookData.TypePrefix
            Dim retSet As TmxSpecialBookData = Nothing
            Dim MyTmplReader As New IO.StringReader(Data)
            Dim tempInstitutDataItm As String = Nothing
            Do
                tempInstitutDataItm = MyTmplReader.ReadLine()
                If Not String.IsNullOrEmpty(tempInstitutDataItm) Then
                    If tempInstitutDataItm.Trim.ToLower.StartsWith(tempString.ToLower) Then
                        retSet = New TmxSpecialBookData(tempInstitutDataItm)
                    End If
                End If
            Loop While Not tempInstitutDataItm Is Nothing
            Return retSet
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
End Namespace
