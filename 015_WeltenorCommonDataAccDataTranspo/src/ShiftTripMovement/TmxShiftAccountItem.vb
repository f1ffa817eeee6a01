' Holds one shift's accounting record for a vehicle and a person: seven turnover slots with
' matching correction slots, kilometre and trip figures, revision metadata, and the shift's
' additional book items. RecalcShift walks the live book items and rebuilds the correction slots
' and the cost, payment, compensation and total fields. The GetCompensation, GetPayment, GetCosts
' and GetTotalSum getters only return what the last RecalcShift stored, so it must run again after
' the book items or turnovers change. GetTips and HasTip filter the same items by a tip mode,
' taking amounts either from dedicated tip types or from data lines parsed out of AddData.
' Instances are copied and moved by binary serialization, as a deep clone or as a Base64 string
' read back through Deserial, and they sort by StartDate.
#Region "Imports"

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftAddBK

#End Region ' Imports

Namespace ShiftTripMovement

#Region "Class TmxShiftAccountItem"

    ''' <summary>
    ''' Serializable is needed because MyClone, MyCloneStrB64 and Deserial push the whole object
    ''' graph through BinaryFormatter; every type held in a field must be serializable as well, or
    ''' those methods return Nothing or an empty string.
    ''' </summary>
    <Serializable> _
    <TmxHandleTlv(203520, ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes.StructuredData)> _
<TmxCodeInfo("Jan Beispiel", "2010-10-23", "0.2.0", LastChangeDesc:="")> _
    Public Class TmxShiftAccountItem
        Implements IComparable(Of TmxShiftAccountItem)

        ''' <summary>
        ''' Lock object used only by MyClone and MyCloneStrB64, so two serializations of the same
        ''' instance don't run at once; property setters and RecalcShift don't take it, so it does
        ''' not guard changes made while a clone is running.
        ''' </summary>
        Private _thrdObj As New Object
        Private _ID As Integer = 0
        Private _fkTaxiID As Integer = 0
        Private _fkPersID As Integer = 0

        Private _fkAbrID As Integer = 0	' Abrechnungszähler
        ''' <summary>
        ''' A new item starts at its construction time and ends at the global end-of-time value, so
        ''' an item whose dates are never set sorts by its creation moment in CompareTo.
        ''' </summary>
        Private _StartDate As DateTime = DateTime.Now
        Private _EndDate As DateTime = TmxGlobalConsts.TmxEndOfTime
        Private _EditLock As Boolean = False
        Private _fzgKennz As String = ""
        Private _PerName As String = ""

        Private _KmTotal As Decimal = 0
        Private _KmBes As Decimal = 0
        Private _UmsZuschl As Decimal = 0
        Private _UmsTot As Decimal = 0

        Private _TripCount As Integer = 0

        ''' <summary>
        ''' Seven base turnover slots, indexes 0 through 6, written through the default Turnover
        ''' property; RecalcShift reads them but never writes them.
        ''' </summary>
        Private _Ums(6) As Decimal
        ''' <summary>
        ''' Seven correction slots parallel to _Ums; RecalcShift zeroes and rebuilds them from the
        ''' book items, so values written through TurnoverCorr last only until the next RecalcShift.
        ''' </summary>
        Private _UmsCorr(6) As Decimal
        ''' <summary>
        ''' _TmpCosts through _TmpComp2 hold RecalcShift results and stay 0 until it has run; the
        ''' Get functions for costs, payment, compensation and totals just return them.
        ''' </summary>
        Private _TmpCosts As Decimal
        Private _tmpPaym As Decimal
        Private _TmpSumm As Decimal
        Private _TmpSumm2 As Decimal
        Private _TmpComp As Decimal
        Private _TmpComp2 As Decimal
        Private _Given As Decimal
        ''' <summary>
        ''' Starts in single-shift mode with no parent ID; the BookItemCol setter is where a parent
        ''' ID is stamped onto the collection.
        ''' </summary>
        Private _BookItemColl As New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift)

        'Begin Revision Info
        Private _IntRowState As Integer = 0
        Private _IntRowUser As Integer = 0
        Private _StrRowUserName As String = ""
        Private _StrRowComp As String = ""
        Private _StrRowProg As String = ""
        Private _DteRowTime As DateTime = TmxGlobalConsts.TmxBeginOfTime
        Private _DteDataTime As DateTime = TmxGlobalConsts.TmxBeginOfTime
        Private _strRowHash As String = ""

        ''' <summary>
        ''' Stays Nothing until a value is assigned, because the TaxamTotalKM setter ignores
        ''' Nothing; callers reading TaxamTotalKM must handle a Nothing result.
        ''' </summary>
        Private _KmTotClass As TmxShiftDiffMoneyItem

        'End Revision Info

        Public Property IDint32() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal Value As Integer)
                _ID = Value
            End Set
        End Property

        Public Property fkTaxiID() As Integer
            Get
                Return _fkTaxiID
            End Get

            Set(ByVal Value As Integer)
                _fkTaxiID = Value
            End Set
        End Property

        Public Property fkPersID() As Integer
            Get
                Return _fkPersID
            End Get

            Set(ByVal Value As Integer)
                _fkPersID = Value
            End Set
        End Property

        Public Property StartDate() As DateTime
            Get
                Return _StartDate
            End Get

            Set(ByVal Value As DateTime)
                _StartDate = Value
            End Set
        End Property

        Public Property EndDate() As DateTime
            Get
                Return _EndDate
            End Get

            Set(ByVal Value As DateTime)
                _EndDate = Value
            End Set
        End Property

        Public Property EditLock() As Boolean
            Get
                Return _EditLock
            End Get

            Set(ByVal Value As Boolean)
                _EditLock = Value
            End Set
        End Property

        Public Property VehicleStringID() As String
            Get
                Return _fzgKennz
            End Get

            Set(ByVal Value As String)
                ' Concatenating with an empty string turns Nothing into an empty string without
                ' trimming, unlike PersonalStringID, which also trims.
                _fzgKennz = "" & Value
            End Set
        End Property

        Public Property PersonalStringID() As String
            Get
                Return _PerName
            End Get

            Set(ByVal Value As String)
                _PerName = ("" & Value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; neither the turnover sums nor RecalcShift read this value.
        ''' </summary>
        Public Property TaxamTurnOver() As Decimal
            Get
                Return _UmsTot
            End Get

            Set(ByVal Value As Decimal)
                _UmsTot = Value
            End Set
        End Property

        Public Property TaxamSurCharge() As Decimal
            Get
                Return _UmsZuschl
            End Get

            Set(ByVal Value As Decimal)
                _UmsZuschl = Value
            End Set
        End Property

        Public Property ShiftKmTotal() As Decimal
            Get
                Return _KmTotal
            End Get

            Set(ByVal Value As Decimal)
                _KmTotal = Value
            End Set
        End Property

        Public Property ShiftKmOccupied() As Decimal
            Get
                Return _KmBes
            End Get

            Set(ByVal Value As Decimal)
                _KmBes = Value
            End Set
        End Property

        Public Property TaxamTotalKM() As TmxShiftDiffMoneyItem
            Get
                Return _KmTotClass
            End Get

            Set(ByVal Value As TmxShiftDiffMoneyItem)
                ' Assigning Nothing is ignored and the previous object is kept, so this property
                ' cannot be cleared once it is set.
                If Value IsNot Nothing Then
                    _KmTotClass = Value
                End If
            End Set
        End Property


        Public Property TaxamTripCount() As Integer
            Get
                Return _TripCount
            End Get

            Set(ByVal Value As Integer)
                _TripCount = Value
                ' Negative counts are clamped, e.g. -3 is stored as 0.
                If _TripCount < 0 Then
                    _TripCount = 0
                End If
            End Set
        End Property

        Default Public Property Turnover(ByVal VatIdx As Integer) As Decimal
            Get
                ' Default property, so item(3) reads slot 3. Out-of-range indexes are clamped
                ' rather than rejected: -1 reads slot 0 and 9 reads slot 6, so a wrong index
                ' quietly hits an edge slot.
                Select Case VatIdx
                    Case Is < 0
                        Return _Ums(0)
                    Case Is > 6
                        Return _Ums(6)
                    Case Else
                        Return _Ums(VatIdx)
                End Select
            End Get

            Set(ByVal value As Decimal)
                ' The setter clamps the same way, so writing index 9 overwrites slot 6.
                Select Case VatIdx
                    Case Is < 0
                        _Ums(0) = value
                    Case Is > 6
                        _Ums(6) = value
                    Case Else
                        _Ums(VatIdx) = value
                End Select
            End Set
        End Property


        Public Property TurnoverCorr(ByVal VatIdx As Integer) As Decimal
            Get
                ' Same clamping as Turnover; writes made here are replaced when RecalcShift
                ' rebuilds the corrections.
                Select Case VatIdx
                    Case Is < 0
                        Return _UmsCorr(0)
                    Case Is > 6
                        Return _UmsCorr(6)
                    Case Else
                        Return _UmsCorr(VatIdx)
                End Select
            End Get

            Set(ByVal value As Decimal)
                Select Case VatIdx
                    Case Is < 0
                        _UmsCorr(0) = value
                    Case Is > 6
                        _UmsCorr(6) = value
                    Case Else
                        _UmsCorr(VatIdx) = value
                End Select
            End Set
        End Property

        Public Property AmountGiven() As Decimal
            Get
                Return _Given
            End Get

            Set(ByVal Value As Decimal)
                _Given = Value
            End Set
        End Property

        ''' <summary>
        ''' Sums only the base slots; GetTotalTurnover also adds the corrections. Any exception
        ''' yields 0.
        ''' </summary>
        Public Function GetTurnOverSum() As Decimal
            Try
                Dim TmpSumm As Decimal = 0
                For idx As Integer = 0 To 6
                    TmpSumm += _Ums(idx)
                Next
                Return TmpSumm
            Catch ex As Exception
                Return 0
            End Try
        End Function


        Public Function GetTurnOverCorrSum() As Decimal
            Try
                Dim TmpSumm As Decimal = 0
                For idx As Integer = 0 To 6
                    TmpSumm += _UmsCorr(idx)
                Next
                Return TmpSumm
            Catch ex As Exception
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' Gross sum of base plus correction over all slots, e.g. _Ums(1)=100 and _UmsCorr(1)=-10
        ''' with every other slot 0 gives 90.
        ''' </summary>
        Public Function GetTotalTurnover() As Decimal
            Try
                Dim TmpSumm As Decimal = 0
                For idx As Integer = 0 To 6
                    TmpSumm += (_Ums(idx) + _UmsCorr(idx))
                Next
                Return TmpSumm
            Catch ex As Exception
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' Converts each slot's gross value (base plus correction) to net, using VatItem(idx) as a
        ''' percentage rate. Each slot is rounded before summing, so the total can differ by cents
        ''' from converting the gross sum once. A Nothing VatItem or any other failure returns 0.
        ''' </summary>
        Public Function GetTotalTurnoverNetto(ByVal VatItem As TmxVatDataItem) As Decimal
            Dim tmpsumm As Decimal = 0
            Dim TmpTot As Decimal = 0
            Try
                For idx As Integer = 0 To 6
                    TmpTot = 0
                    TmpTot = _Ums(idx) + _UmsCorr(idx)
                    ' Example: gross 119 at rate 19 gives 119*100/119 = 100.00. Math.Round on
                    ' Decimal uses banker's rounding, so 10.005 becomes 10.00 and 10.015 becomes
                    ' 10.02.
                    TmpTot = Math.Round(TmpTot * 100 / (100 + VatItem(idx)), 2)
                    tmpsumm += TmpTot
                Next
                Return tmpsumm
            Catch ex As Exception
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' Returns the value stored by the last RecalcShift, which is 0 before the first call; the
        ''' same holds for the payment, cost and total getters below.
        ''' </summary>
        Public Function GetCompensation() As Decimal
            Return _TmpComp
        End Function

        Public Function GetCompensation2() As Decimal
            Return _TmpComp2
        End Function


        Public Function GetPayment() As Decimal
            Return _tmpPaym
        End Function

        Public Function GetCosts() As Decimal
            Return _TmpCosts
        End Function

        ''' <summary>
        ''' The shift total from RecalcShift: all slots with their corrections, plus tips, payments,
        ''' costs and the full compensation.
        ''' </summary>
        Public Function GetTotalSum() As Decimal
            Return _TmpSumm
        End Function

        ''' <summary>
        ''' Built like _TmpSumm, but it uses the compensation minus parsed tip amounts and the tip
        ''' figure that GetTips returns for TipOwnerTotCash.
        ''' </summary>
        Public Function GetTotalSum2() As Decimal
            Return _TmpSumm2
        End Function

        ''' <summary>
        ''' Adds up the tip amounts of the shift's book items for one tip mode. Items that are
        ''' stornoed, or that point to a storno through an fkStornoID other than -1, are skipped. An
        ''' item of one of the mode's tip types counts with GetValue. Any other item counts only if
        ''' its AddData parses into a TmxSpecialBookData whose TipAmnt is non-zero and passes the
        ''' mode's extra filters. A mode with no Case below leaves the sum at 0, and any exception
        ''' makes the result 0.
        ''' </summary>
        Public Function GetTips(ByVal CalcMode As TmxShiftTipModeEnm) As Decimal
            Try
                Dim TmpSumm As Decimal = 0
                Select Case CalcMode

                    ' All six tip types count directly, and every parsed non-zero TipAmnt counts
                    ' whatever its TipGkto or VAT index.
                    Case TmxShiftTipModeEnm.TipOwnerTot

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl

                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    ' A fresh TmxSpecialBookData is filled from the whole AddData
                                    ' text; when FromDataLine reports failure the item adds
                                    ' nothing.
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If tmpData.TipAmnt <> 0 Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    ' Only the two ToHand types count directly, and parsed tips count only when
                    ' TipGkto does not end with "$", which is the opposite of the test in the VAT
                    ' modes below.
                    Case TmxShiftTipModeEnm.TipOwnerOnlyCash

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else

                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            ' VB's And does not short-circuit, so TipGkto.EndsWith
                                            ' runs even when TipAmnt is 0; an exception there ends
                                            ' the whole method with 0.
                                            If tmpData.TipAmnt <> 0 And Not tmpData.TipGkto.EndsWith("$") Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    ' Reduced-VAT mode: the two reduced tip types count directly, and parsed tips
                    ' count when TipGkto ends with "$" and the item's VatIDX is 1.
                    Case TmxShiftTipModeEnm.TipOwnerVatReduced

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And CurBui.VatIDX = 1 Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    ' Mirrors the reduced mode, with the normal tip types and VatIDX 2.
                    Case TmxShiftTipModeEnm.TipOwnerVatNormal

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And CurBui.VatIDX = 2 Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    ' Union of the reduced and normal modes: both direct type pairs count, and so
                    ' does any parsed "$" tip with no VatIDX check; the ToHand types are left out.
                    Case TmxShiftTipModeEnm.TipOwnerVatTot

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If tmpData.TipAmnt <> 0 And tmpData.TipGkto.EndsWith("$") Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    ' Adds a ZahlartID = 0 requirement, but only for parsed tips; the direct
                    ' reduced tip types still count whatever their payment.
                    Case TmxShiftTipModeEnm.TipOwnerVatReducedCash

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And CurBui.VatIDX = 1 And tmpData.ZahlartID = 0 Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    ' Cash variant of the normal mode: parsed "$" tips on VatIDX 2 must also have
                    ' ZahlartID 0.
                    Case TmxShiftTipModeEnm.TipOwnerVatNormalCash

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And CurBui.VatIDX = 2 And tmpData.ZahlartID = 0 Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    ' Cash variant of TipOwnerVatTot: both direct type pairs count, and parsed "$"
                    ' tips need ZahlartID 0.
                    Case TmxShiftTipModeEnm.TipOwnerVatTotCash

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then
                                If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Then
                                    TmpSumm += CurBui.GetValue

                                Else
                                    If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                        Dim tmpData As New TmxSpecialBookData
                                        If tmpData.FromDataLine(CurBui.AddData) Then
                                            If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And tmpData.ZahlartID = 0 Then
                                                TmpSumm += tmpData.TipAmnt
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                End Select
                Return TmpSumm
            Catch ex As Exception
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' Reports whether the book items hold any tip for the mode, using the same type lists and
        ''' AddData tests as GetTips but returning True at the first match. Unlike GetTips it does
        ''' not skip stornoed items, so a cancelled tip still yields True. Only five modes have a
        ''' Case, so the three cash-restricted VAT modes give False.
        ''' </summary>
        Public Function HasTip(ByVal TipMode As TmxShiftTipModeEnm) As Boolean
            Try
                ' Assigning to the function name sets the value returned when a loop finishes
                ' without a match.
                HasTip = False
                Select Case TipMode

                    Case TmxShiftTipModeEnm.TipOwnerTot

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl

                            If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb) Then
                                Return True
                            Else
                                If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                    Dim tmpData As New TmxSpecialBookData
                                    If tmpData.FromDataLine(CurBui.AddData) Then
                                        ' Any TipAmnt other than 0 counts here, including negative
                                        ' ones such as -2.50.
                                        If tmpData.TipAmnt <> 0 Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Case TmxShiftTipModeEnm.TipOwnerOnlyCash

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb) Then
                                Return True

                            Else

                                If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                    Dim tmpData As New TmxSpecialBookData
                                    If tmpData.FromDataLine(CurBui.AddData) Then
                                        If tmpData.TipAmnt <> 0 And Not tmpData.TipGkto.EndsWith("$") Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Case TmxShiftTipModeEnm.TipOwnerVatReduced

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Then
                                Return True

                            Else
                                If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                    Dim tmpData As New TmxSpecialBookData
                                    If tmpData.FromDataLine(CurBui.AddData) Then
                                        If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And CurBui.VatIDX = 1 Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Case TmxShiftTipModeEnm.TipOwnerVatNormal

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Then
                                Return True

                            Else
                                If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                    Dim tmpData As New TmxSpecialBookData
                                    If tmpData.FromDataLine(CurBui.AddData) Then
                                        If (tmpData.TipAmnt <> 0) And tmpData.TipGkto.EndsWith("$") And CurBui.VatIDX = 2 Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Case TmxShiftTipModeEnm.TipOwnerVatTot

                        For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                            If (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb) Or (CurBui.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb) Then
                                Return True

                            Else
                                If Not String.IsNullOrEmpty(CurBui.AddData) Then
                                    Dim tmpData As New TmxSpecialBookData
                                    If tmpData.FromDataLine(CurBui.AddData) Then
                                        If tmpData.TipAmnt <> 0 And tmpData.TipGkto.EndsWith("$") Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next

                End Select

            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Rebuilds the correction slots and the cost, payment, compensation and total fields from
        ''' the book items. Everything is reset first, so repeated calls give the same result
        ''' instead of accumulating. There is no Try, so an exception from a book item reaches the
        ''' caller and leaves the fields partly rebuilt.
        ''' </summary>
        Public Sub RecalcShift()
            For li As Integer = _UmsCorr.GetLowerBound(0) To _UmsCorr.GetUpperBound(0)
                _UmsCorr(li) = 0
            Next

            _TmpCosts = 0
            _tmpPaym = 0
            _TmpSumm = 0
            _TmpSumm2 = 0
            _TmpComp = 0
            _TmpComp2 = 0
            Dim errString As String = String.Empty

            For Each CurBui As TmxShiftAddBookItem In _BookItemColl
                errString &= CurBui.IDint32.ToString & "; " & CurBui.Labelling & " -> " & CurBui.IsStorno.ToString & " -> " & CurBui.fkStornoID.ToString & " -> " & CurBui.GetValue.ToString & " -> " & CurBui.RelationID & vbNewLine

                ' Only live items count: those not stornoed and not linked to a storno through
                ' fkStornoID.
                If (Not CurBui.IsStorno) And (CurBui.fkStornoID = -1) Then

                    ' Select Case takes the first Case that matches, so a named type listed above
                    ' wins over the numeric ranges below if its value falls inside one of them.
                    Select Case CurBui.fkDataTypeID
                        Case TmxBkMoneyTyp.Sales, TmxBkMoneyTyp.TakeOutFl
                            ' Sales and TakeOutFl go to slot 1, SalesLargeTr to 2,
                            ' SalesDirectDebit to 3, the CC types to 4, SalesCheque to 5 and
                            ' SalesVoucher to 6; nothing here writes slot 0.
                            _UmsCorr(1) += CurBui.GetValue
                        Case TmxBkMoneyTyp.SalesLargeTr
                            _UmsCorr(2) += CurBui.GetValue
                        Case TmxBkMoneyTyp.TakeOutFlLargeTr
                            ' The slot comes from the item's own VatIDX without clamping, so a
                            ' VatIDX outside 0 to 6 raises IndexOutOfRangeException out of
                            ' RecalcShift.
                            _UmsCorr(CurBui.VatIDX) += CurBui.GetValue
                        Case TmxBkMoneyTyp.SalesDirectDebit
                            _UmsCorr(3) += CurBui.GetValue
                        Case TmxBkMoneyTyp.SalesCC, TmxBkMoneyTyp.TakeOutFlCC
                            _UmsCorr(4) += CurBui.GetValue
                        Case TmxBkMoneyTyp.SalesCheque
                            _UmsCorr(5) += CurBui.GetValue
                        Case TmxBkMoneyTyp.SalesVoucher
                            _UmsCorr(6) += CurBui.GetValue

                        ' Type IDs 1200 to 1299 and 1600 to 1699 add to the costs.
                        Case 1200 To 1299, 1600 To 1699
                            _TmpCosts += CurBui.GetValue

                        ' For type IDs 1300 to 1399 the special line in AddData decides. With no
                        ' parsable line, the full value goes into both compensations. With a line
                        ' whose ZahlartID is above 0, _TmpComp gets the full value and _TmpComp2
                        ' the value minus TipAmnt, e.g. value 20 and tip 3 give 20 and 17. With
                        ' ZahlartID 0 or below, nothing is added.
                        Case 1300 To 1399
                            Dim tmpData As TmxSpecialBookData = GetAddBkData(CurBui.AddData)
                            If tmpData IsNot Nothing Then
                                If tmpData.ZahlartID > 0 Then
                                    _TmpComp += CurBui.GetValue
                                    _TmpComp2 += CurBui.GetValue - tmpData.TipAmnt
                                End If
                            Else
                                _TmpComp += CurBui.GetValue
                                _TmpComp2 += CurBui.GetValue
                            End If

                        ' Type IDs 1500 to 1599 add to the payments.
                        Case 1500 To 1599
                            _tmpPaym += CurBui.GetValue

                    End Select
                End If
            Next

            ' Both totals start from base plus correction in every slot, e.g. slots summing to 250
            ' give 250 in each.
            For idx As Integer = _UmsCorr.GetLowerBound(0) To _UmsCorr.GetUpperBound(0)
                _TmpSumm += _Ums(idx) + _UmsCorr(idx)
                _TmpSumm2 += _Ums(idx) + _UmsCorr(idx)
            Next
            ' The two totals differ only in the tip mode passed to GetTips and in which
            ' compensation figure is added next.
            _TmpSumm += GetTips(TmxShiftTipModeEnm.TipOwnerTot)
            _TmpSumm2 += GetTips(TmxShiftTipModeEnm.TipOwnerTotCash)
            ' Example: turnover 250, tips 5, payments 30, costs 40 and _TmpComp 20 give _TmpSumm =
            ' 250+5+30+40+20 = 345.
            _TmpSumm += _tmpPaym + _TmpCosts + _TmpComp
            _TmpSumm2 += _tmpPaym + _TmpCosts + _TmpComp2
        End Sub

        ''' <summary>
        ''' Scans AddData line by line and builds a TmxSpecialBookData from the last line that
        ''' starts with TmxSpecialBookData.TypePrefix, compared after trimming and without regard to
        ''' case. It returns Nothing when no line matches. A Nothing Data makes StringReader throw,
        ''' which the Catch turns into Nothing, so RecalcShift then treats the item as having no
        ''' special line.
        ''' </summary>
        Private Function GetAddBkData(ByVal Data As String) As TmxSpecialBookData
            Try
                Dim MyPrefix As String = TmxSpecialBookData.TypePrefix
                Dim tmpData As TmxSpecialBookData = Nothing
                Dim stringReader As New System.IO.StringReader(Data)
                Dim line As String = Nothing
                Do
                    line = stringReader.ReadLine
                    ' Empty lines are skipped but don't end the scan; only the Nothing that
                    ' ReadLine returns at the end of the text does.
                    If Not String.IsNullOrEmpty(line) Then
                        If line.Trim.ToLower.StartsWith(MyPrefix.ToLower) Then
                            tmpData = New TmxSpecialBookData(line)
                        End If
                    End If
                Loop While (Not line Is Nothing)
                Return tmpData
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        Public Property BookItemCol() As TmxShiftAddBookItemCol
            Get
                Return _BookItemColl
            End Get

            Set(ByVal Value As TmxShiftAddBookItemCol)
                ' Nothing is replaced by an empty single-shift collection bound to this item's ID,
                ' so the getter does not return Nothing after an assignment.
                If Value Is Nothing Then
                    _BookItemColl = New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift, _ID)
                    Exit Property
                End If

                ' A collection in another mode, or one already bound to a different positive
                ' ParentID, is dropped without error and an empty collection takes its place. With
                ' _ID 7, for example, a collection with ParentID 9 is dropped, while ParentID 0 or
                ' 7 is accepted.
                If (Value.CollectionMode <> TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift) _
                Or ((Value.ParentID > 0) And (Value.ParentID <> _ID)) Then
                    _BookItemColl = New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift, _ID)
                    Exit Property

                End If

                _BookItemColl = Value
                ' The parent ID is stamped only here, so changing IDint32 later does not update
                ' the collection's ParentID.
                _BookItemColl.ParentID = _ID

            End Set
        End Property
        'Für Datenbank Revision ()
#Region "Revision Informations"
        Public Property RowState() As Integer
            Get
                Return _IntRowState
            End Get

            Set(ByVal Value As Integer)
                _IntRowState = Value
            End Set
        End Property

        Public Property RowUser() As Integer
            Get
                Return _IntRowUser
            End Get

            Set(ByVal Value As Integer)
                _IntRowUser = Value
            End Set
        End Property

        Public Property RowUserName() As String
            Get
                Return _StrRowUserName
            End Get

            Set(ByVal Value As String)
                ' Only the user name is trimmed; RowComp, RowProg and RowHash just turn Nothing
                ' into an empty string.
                _StrRowUserName = ("" & Value).Trim
            End Set
        End Property

        Public Property RowComp() As String
            Get
                Return _StrRowComp
            End Get

            Set(ByVal Value As String)
                _StrRowComp = "" & Value
            End Set
        End Property

        Public Property RowProg() As String
            Get
                Return _StrRowProg
            End Get

            Set(ByVal Value As String)
                _StrRowProg = "" & Value
            End Set
        End Property

        Public Property RowTime() As DateTime
            Get
                Return _DteRowTime
            End Get

            Set(ByVal Value As DateTime)
                _DteRowTime = Value
            End Set
        End Property

        Public Property RowHash() As String
            Get
                Return _strRowHash
            End Get

            Set(ByVal Value As String)
                _strRowHash = "" & Value
            End Set
        End Property

        Public Property DataTime() As DateTime
            Get
                Return _DteDataTime
            End Get

            Set(ByVal Value As DateTime)
                ' Stores the result of TmxGlobalConsts.DateConditioning rather than the raw value
                ' passed in.
                _DteDataTime = TmxGlobalConsts.DateConditioning(Value)
            End Set
        End Property

#End Region 'Revision Informations

#Region "Clone & Serialize"

        ''' <summary>
        ''' Erstellt einen identischen Kopie 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MyClone() As TmxShiftAccountItem
            ' The round trip through BinaryFormatter gives a deep copy, so the book item
            ' collection and the TaxamTotalKM object are duplicated rather than shared. Any
            ' serialization failure returns Nothing.
            SyncLock _thrdObj
                Dim ReturnValue As TmxShiftAccountItem
                Try
                    'Binary erstellen
                    Dim BinFormat As New BinaryFormatter
                    ' In den Speicher
                    Dim MS As New MemoryStream
                    ' Klasse ins Binärformat wandeln
                    BinFormat.Serialize(MS, Me)
                    ' Speicherposition auf 0 setzen
                    MS.Position = 0
                    'Klasse in neue Instanz zurückwandeln
                    ReturnValue = CType(BinFormat.Deserialize(MS), TmxShiftAccountItem)

                    Return ReturnValue
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function


        ''' <summary>
        ''' Gibt den Inhalt der Klasse als Base64-Codierten String zurück.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MyCloneStrB64() As String
            ' The Base64 text produced here is what Deserial(String) reads back; on failure an
            ' empty string is returned.
            SyncLock _thrdObj
                Try
                    'Binary erstellen
                    Dim BinFormat As New BinaryFormatter
                    ' In den Speicher
                    Dim MS As New MemoryStream
                    ' Klasse ins Binärformat wandeln
                    BinFormat.Serialize(MS, Me)
                    ' Speicherposition auf 0 setzen
                    MS.Position = 0
                    'In B64 wandeln
                    Return Convert.ToBase64String(MS.ToArray)

                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function


        ''' <summary>
        ''' Gibt die Klasse erstellt aus einem Base64-Codierten String aus
        ''' </summary>
        ''' <param name="DataB64"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftAccountItem
            ' Invalid Base64 throws FormatException, which is returned as Nothing; valid bytes go
            ' on to the MemoryStream overload.
            Try
                'B64-String in Binary Wandeln
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Gibt die Klasse erstellt aus einem Byte-Array aus
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal Data() As Byte) As TmxShiftAccountItem
            Try
                ' A Nothing array makes the MemoryStream constructor throw, which also returns
                ' Nothing.
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Gibt die Klasse erstellt aus einem Speicherabbild aus
        ''' </summary>
        ''' <param name="MS"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxShiftAccountItem
            ' Every Deserial overload ends here. The position is reset to 0, so a stream handed
            ' over at its end, e.g. right after writing, is still read from the start. The
            ' formatter uses the Binder defined in TmxAccountItem for type resolution, while
            ' MyClone's own round trip uses no binder.
            Try
                'neuen Formatter erstellen
                Dim BinFormat As New BinaryFormatter
                BinFormat.Binder = New TmxAccountItem.AccountBinder
                'Speicher zurücksetzen
                MS.Position = 0
                'Binärformat in Klasse wandeln
                Return CType(BinFormat.Deserialize(MS), TmxShiftAccountItem)

            Catch ex As Exception
                Return Nothing
            End Try
        End Function
#End Region  ' Clone & Serialize

#Region "Interface IComparable"

        ''' <summary>
        ''' Sortierungsfunktion um die Abrechnungen chronologisch zu sortieren.
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CompareTo(ByVal other As TmxShiftAccountItem) As Integer Implements IComparable(Of TmxShiftAccountItem).CompareTo
            ' A Nothing other sorts before this item, as IComparable expects.
            If other Is Nothing Then
                Return 1
            End If
            ' Orders ascending by StartDate: when other starts later, -1 puts this item first, so
            ' a shift from 08:00 sorts before one from 14:00. EndDate and ID are ignored, so items
            ' with equal StartDate compare as 0.
            Dim FirstValue As Date = other.StartDate

            If FirstValue > StartDate Then
                Return -1

            ElseIf FirstValue = StartDate Then
                Return 0
            ElseIf FirstValue < StartDate Then
                Return 1
            End If
        End Function


#End Region ' Interface IComparable

    End Class

#End Region  ' Class TmxShiftAccountItem

End Namespace
