' Holds one additional booking line attached to a shift: foreign keys, a dated and labelled price,
' quantity and amount, VAT figures, and a free-text payload. Setters normalise input as it
' arrives: out-of-range ids become -1, strings are trimmed, the VAT rate is floored at zero, the
' VAT index is restricted, and the multiplier is reduced to its sign. The GetValue overloads
' multiply the stored amount or VAT by that sign and can add a tip parsed from AddData through
' QuavitoSpecialBookData. Change detection compares the inherited RowHash with a freshly computed
' hash, and copies are made by a BinaryFormatter round trip that the shared Deserial overloads can
' reverse.
Imports System.Runtime.Serialization.Formatters.Binary
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc
Imports ObleZa.Common.DAP.TlvBinary

Namespace ShiftTripMovement

    ''' <summary>
    ''' Table contains Entry of special Book Data aka Additional
    ''' </summary>
    ''' <remarks></remarks>
    <QuavitoHandleTlv(204544, KsTlvBinDataTypes.cContainerIsTagedItems)> _
    <QuavitoCodeInfo("John Sample", "2010-09-13", "0.2.0", LastChangeDesc:="")> _
    <Serializable()> _
    Public Class QuavitoShiftAddBookItem
        Inherits Weltenor.Common.DataAcc.DataExchange.QuavitoDbAccBase
        ''' <summary>
        ''' Lock object taken only by MyClone and MyCloneStrB64, so concurrent copies of the same
        ''' instance serialise one at a time; the shared Deserial methods do not use it.
        ''' </summary>
        Private ReadOnly _thrdObj As New Object
        ''' <summary>
        ''' -1 marks a missing link; every foreign key setter below maps rejected values to -1
        ''' rather than throwing.
        ''' </summary>
        Private _fkShift As Integer = -1
        Private _fkChashJ As Integer = -1
        Private _fkAbr As Integer = -1
        Private _fkHlpData As Integer = -1
        Private _fkStornoID As Integer = -1
        ''' <summary>
        ''' Unlike the other foreign keys this one defaults to 0 and its setter stores any value
        ''' unchanged.
        ''' </summary>
        Private _fkDataType As Integer
        Private _RelationID As String = String.Empty
        Private _Datum As Date
        Private _Bez As String = String.Empty
        Private _Grundpr As Decimal
        Private _GpEinh As String = String.Empty
        ''' <summary>
        ''' Quantity starts at 1, so an item created without a quantity counts as a single unit.
        ''' </summary>
        Private _Menge As Decimal = 1
        Private _MengeEinh As String = String.Empty
        Private _Summe As Decimal
        Private _Vat As Decimal
        Private _VatRate As Decimal
        Private _VatIDX As Integer
        ''' <summary>
        ''' Starts at 1 so GetValue returns Amount and VAT unchanged until a sign is set through
        ''' Multiplier.
        ''' </summary>
        Private _Faktor As Decimal = 1
        Private _IsStorno As Boolean
        Private _AddData As String = String.Empty
        Private _AddDataFmt As String = String.Empty
        Private _DataUserInfo As String = String.Empty


        Public Sub New()

        End Sub

        ''' <summary>
        ''' Assigns through the properties so their normalisation applies, e.g. New(0, 5) yields
        ''' fkShiftID -1 and fkAbrID 5.
        ''' </summary>
        Public Sub New(ByVal ShiftID As Integer, ByVal AbrId As Integer)
            fkShiftID = ShiftID
            fkAbrID = AbrId
        End Sub


        Public Property fkShiftID() As Integer
            Get
                Return _fkShift
            End Get
            Set(ByVal value As Integer)
                ' Shift and Abr ids must be at least 1, whereas fkCashJourn, fkHlpData and
                ' fkStornoID also accept 0; e.g. setting 0 here stores -1.
                If value < 1 Then value = -1
                _fkShift = value
            End Set
        End Property

        Public Property fkCashJourn() As Integer
            Get
                Return _fkChashJ
            End Get
            Set(ByVal value As Integer)
                ' Zero is kept as a valid id here; only negative values collapse to -1.
                If value < 0 Then value = -1
                _fkChashJ = value
            End Set
        End Property

        Public Property fkAbrID() As Integer
            Get
                Return _fkAbr
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then value = -1
                _fkAbr = value
            End Set
        End Property

        Public Property fkHlpData() As Integer
            Get
                Return _fkHlpData
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = -1
                _fkHlpData = value
            End Set
        End Property

        Public Property fkStornoID() As Integer
            Get
                Return _fkStornoID
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = -1
                _fkStornoID = value
            End Set
        End Property

        Public Property fkDataTypeID() As Integer
            Get
                Return _fkDataType
            End Get
            Set(ByVal value As Integer)
                _fkDataType = value
            End Set
        End Property


        ''' <summary>
        ''' This member can be used to group any kind of related data
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RelationID() As String
            Get
                Return _RelationID
            End Get
            Set(ByVal value As String)
                ' Passed through QuavitoTools.StringTrim with 64 as its limit; the other text
                ' properties use 256 or 32, while AddData and DataUserInfo get a plain Trim only.
                _RelationID = QuavitoTools.StringTrim(value, 64)
            End Set
        End Property

        Public Property [Date]() As Date
            Get
                Return _Datum
            End Get
            Set(ByVal value As Date)
                ' Stored after QuavitoGlobalConsts.DateConditioning, so the getter may not return
                ' exactly the value that was assigned.
                _Datum = QuavitoGlobalConsts.DateConditioning(value)
            End Set
        End Property

        Public Property Labelling() As String
            Get
                Return _Bez
            End Get
            Set(ByVal value As String)
                _Bez = QuavitoTools.StringTrim(value, 256)
            End Set
        End Property

        Public Property BasePrice() As Decimal
            Get
                Return _Grundpr
            End Get
            Set(ByVal value As Decimal)
                _Grundpr = value
            End Set
        End Property

        Public Property BaseUnit() As String
            Get
                Return _GpEinh
            End Get
            Set(ByVal value As String)
                _GpEinh = QuavitoTools.StringTrim(value, 32)
            End Set
        End Property

        Public Property Quantity() As Decimal
            Get
                Return _Menge
            End Get
            Set(ByVal value As Decimal)
                _Menge = value
            End Set
        End Property

        Public Property QuantityUnit() As String
            Get
                Return _MengeEinh
            End Get
            Set(ByVal value As String)
                _MengeEinh = QuavitoTools.StringTrim(value, 32)
            End Set
        End Property

        Public Property Amount() As Decimal
            Get
                Return _Summe
            End Get
            Set(ByVal value As Decimal)
                _Summe = value
            End Set
        End Property

        ''' <summary>
        ''' This is the already calculated according VAT Rate 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property VAT() As Decimal
            Get
                Return _Vat
            End Get
            Set(ByVal value As Decimal)
                _Vat = value
            End Set
        End Property

        Public Property VATRate() As Decimal
            Get
                Return _VatRate
            End Get
            Set(ByVal value As Decimal)
                ' Negative rates are clamped, e.g. -7 is stored as 0, so the tip VAT derived from
                ' this rate in GetValue cannot become negative through the rate.
                If value < 0 Then value = 0
                _VatRate = value
            End Set
        End Property

        ''' <summary>
        ''' These index values can be used as follow:
        '''          0 -> no special handling
        '''          1 -> this value's VAT value may be considered 
        '''               to be a TIP and thus not payable VAT, which in common lingo is sometimes being called
        '''               backwaird or reverse VAT
        '''          2 -> same as 1
        '''          3 -> Value can be used as implied base VAT value
        '''          4 -> The implied VatIDX should be used for this line
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property VatIDX() As Integer
            Get
                Return _VatIDX
            End Get
            Set(ByVal value As Integer)
                ' Accepts 1 through 6; every other value, including negatives, is stored as 0, the
                ' "no special handling" index.
                Select Case value
                    Case 1, 2, 3, 4, 5, 6
                        _VatIDX = value
                    Case Else
                        _VatIDX = 0
                End Select

            End Set
        End Property

        Public Property Multiplier() As Decimal
            Get
                Return _Faktor
            End Get
            Set(ByVal value As Decimal)
                ' Only the sign survives, e.g. 2.5 becomes 1, -0.3 becomes -1 and 0 stays 0, so
                ' the multiplier can flip or zero a value but never scale it.
                Select Case value
                    Case Is < 0
                        _Faktor = -1
                    Case 0
                        _Faktor = 0
                    Case Is > 0
                        _Faktor = 1
                End Select
            End Set
        End Property

        Public Property AddData() As String
            Get
                Return _AddData
            End Get
            Set(ByVal value As String)
                ' Prefixing String.Empty turns Nothing into an empty string before Trim, so
                ' assigning Nothing cannot raise a null reference; no length cap applies.
                _AddData = (String.Empty + value).Trim
            End Set
        End Property

        Public Property AddDataFmt() As String
            Get
                Return _AddDataFmt
            End Get
            Set(ByVal value As String)
                _AddDataFmt = QuavitoTools.StringTrim(value, 64)
            End Set
        End Property

        Public Property IsStorno() As Boolean
            Get
                Return _IsStorno
            End Get
            Set(ByVal value As Boolean)
                _IsStorno = value
            End Set
        End Property

        ''' <summary>
        ''' Information in string format to identify the original 
        ''' source of data aka: UserID, Country, emac, machine ID, etc
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DataUserInfo() As String
            Get
                Return _DataUserInfo
            End Get
            Set(ByVal value As String)
                ' Same null-tolerant trim as AddData, with no length limit.
                _DataUserInfo = (String.Empty + value).Trim
            End Set
        End Property


        ''' <summary>
        ''' Returns regardless of VAT the value of the additional item
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetValue() As Decimal
            ' Amount times the signed multiplier, e.g. Amount 10 with Multiplier -1 returns -10.
            Return _Summe * _Faktor
        End Function

        ''' <summary>
        ''' Returns the Amount or VAT value of the additional item
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetValue(ByVal IsVat As Boolean) As Decimal
            ' VAT is the stored, precomputed figure; VATRate is not consulted on this path.
            If IsVat Then
                Return _Vat * _Faktor
            Else
                Return _Summe * _Faktor
            End If
        End Function

        Public Function GetValue(ByVal IsVat As Boolean, ByVal WithTip As Boolean) As Decimal
            ' Without WithTip this overload behaves exactly like GetValue(IsVat); AddData is
            ' parsed only when a tip is requested.
            If WithTip Then
                Dim TipData As New QuavitoSpecialBookData
                ' If AddData does not parse as special book data, the method falls back to the
                ' plain amount or VAT.
                If TipData.FromDataLine(AddData) Then
                    ' A parsed tip is added only when TipGkto ends with "$"; any other tip is
                    ' ignored here, although GetTip still reports it.
                    If TipData.TipGkto.EndsWith("$") Then
                        Dim TipAmnt As Decimal = TipData.TipAmnt
                        Dim TipVat As Decimal = 0
                        Try
                            ' Tip VAT is the tip times VATRate as a percentage, e.g. tip 5 at rate
                            ' 19 gives 0.95; a Decimal overflow is caught and treated as no tip
                            ' VAT.
                            TipVat = TipAmnt * _VatRate / 100
                        Catch ex As Exception
                            TipVat = 0
                        End Try
                        If IsVat Then
                            ' E.g. VAT 1.90, tip VAT 0.95 and Multiplier -1 return -2.85; the sign
                            ' applies to the sum, not just the stored VAT.
                            Return (_Vat + TipVat) * _Faktor
                        Else
                            ' E.g. Amount 10 with tip 5 and Multiplier 1 returns 15; the tip
                            ' amount itself carries no VAT deduction.
                            Return (_Summe + TipAmnt) * _Faktor
                        End If
                    Else
                        If IsVat Then
                            Return _Vat * _Faktor
                        Else
                            Return _Summe * _Faktor
                        End If
                    End If
                Else
                    If IsVat Then
                        Return _Vat * _Faktor
                    Else
                        Return _Summe * _Faktor
                    End If
                End If
            Else
                If IsVat Then
                    Return _Vat * _Faktor
                Else
                    Return _Summe * _Faktor
                End If

            End If

        End Function

        ''' <summary>
        ''' Extracts the tip amount configured for the item
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetTip() As Decimal
            Try
                Dim TipData As New QuavitoSpecialBookData
                ' Returns the parsed tip regardless of the TipGkto suffix checked in GetValue; a
                ' failed parse or any exception yields 0.
                If TipData.FromDataLine(AddData) Then Return TipData.TipAmnt _
                Else Return 0
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Public Overrides Function GetRowHashCode() As String
            ' Hashes the whole object into a Base64 string; RowHash must have been filled with the
            ' same hash kind, otherwise HasDataChanged reports a change for an untouched row.
            Return QuavitoDataAccHashing.GetQuavitoHashB64(Me, CType(2, QuavitoHashTypes))
        End Function

        Public Overrides Function HasDataChanged() As Boolean
            ' True whenever the current hash differs from the stored RowHash, so any change to a
            ' hashed field counts, including a value set back to its original.
            Return Not (RowHash.Equals(GetRowHashCode()))
        End Function

        Public Function MyClone() As QuavitoShiftAddBookItem
            ' Holding the lock for the full serialise-and-read cycle keeps two clones of this
            ' instance from interleaving.
            SyncLock _thrdObj
                Try
                    Dim binary As New BinaryFormatter
                    Dim memStr As New IO.MemoryStream
                    binary.Serialize(memStr, Me)
                    ' Rewinds after writing so Deserialize reads the stream from its start.
                    memStr.Position = 0
                    ' The deep copy is returned through an implicit conversion from Object; any
                    ' failure yields Nothing, so callers must check the result.
                    Return binary.Deserialize(memStr)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim binary As New BinaryFormatter
                    Dim memStr As New IO.MemoryStream
                    binary.Serialize(memStr, Me)
                    memStr.Position = 0
                    ' ToArray copies the whole buffer regardless of Position; the resulting text
                    ' is the form Deserial(String) accepts.
                    Return Convert.ToBase64String(memStr.ToArray)
                Catch ex As Exception
                    ' An empty string signals failure, so callers cannot distinguish it from a
                    ' missing value without checking.
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Deserializiert eine QuavitoShiftAddBookItem Instanz As NOT SYNCHRONIZED!!
        ''' </summary>
        ''' <param name="DataB64"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoShiftAddBookItem
            Try
                ' Invalid Base64 throws in FromBase64String and is caught here, returning Nothing
                ' like the other overloads.
                Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoShiftAddBookItem
            Try
                ' Wraps the bytes and delegates, so all three overloads share the single
                ' BinaryFormatter path below.
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As QuavitoShiftAddBookItem
            Try
                Dim binary As New BinaryFormatter
                ' Rewinds first so a stream the caller left at its end is still read from the
                ' beginning.
                MS.Position = 0
                ' Runs without the instance lock; data that is not a serialised item fails in
                ' Deserialize or in the implicit conversion and yields Nothing.
                Return binary.Deserialize(MS)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


    End Class


End Namespace
