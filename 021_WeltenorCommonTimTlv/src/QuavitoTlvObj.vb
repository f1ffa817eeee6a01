' Typed wrappers over the tag and value bytes kept by QuavitoTimBaseObject, each converting one
' representation to and from TimValue. IxlaLinBinary exchanges the bytes as Base64, IxlaLinInteger
' stores unsigned or signed 32-bit numbers as minimal big-endian bytes. The two BCD classes pack
' decimal digits two per byte, the signed one with two implied decimals and a trailing C or D sign
' nibble. Each constructor taking a value sets TimTag first and then assigns through the matching
' property, so all encoding rules live in the property setters.
Imports Weltenor.Common.TimTlv.IxlaLinObjHelper
Imports System.Globalization

<Serializable()> Public Class IxlaLinBinary
    Inherits QuavitoTimBaseObject
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' CByte on an Int32 tag throws OverflowException for values outside 0 to 255; the Byte
    ''' overloads assign the tag directly.
    ''' </summary>
    Public Sub New(ByVal Tag As Int32, ByVal Data() As Byte)
        TimTag = CByte(Tag)
        TimValue = Data
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Base64Value As String)
        TimTag = Tag
        ValBase64 = Base64Value
    End Sub
    Public Sub New(ByVal Tag As Int32, ByVal Base64Value As String)
        TimTag = CByte(Tag)
        ValBase64 = Base64Value
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Data() As Byte)
        TimTag = Tag
        TimValue = Data
    End Sub

    Public Sub New(ByVal Tag As Byte, ByVal Base64Value As String)
        TimTag = Tag
        ValBase64 = Base64Value
    End Sub
    Public Sub New(ByVal Tag As Byte, ByVal Data() As Byte)
        TimTag = Tag
        TimValue = Data
    End Sub
    ''' <summary>
    ''' The getter encodes only the first TimLen bytes of TimValue, and any failure yields an empty
    ''' string with the exception kept in _LastExcept. The setter stores an empty array when the
    ''' text is not valid Base64.
    ''' </summary>
    Public Property ValBase64() As String
        Get
            _LastExcept = Nothing
            Dim _tmpVal As String
            Try
                _tmpVal = Convert.ToBase64String(TimValue, 0, TimLen)
            Catch ex As Exception
                _LastExcept = ex
                _tmpVal = String.Empty
            End Try
            Return _tmpVal
        End Get
        Set(ByVal value As String)
            _LastExcept = Nothing
            Try
                TimValue = Convert.FromBase64String(value)
            Catch ex As Exception
                _LastExcept = ex
                TimValue = New Byte() {}
            End Try
        End Set
    End Property

End Class
<Serializable()> Public Class IxlaLinInteger
    Inherits QuavitoTimBaseObject
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Tag As Int32, ByVal Value As UInt32)
        TimTag = CByte(Tag)
        IntValue = Value
    End Sub
    Public Sub New(ByVal Tag As Int32, ByVal Value As Int32)
        TimTag = CByte(Tag)
        IntValueSigned = Value
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Value As UInt32)
        TimTag = Tag
        IntValue = Value
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Value As Int32)
        TimTag = Tag
        IntValueSigned = Value
    End Sub
    Public Sub New(ByVal Tag As Byte, ByVal Value As UInt32)
        TimTag = Tag
        IntValue = Value
    End Sub
    Public Sub New(ByVal Tag As Byte, ByVal Value As Int32)
        TimTag = Tag
        IntValueSigned = Value
    End Sub
    Public Property IntValue() As UInt32
        Get
            Dim _ValLng As UInt32
            Dim _ValBts As Byte()
            _ValBts = TimValue
            Dim _ArrBts(3) As Byte
            ' Big-endian read: the bytes are right-aligned in a 4-byte buffer and reversed for
            ' BitConverter on a little-endian machine, e.g. 01 02 becomes 00 00 01 02, reversed 02
            ' 01 00 00, giving 258. A value longer than four bytes gives a negative destination
            ' index and the copy throws.
            Array.ConstrainedCopy(_ValBts, 0, _ArrBts, 3 - (_ValBts.Length - 1), _ValBts.Length)
            Array.Reverse(_ArrBts)
            _ValLng = BitConverter.ToUInt32(_ArrBts, 0)
            Return _ValLng
        End Get
        Set(ByVal value As UInt32)
            Dim _ArrBts() As Byte
            Dim _BtsTmp() As Byte = BitConverter.GetBytes(value)
            _ArrBts = Nothing
            ' Scans from the most significant byte of the little-endian array for the first
            ' non-zero one and keeps bytes up to it, dropping leading zeros, while zero still
            ' keeps one byte. Example: 258 gives 02 01 00 00, stops at index 1, keeps 02 01, and
            ' reversing stores 01 02.
            For i As Int32 = 3 To 0 Step -1
                If _BtsTmp(i) <> 0 Or i = 0 Then
                    ReDim _ArrBts(i)
                    Array.ConstrainedCopy(_BtsTmp, 0, _ArrBts, 0, i + 1)
                    Exit For
                End If
            Next

            Array.Reverse(_ArrBts)
            TimValue = _ArrBts
        End Set
    End Property
   ''' <summary>
   ''' Reinterprets the same 32 bits, so -1 is stored as FF FF FF FF. Short values are not
   ''' sign-extended on reading: a stored FF reads back as 255.
   ''' </summary>
   Public Property IntValueSigned() As Int32
        Get
            Return BitConverter.ToInt32(BitConverter.GetBytes(IntValue), 0)
        End Get
        Set(ByVal value As Int32)
            IntValue = BitConverter.ToUInt32(BitConverter.GetBytes(value), 0)
        End Set
    End Property

End Class
<Serializable()> Public Class IxlaLinBcdSigned
    Inherits QuavitoTimBaseObject
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Tag As Int32, ByVal Value As Decimal)
        TimTag = CByte(Tag)
        DecValue = Value
    End Sub
    Public Sub New(ByVal Tag As Byte, ByVal Value As Decimal)
        TimTag = Tag
        DecValue = Value
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Value As Decimal)
        TimTag = Tag
        DecValue = Value
    End Sub
    Public Property DecValue() As Decimal
        Get
            Dim _ByteVal, _Flag As Byte
            Dim _StrTmp As String
            Dim _Dec As Decimal
            Dim _BytValAry As Byte()
            _BytValAry = TimValue
            _ByteVal = 0
            _StrTmp = String.Empty
            _Dec = Nothing

            ' Each nibble below 10 is appended as a digit; the last byte's low nibble selects the
            ' sign, C positive and D negative, with two implied decimals. Example: 01 23 4C yields
            ' "01234" and 12.34. Any other final nibble leaves the result 0.
            For i As Int32 = _BytValAry.GetLowerBound(0) To _BytValAry.GetUpperBound(0)
                _ByteVal = CByte(_BytValAry(i) \ 16)
                If _ByteVal < 10 Then
                    _StrTmp &= _ByteVal.ToString()
                Else

                End If
                _ByteVal = CByte(_BytValAry(i) And &HF)
                If _ByteVal < 10 Then
                    _StrTmp &= _ByteVal.ToString()
                Else
                    If i = _BytValAry.GetUpperBound(0) Then
                        Select Case _ByteVal
                            Case &HC
                                _Dec = Decimal.Parse(_StrTmp) / 100
                            Case &HD
                                _Dec = Decimal.Parse(_StrTmp) / -100
                        End Select

                    Else

                    End If
                End If
            Next
            Return _Dec
        End Get
        Set(ByVal value As Decimal)
            Dim _ValStr As String
            Dim _ValBytAry As Byte()
            Dim i As Int32
            Dim _DecValue As Decimal = value

            ' Out-of-range values leave TimValue unchanged without any error.
            If _DecValue < -999999999.99D Then Exit Property
            If _DecValue > 999999999.99D Then Exit Property
            ' Scaling by 100 and truncating keeps exactly two decimals and drops the rest, so
            ' 1.239 becomes 123.
            Dim _DecTmp As Decimal = System.Math.Abs(Decimal.Multiply(value, 100L))
            _ValStr = Decimal.Truncate(_DecTmp).ToString()
            ' The sign letter follows the digits, and a leading 0 pads to even length so the
            ' letter lands in a low nibble: -12.34 gives "1234D", padded "01234D", stored as 01 23
            ' 4D. The second character of each pair is parsed as hex, which turns C and D into
            ' nibbles 12 and 13.
            If value < 0 Then _ValStr &= "D" Else _ValStr &= "C"
            If (_ValStr.Length / 2) <> (_ValStr.Length \ 2) Then _ValStr = "0" & _ValStr
            ' Twelve characters, eleven digits plus the sign in six bytes, is the largest encoding
            ' accepted.
            If _ValStr.Length > 12 Then Exit Property
            ReDim _ValBytAry(_ValStr.Length \ 2 - 1)
            For i = 0 To _ValStr.Length - 1 Step 2
                _ValBytAry(i \ 2) = CByte(Byte.Parse(_ValStr.Substring(i, 1)) * 16)
                _ValBytAry(i \ 2) += Byte.Parse(_ValStr.Substring(i + 1, 1), NumberStyles.AllowHexSpecifier)
            Next
            TimValue = _ValBytAry

        End Set
    End Property
End Class
<Serializable()> Public Class IxlaLinBcdUnsigned
    Inherits QuavitoTimBaseObject

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Tag As Int32, ByVal Value As Decimal)
        TimTag = CByte(Tag)
        DecValue = Value
    End Sub
    Public Sub New(ByVal Tag As Byte, ByVal Value As Decimal)
        TimTag = Tag
        DecValue = Value
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Value As Decimal)
        TimTag = Tag
        DecValue = Value
    End Sub

    Public Sub New(ByVal Tag As Int32, ByVal Value As String)
        TimTag = CByte(Tag)
        StrValue = Value
     End Sub
    Public Sub New(ByVal Tag As Byte, ByVal Value As String)
        TimTag = Tag
        StrValue = Value
    End Sub
    Public Sub New(ByVal Tag As TimTags, ByVal Value As String)
        TimTag = Tag
        StrValue = Value
    End Sub

    Public Property DecValue() As Decimal
        Get
            Dim _ByteVal As Byte
            Dim _StrTmp As String
            Dim _BytValAry As Byte()
            _BytValAry = TimValue
            _ByteVal = 0
            _StrTmp = String.Empty

            ' All decimal nibbles are concatenated with no scaling or sign, so 01 23 45 reads as
            ' 12345; an empty value gives an empty string and Decimal.Parse throws.
            For i As Int32 = _BytValAry.GetLowerBound(0) To _BytValAry.GetUpperBound(0)
                _ByteVal = CByte(_BytValAry(i) \ 16)
                If _ByteVal < 10 Then _StrTmp &= _ByteVal.ToString()
                _ByteVal = CByte(_BytValAry(i) And &HF)
                If _ByteVal < 10 Then _StrTmp &= _ByteVal.ToString()
             Next
            Return Decimal.Parse(_StrTmp)
        End Get
        Set(ByVal value As Decimal)
            Dim _DecTmp As Decimal = value
            Dim _ValStr As String
            Dim _ValBytAry As Byte()
            ' Negatives and values above 99999999 are ignored and TimValue stays as it was; the
            ' limit is checked before truncation, and fractions are then dropped, so 12.7 stores
            ' 12.
            If _DecTmp < 0 Then Exit Property
            If _DecTmp > 99999999 Then Exit Property
            _DecTmp = Decimal.Truncate(System.Math.Abs(value))
            _ValStr = _DecTmp.ToString()
            ' Pads to an even digit count so the digits pair into bytes: 12345 becomes "012345",
            ' stored as 01 23 45, four bytes at most.
            If (_ValStr.Length / 2) <> (_ValStr.Length \ 2) Then _ValStr = "0" & _ValStr
            If _ValStr.Length > 8 Then Exit Property

            ReDim _ValBytAry(_ValStr.Length \ 2 - 1)
            For i As Int32 = 0 To _ValStr.Length - 1 Step 2
                _ValBytAry(i \ 2) = CByte(Byte.Parse(_ValStr.Substring(i, 1)) * 16)
                _ValBytAry(i \ 2) += Byte.Parse(_ValStr.Substring(i + 1, 1), NumberStyles.AllowHexSpecifier)
            Next
            TimValue = _ValBytAry
        End Set
    End Property
    Public Property StrValue() As String
        Get
            Return DecValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            ' Parsed with the current culture, while the getter and ToString format with the
            ' invariant culture, so separators can differ between the two directions.
            DecValue = Decimal.Parse(value)
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return DecValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
