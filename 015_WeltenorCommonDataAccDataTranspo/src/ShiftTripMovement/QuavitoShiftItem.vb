' Holds the data of one shift: foreign keys, display strings, start and end date items, distance
' and money counters with six turnover slots, status flags, and two child collections of trips and
' additional book items. The book items drive the money figures: RecalcShift routes each item by
' its data type into a turnover slot's correction value or into cost, compensation and payment
' totals, then builds a total sum, and GetCosts, GetPayment, GetCompensation and GetTotalSum only
' return what the last RecalcShift stored. GetTips and HasTip scan the same items and read tips
' either from the item type or from a parsed AddData line. Change detection compares a hash of the
' whole object with the stored RowHash. Copies and transport use BinaryFormatter, either as a
' direct clone or as Base64 text, and the shared Deserial overloads rebuild an instance from
' Base64, bytes or a stream.
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.DataExchange
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace ShiftTripMovement
    ''' <summary>
    ''' Serializable is required because MyClone, MyCloneStrB64 and Deserial push the whole object
    ''' graph through BinaryFormatter, so every field type added here, including the child
    ''' collections, must be serializable as well.
    ''' </summary>
    <Serializable()>
    <QuavitoCodeInfo("Jan Beispiel", "2010-09-13", "0.2.0", LastChangeDesc:="")>
    <QuavitoHandleTlv(203520, ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes.TlvCustomNeg19)>
    Public Class QuavitoShiftItem
        Inherits QuavitoDbAccBase

        ''' <summary>
        ''' Per-instance lock object taken only by the two clone methods; property setters and
        ''' RecalcShift do not take it.
        ''' </summary>
        Private _thrdObj As Object = New Object

        ''' <summary>
        ''' Foreign keys use -1 as the unset value; every setter below maps any negative input to
        ''' -1, while 0 and positive values are stored as given.
        ''' </summary>
        Private _fkTaxiID As Integer = -1
        Private _fkPersID As Integer = -1
        Private _fkTarifID As Integer = -1
        Private _fkRDStart As Integer = -1
        Private _fkRDEnd As Integer = -1
        Private _fkRDSums As Integer = -1

        Private _InfoDriverName As String = String.Empty

        ''' <summary>
        ''' Date items and the counters below are created once and exposed through read-only
        ''' properties, so callers change them in place rather than replacing them.
        ''' </summary>
        Private _StartDate As QuavitoShiftDateItem = New QuavitoShiftDateItem(True)
        Private _EndDate As QuavitoShiftDateItem = New QuavitoShiftDateItem(True)
        Private _Lasting As Integer
        ''' <summary>
        ''' The distance, price, hiring and surcharge counters are constructed with the argument
        ''' 100000, while the six turnover slots use the parameterless constructor.
        ''' </summary>
        Private _KmTot As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem(100000)
        Private _KmBes As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem(100000)
        Private _Price As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem(100000)
        Private _Tour As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem(100000)
        Private _Zuschl As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem(100000)
        ''' <summary>
        ''' The CorrValue of each turnover slot is overwritten by RecalcShift from the book items,
        ''' so a value set directly on it survives only until the next recalculation.
        ''' </summary>
        Private _UmsU1 As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem
        Private _UmsU2 As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem
        Private _UmsU3 As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem
        Private _UmsU4 As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem
        Private _UmsU5 As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem
        Private _UmsU6 As QuavitoShiftDiffMoneyItem = New QuavitoShiftDiffMoneyItem
        Private _KorrData As String = String.Empty
        Private _KorrDataFmt As String = String.Empty
        Private _IsService As Boolean
        Private _TimChange As Boolean
        Private _BorrowState As Integer = 0
        Private _ShiftType As Integer = 0
        Private _ShiftClosed As Boolean
        Private _FreeForEdit As Boolean
        Private _Bem As String = String.Empty
        Private _Deleted As Boolean
        Private _FzgInfo As String = String.Empty

        ''' <summary>
        ''' TripCol's setter keeps this field from ever holding Nothing by substituting an empty
        ''' collection.
        ''' </summary>
        Private _TripColl As QuavitoTripCol = New QuavitoTripCol
        ''' <summary>
        ''' The initial collection is created without a parent ID; only the BookItemCol setter binds
        ''' a collection to IDint32.
        ''' </summary>
        Private _BookItemColl As QuavitoShiftAddBookItemCol = New QuavitoShiftAddBookItemCol(QuavitoShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift)

        ''' <summary>
        ''' These four totals are caches written only by RecalcShift; they stay 0 on a new instance
        ''' until RecalcShift has run, and go stale whenever the book items change without another
        ''' call.
        ''' </summary>
        Private _TmpCosts As Decimal = 0D

        Private _tmpPaym As Decimal = 0D

        Private _TmpSumm As Decimal = 0D

        Private _TmpComp As Decimal = 0D


        Private _Given As Decimal = 0D

        Public Property fkTaxiID() As Integer
            Get
                Return _fkTaxiID
            End Get
            Set(ByVal Value As Integer)
                ' Example: setting -5 stores -1, setting 0 stores 0, setting 42 stores 42.
                If Value < 0 Then Value = -1
                _fkTaxiID = Value
            End Set
        End Property
        Public Property fkPersID() As Integer
            Get
                Return _fkPersID
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = -1
                _fkPersID = Value
            End Set
        End Property
        Public Property fkTarifID() As Integer
            Get
                Return _fkTarifID
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = -1
                _fkTarifID = Value
            End Set
        End Property
        Public Property fkRDStart() As Integer
            Get
                Return _fkRDStart
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = -1
                _fkRDStart = Value
            End Set
        End Property
        Public Property fkRDEnd() As Integer
            Get
                Return _fkRDEnd
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = -1
                _fkRDEnd = Value
            End Set
        End Property
        Public Property fkRDSums() As Integer
            Get
                Return _fkRDSums
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = -1
                _fkRDSums = Value
            End Set
        End Property
        Public Property InfoDriverName() As String
            Get
                Return _InfoDriverName
            End Get
            Set(ByVal Value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string; unlike
                ' CorrData, Comment and VehicleInfo, the value is not trimmed.
                _InfoDriverName = String.Empty & Value
            End Set
        End Property
        Public ReadOnly Property StartDate() As QuavitoShiftDateItem
            Get
                Return _StartDate
            End Get
        End Property
        Public ReadOnly Property EndDate() As QuavitoShiftDateItem
            Get
                Return _EndDate
            End Get
        End Property
        Public Property Lasting() As Integer
            Get
                Return _Lasting
            End Get
            Set(ByVal Value As Integer)
                ' Any value below 1, e.g. -3 or 0, is stored as 0.
                If Value < 1 Then Value = 0
                _Lasting = Value
            End Set
        End Property
        Public ReadOnly Property KmTot() As QuavitoShiftDiffMoneyItem
            Get
                Return _KmTot
            End Get
        End Property
        Public ReadOnly Property KmBes() As QuavitoShiftDiffMoneyItem
            Get
                Return _KmBes
            End Get
        End Property
        Public ReadOnly Property Price() As QuavitoShiftDiffMoneyItem
            Get
                Return _Price
            End Get
        End Property

        Public ReadOnly Property Hirings() As QuavitoShiftDiffMoneyItem
            Get
                Return _Tour
            End Get
        End Property
        Public ReadOnly Property SurCharge() As QuavitoShiftDiffMoneyItem
            Get
                Return _Zuschl
            End Get
        End Property
        Public ReadOnly Property UmsU1() As QuavitoShiftDiffMoneyItem
            Get
                Return _UmsU1
            End Get
        End Property
        Public ReadOnly Property UmsU2() As QuavitoShiftDiffMoneyItem
            Get
                Return _UmsU2
            End Get
        End Property
        Public ReadOnly Property UmsU3() As QuavitoShiftDiffMoneyItem
            Get
                Return _UmsU3
            End Get
        End Property
        Public ReadOnly Property UmsU4() As QuavitoShiftDiffMoneyItem
            Get
                Return _UmsU4
            End Get
        End Property
        Public ReadOnly Property UmsU5() As QuavitoShiftDiffMoneyItem
            Get
                Return _UmsU5
            End Get
        End Property
        Public ReadOnly Property UmsU6() As QuavitoShiftDiffMoneyItem
            Get
                Return _UmsU6
            End Get
        End Property
        Public Property CorrData() As String
            Get
                Return _KorrData
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes an empty string, and leading and trailing whitespace is removed
                ' before storing.
                _KorrData = (String.Empty & Value).Trim
            End Set
        End Property
        Public Property CorrDataFmt() As String
            Get
                Return _KorrDataFmt
            End Get
            Set(ByVal Value As String)
                ' Unlike CorrData, this goes through the shared StringTrim helper with the
                ' argument 64 instead of a plain Trim.
                _KorrDataFmt = Common.Tools.Misc.TmxTools.StringTrim(Value, 64)
            End Set
        End Property
        Public Property IsService() As Boolean
            Get
                Return _IsService
            End Get
            Set(ByVal Value As Boolean)
                _IsService = Value
            End Set
        End Property
        Public Property IsTmChange() As Boolean
            Get
                Return _TimChange
            End Get
            Set(ByVal Value As Boolean)
                _TimChange = Value
            End Set
        End Property
        Public Property BorrowState() As Integer
            Get
                Return _BorrowState
            End Get
            Set(ByVal Value As Integer)
                _BorrowState = Value
            End Set
        End Property
        Public Property ShiftType() As Integer
            Get
                Return _ShiftType
            End Get
            Set(ByVal Value As Integer)
                _ShiftType = Value
            End Set
        End Property
        Public Property ShiftClosed() As Boolean
            Get
                Return _ShiftClosed
            End Get
            Set(ByVal Value As Boolean)
                _ShiftClosed = Value
            End Set
        End Property
        Public Property FreeForEdit() As Boolean
            Get
                Return _FreeForEdit
            End Get
            Set(ByVal Value As Boolean)
                _FreeForEdit = Value
            End Set
        End Property
        Public Property Comment() As String
            Get
                Return _Bem
            End Get
            Set(ByVal Value As String)
                _Bem = (String.Empty & Value).Trim
            End Set
        End Property
        Public Property IsDeleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal Value As Boolean)
                _Deleted = Value
            End Set
        End Property
        Public Property VehicleInfo() As String
            Get
                Return _FzgInfo
            End Get
            Set(ByVal Value As String)
                _FzgInfo = (String.Empty & Value).Trim
            End Set
        End Property
        Public Property TripCol() As QuavitoTripCol
            Get
                Return _TripColl
            End Get
            Set(ByVal Value As QuavitoTripCol)
                ' Assigning Nothing resets to an empty collection instead of storing Nothing.
                If Value Is Nothing Then
                    _TripColl = New QuavitoTripCol
                Else
                    _TripColl = Value
                End If
            End Set
        End Property
        Public Property BookItemCol() As QuavitoShiftAddBookItemCol
            Get
                Return _BookItemColl
            End Get
            Set(ByVal Value As QuavitoShiftAddBookItemCol)
                ' Nothing is replaced by a fresh empty collection in OnlyOneShift mode bound to
                ' this shift's IDint32.
                If Value Is Nothing Then
                    _BookItemColl = New QuavitoShiftAddBookItemCol(QuavitoShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift, IDint32)
                Else
                    ' A collection in another mode, or one already bound to a different shift
                    ' (ParentID above 0 and not equal to IDint32), is discarded and replaced by an
                    ' empty one, so its items are not taken over. Example: with IDint32 12, a
                    ' collection with ParentID 7 is dropped, while one with ParentID 0 or 12 is
                    ' accepted.
                    If Value.CollectionMode <> QuavitoShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift Or (Value.ParentID > 0 And Value.ParentID <> IDint32) Then
                        _BookItemColl = New QuavitoShiftAddBookItemCol(QuavitoShiftAddBookItemCol.TmxBookItemColMode.OnlyOneShift, IDint32)
                    Else
                        _BookItemColl = Value
                        ' An accepted collection is rebound to this shift, so a ParentID of 0 or
                        ' below becomes IDint32.
                        _BookItemColl.ParentID = IDint32
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Adds CalcedDiff of the six turnover slots; any exception from a slot yields 0 for the
        ''' whole sum rather than a partial result.
        ''' </summary>
        Public Function GetTurnOverSum() As Decimal
            Try
                Dim TmpRes As Decimal = 0D
                TmpRes += _UmsU1.CalcedDiff
                TmpRes += _UmsU2.CalcedDiff
                TmpRes += _UmsU3.CalcedDiff
                TmpRes += _UmsU4.CalcedDiff
                TmpRes += _UmsU5.CalcedDiff
                TmpRes += _UmsU6.CalcedDiff
                GetTurnOverSum = TmpRes
            Catch ex As Exception
                GetTurnOverSum = 0D
            End Try
        End Function

        ''' <summary>
        ''' Sums the six CorrValue figures, which RecalcShift fills from the book items, so this
        ''' reflects the book items only as of the last recalculation.
        ''' </summary>
        Public Function GetTurnOverCorrSum() As Decimal
            Try
                Dim TmpRes As Decimal = 0D
                TmpRes += _UmsU1.CorrValue
                TmpRes += _UmsU2.CorrValue
                TmpRes += _UmsU3.CorrValue
                TmpRes += _UmsU4.CorrValue
                TmpRes += _UmsU5.CorrValue
                TmpRes += _UmsU6.CorrValue
                GetTurnOverCorrSum = TmpRes
            Catch ex As Exception
                GetTurnOverCorrSum = 0D
            End Try
        End Function

        ''' <summary>
        ''' Adds CalcTotal of the six turnover slots; RecalcShift adds the same six values as the
        ''' first part of the cached total sum. An exception gives 0.
        ''' </summary>
        Public Function GetTotalTurnover() As Decimal
            Try
                Dim TmpRes As Decimal = 0D

                TmpRes += _UmsU1.CalcTotal
                TmpRes += _UmsU2.CalcTotal
                TmpRes += _UmsU3.CalcTotal
                TmpRes += _UmsU4.CalcTotal
                TmpRes += _UmsU5.CalcTotal
                TmpRes += _UmsU6.CalcTotal
                GetTotalTurnover = TmpRes
            Catch ex As Exception
                GetTotalTurnover = 0
            End Try
        End Function

        ''' <summary>
        ''' Returns the cached compensation from RecalcShift: items typed 1300 to 1399, net of tips
        ''' in the case handled there.
        ''' </summary>
        Public Function GetCompensation() As Decimal
            Return _TmpComp
        End Function

        Public Function GetPayment() As Decimal
            Return _tmpPaym
        End Function

        Public Function GetCosts() As Decimal
            Return _TmpCosts
        End Function

        Public Function GetTotalSum() As Decimal
            Return _TmpSumm
        End Function

        ''' <summary>
        ''' Each mode walks the book items once, and an item counts either through its data type or,
        ''' failing that, through a tip parsed from its AddData, never both. A parsed tip whose
        ''' TipGkto ends with "$" counts for the card, other and owner modes, one without it counts
        ''' for cash. Example: a ToHand item of 2.00 plus another item whose AddData holds tip 3.00
        ''' with "$" and VatIDX 1 gives TipTriver 5.00, TipTriverCash 2.00, TipTriverCCard 3.00,
        ''' TipTriverOther 0 and TipOwnerTot 3.00.
        ''' </summary>
        Public Function GetTips(ByVal CalcMode As QuavitoShiftTipModeEnm) As Decimal
            Try
                Dim TmpRes As Decimal = 0D
                Dim TmpAddData As QuavitoSpecialBookData

                Select Case CalcMode
                    Case QuavitoShiftTipModeEnm.TipTriver
                        ' TipTriver counts all six tip data types by value and any non-zero parsed
                        ' AddData tip regardless of its TipGkto or VatIDX.
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb Then
                                TmpRes += MyItem.GetValue
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) Then
                                        TmpRes += TmpAddData.TipAmnt
                                    End If
                                End If
                            End If
                        Next
                    ' Cash counts only the two ToHand types, plus parsed AddData tips whose
                    ' TipGkto does not end with "$".
                    Case QuavitoShiftTipModeEnm.TipTriverCash
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb Then
                                TmpRes += MyItem.GetValue
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (Not TmpAddData.TipGkto.EndsWith("$")) Then
                                        TmpRes += TmpAddData.TipAmnt
                                    End If
                                End If
                            End If
                        Next
                    ' Card counts the two VatReduced types, plus parsed "$" tips only on items
                    ' with VatIDX 1.
                    Case QuavitoShiftTipModeEnm.TipTriverCCard
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb Then
                                TmpRes += MyItem.GetValue
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (TmpAddData.TipGkto.EndsWith("$")) And (MyItem.VatIDX = 1) Then
                                        TmpRes += TmpAddData.TipAmnt
                                    End If
                                End If
                            End If
                        Next
                    ' Other counts the two VatNormal types, plus parsed "$" tips only on items
                    ' with VatIDX 2.
                    Case QuavitoShiftTipModeEnm.TipTriverOther
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb Then
                                TmpRes += MyItem.GetValue
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (TmpAddData.TipGkto.EndsWith("$")) And (MyItem.VatIDX = 2) Then
                                        TmpRes += TmpAddData.TipAmnt
                                    End If
                                End If
                            End If
                        Next
                    ' Owner total counts the VatReduced and VatNormal types but not ToHand, plus
                    ' every parsed "$" tip whatever its VatIDX; RecalcShift adds this figure into
                    ' the total sum.
                    Case QuavitoShiftTipModeEnm.TipOwnerTot
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb Then
                                TmpRes += MyItem.GetValue
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (TmpAddData.TipGkto.EndsWith("$")) Then
                                        TmpRes += TmpAddData.TipAmnt
                                    End If
                                End If
                            End If
                        Next
                End Select

                GetTips = TmpRes
            Catch ex As Exception
                ' Any exception during the scan, including one raised while parsing or testing an
                ' AddData line, discards the partial sum and yields 0; a mode not listed above
                ' also yields 0.
                GetTips = 0D
            End Try
        End Function

        ''' <summary>
        ''' Uses the same per-mode conditions as GetTips but returns True at the first qualifying
        ''' item. A type-matched item counts even if its value is 0, so HasTip can be True while
        ''' GetTips returns 0. An exception yields False.
        ''' </summary>
        Public Function HasTip(ByVal TipMode As QuavitoShiftTipModeEnm) As Boolean
            Try
                HasTip = False
                Dim TmpAddData As QuavitoSpecialBookData

                Select Case TipMode
                    Case QuavitoShiftTipModeEnm.TipTriver
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb Then
                                HasTip = True
                                Exit Function
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) Then
                                        HasTip = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        Next
                    Case QuavitoShiftTipModeEnm.TipTriverCash
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_ToHand_nb Then
                                HasTip = True
                                Exit Function
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (Not TmpAddData.TipGkto.EndsWith("$")) Then
                                        HasTip = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        Next
                    Case QuavitoShiftTipModeEnm.TipTriverCCard
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb Then
                                HasTip = True
                                Exit Function
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (TmpAddData.TipGkto.EndsWith("$")) And (MyItem.VatIDX = 1) Then
                                        HasTip = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        Next
                    Case QuavitoShiftTipModeEnm.TipTriverOther
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb Then
                                HasTip = True
                                Exit Function
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (TmpAddData.TipGkto.EndsWith("$")) And (MyItem.VatIDX = 2) Then
                                        HasTip = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        Next
                    Case QuavitoShiftTipModeEnm.TipOwnerTot
                        For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl
                            If MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatReduced_nb Or MyItem.fkDataTypeID = TmxBkMoneyTyp.TipsInc_VatNormal_nb Then
                                HasTip = True
                                Exit Function
                            ElseIf Not String.IsNullOrEmpty(MyItem.AddData) Then
                                TmpAddData = New QuavitoSpecialBookData
                                If TmpAddData.FromDataLine(MyItem.AddData) Then
                                    If (TmpAddData.TipAmnt <> 0D) And (TmpAddData.TipGkto.EndsWith("$")) Then
                                        HasTip = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        Next
                End Select

            Catch ex As Exception
                HasTip = False
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the correction values and cached totals from the book items. There is no Try
        ''' here, so an exception from an item or slot propagates to the caller, unlike the sum
        ''' getters. Call it after the book items change and before reading GetCosts, GetPayment,
        ''' GetCompensation or GetTotalSum.
        ''' </summary>
        Public Sub RecalcShift()
            ' Everything is zeroed first because the loop only adds; without the reset, a second
            ' call would double every figure.
            UmsU1.CorrValue = 0D
            UmsU2.CorrValue = 0D
            UmsU3.CorrValue = 0D
            UmsU4.CorrValue = 0D
            UmsU5.CorrValue = 0D
            UmsU6.CorrValue = 0D
            _TmpCosts = 0D
            _tmpPaym = 0D
            _TmpSumm = 0D
            _TmpComp = 0D

            Dim TmpAddida As QuavitoSpecialBookData
            For Each MyItem As QuavitoShiftAddBookItem In _BookItemColl

                ' Select Case takes the first matching branch, so the named money types are tested
                ' before the numeric ranges below; item types that match nothing are ignored.
                Select Case MyItem.fkDataTypeID
                    Case TmxBkMoneyTyp.Sales, TmxBkMoneyTyp.TakeOutFl
                        _UmsU1.CorrValue += MyItem.GetValue
                    Case TmxBkMoneyTyp.SalesLargeTr, TmxBkMoneyTyp.TakeOutFlLargeTr
                        _UmsU2.CorrValue += MyItem.GetValue
                    Case TmxBkMoneyTyp.SalesDirectDebit
                        _UmsU3.CorrValue += MyItem.GetValue
                    Case TmxBkMoneyTyp.SalesCC, TmxBkMoneyTyp.TakeOutFlCC
                        _UmsU4.CorrValue += MyItem.GetValue
                    Case TmxBkMoneyTyp.SalesCheque
                        _UmsU5.CorrValue += MyItem.GetValue
                    Case TmxBkMoneyTyp.SalesVoucher
                        _UmsU6.CorrValue += MyItem.GetValue
                    ' Data types 1200 to 1299 and 1600 to 1699 both feed the cost total.
                    Case 1200 To 1299, 1600 To 1699
                        _TmpCosts += MyItem.GetValue
                    Case 1300 To 1399
                        ' Compensation depends on a prefixed line in AddData. Example with an item
                        ' value of 20.00 and a parsed tip of 2.50: with ZahlartID 3 it adds 17.50,
                        ' with ZahlartID 0 or below it adds nothing, and with no parsable prefixed
                        ' line it adds the full 20.00.
                        TmpAddida = GetAddBkData(MyItem.AddData)
                        If Not TmpAddida Is Nothing Then
                            If TmpAddida.ZahlartID > 0 Then
                                _TmpComp += MyItem.GetValue - TmpAddida.TipAmnt
                            End If
                        Else
                            _TmpComp += MyItem.GetValue
                        End If
                    ' Data types 1500 to 1599 feed the payment total.
                    Case 1500 To 1599
                        _tmpPaym += MyItem.GetValue
                End Select
            Next

            ' CalcTotal is read only after the loop has set every slot's CorrValue.
            _TmpSumm += _UmsU1.CalcTotal
            _TmpSumm += _UmsU2.CalcTotal
            _TmpSumm += _UmsU3.CalcTotal
            _TmpSumm += _UmsU4.CalcTotal
            _TmpSumm += _UmsU5.CalcTotal
            _TmpSumm += _UmsU6.CalcTotal

            ' The total sum is the six slot totals plus payments, costs, compensation and the
            ' owner's tip total computed from the same book items.
            _TmpSumm += _tmpPaym + _TmpCosts + _TmpComp + GetTips(QuavitoShiftTipModeEnm.TipOwnerTot)

        End Sub

        ''' <summary>
        ''' Scans the text line by line for one that starts with QuavitoSpecialBookData.TypePrefix,
        ''' comparing case-insensitively after trimming, and builds the result from that line as
        ''' read, untrimmed. Returns Nothing when no line matches or on any exception.
        ''' </summary>
        Private Function GetAddBkData(ByVal Data As String) As QuavitoSpecialBookData
            Try
                Dim TmpPref As String = QuavitoSpecialBookData.TypePrefix
                Dim TmpRes As QuavitoSpecialBookData = Nothing
                ' A Nothing argument makes the StringReader constructor throw, which the Catch
                ' turns into Nothing, so RecalcShift then adds the item's full value.
                Dim SR As New IO.StringReader(Data)
                Dim TmpLine As String = Nothing
                Do
                    TmpLine = SR.ReadLine
                    If Not String.IsNullOrEmpty(TmpLine) Then
                        If TmpLine.Trim.ToLower.StartsWith(TmpPref.ToLower) Then
                            ' The loop does not stop at a match, so when several lines carry the
                            ' prefix, the last one wins.
                            TmpRes = New QuavitoSpecialBookData(TmpLine)
                        End If
                    End If
                Loop Until TmpLine Is Nothing
                GetAddBkData = TmpRes
            Catch ex As Exception
                GetAddBkData = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Hashes the whole object and returns it as Base64 text, using the SHA1 hash type.
        ''' </summary>
        Public Overrides Function GetRowHashCode() As String
            Return General.QuavitoDataAccHashing.GetQuavitoHashB64(Me, Weltenor.Common.DataAcc.General.TmxHashTypes.SHA1)
        End Function

        ''' <summary>
        ''' True whenever the freshly computed hash differs from the stored RowHash, so any field
        ''' that feeds the hash counts as a change until RowHash is refreshed.
        ''' </summary>
        Public Overrides Function HasDataChanged() As Boolean
            Return Not RowHash.Equals(GetRowHashCode)
        End Function

        ''' <summary>
        ''' Deep copy by serializing to memory and reading it back, so the copy gets its own child
        ''' collections and counter objects; any failure returns Nothing instead of throwing.
        ''' </summary>
        Public Function MyClone() As QuavitoShiftItem
            SyncLock _thrdObj
                Try
                    Dim bFormatter As BinaryFormatter = New BinaryFormatter
                    Dim MemStr As MemoryStream = New MemoryStream
                    bFormatter.Serialize(MemStr, Me)
                    ' The stream must be rewound after writing, or Deserialize would start reading
                    ' at the end.
                    MemStr.Position = 0
                    MyClone = CType(bFormatter.Deserialize(MemStr), QuavitoShiftItem)
                Catch ex As Exception
                    MyClone = Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Serializes the instance and returns the bytes as Base64 for transport; the result can be
        ''' read back with Deserial(String). Failure returns an empty string.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bFormatter As BinaryFormatter = New BinaryFormatter
                    Dim MemStr As MemoryStream = New MemoryStream
                    bFormatter.Serialize(MemStr, Me)
                    MemStr.Position = 0
                    ' ToArray returns the entire buffer regardless of Position, so the rewind
                    ' above does not affect the output.
                    MyCloneStrB64 = Convert.ToBase64String(MemStr.ToArray)
                Catch ex As Exception
                    MyCloneStrB64 = String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Decodes Base64 and hands the bytes to the stream overload; invalid Base64 or any failure
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoShiftItem
            Try
                Deserial = Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Wraps the bytes in a MemoryStream and uses the stream overload; any failure returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoShiftItem
            Try
                Deserial = Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function

        ''' <summary>
        ''' All Deserial overloads end here: the binder from TmxShiftCol is assigned before reading,
        ''' the stream is rewound so a stream positioned anywhere is read from the start, and
        ''' failures, including data of another type, return Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoShiftItem
            Try
                Dim bFormatter As BinaryFormatter = New BinaryFormatter
                bFormatter.Binder = New TmxShiftCol.ShiftColBinder
                MS.Position = 0
                Deserial = CType(bFormatter.Deserialize(MS), QuavitoShiftItem)
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function
    End Class
End Namespace
