' Holds one parameter as a name, a type code and the value as text, written as name|type|value
' with the type as two hex digits. Values enter by parsing a line (ParseParamLine), through the
' ParamValue setter, which takes the type code from the value's runtime type, or through
' SetStringData and SetBinaryData with an explicit code. Each path fills _ParamVal and _DataType,
' which GetParamLine writes back out and the ParamValue getter turns back into a .NET value.
' Numbers are written with the invariant culture, dates with a German-culture pattern, and binary
' data and some string encodings as Base64. For the String, StringUtf8 and StringUtf7 codes,
' ParseParamLine leaves decoded text in _ParamVal, while SetStringData leaves Base64 there.
Imports System.Text
Namespace Server.DataClasses
Public Class TmxSvrCtrlParam
    ' ** N. B Daten-Struktur:
    ' 
    ' WeltenorCrypt.Parameter("<ParamName>|<KsTLVDataType[Hex]>|<ParamData>")
    '
    Private Const SEPARATOR As String = "|"
    '
    Private _DataType As Byte    ' Data-Type of Value (@see: KS_TLV_Bin_DataTypes)
    Private _ParamName As String = String.Empty
    Private _ParamVal As String = String.Empty
    '
    Public Sub New()
    End Sub
    '
    Public Sub New(ByVal DataLine As String)
        ' The parse result is ignored, so a malformed line leaves the fields at their defaults or
        ' partly set.
        ParseParamLine(DataLine)
    End Sub
    '
    Public Sub New(ByVal Name As String, ByVal Value As Object)
        ParamName = Name
        ' Goes through the ParamValue setter, so the type code follows the runtime type of Value
        ' and an unsupported type throws InvalidCastException.
        ParamValue = Value
    End Sub
    '
    Public Sub New(ByVal Name As String, ByVal Value As String, ByVal DataType As Byte)
        ParamName = Name
        SetStringData(Value, DataType)
    End Sub
    '
    Public Sub New(ByVal Name As String, ByVal Value() As Byte, ByVal DataType As Byte)
        ParamName = Name
        SetBinaryData(Value, DataType)
    End Sub
    '
    Public Sub New(ByVal Name As String, ByVal Value As Object, ByVal DataType As Byte)
        ParamName = Name
        ' Binary codes need a Byte array (DirectCast throws otherwise) and string codes need a
        ' String; for any other code the DataType argument is not used and the setter picks the
        ' code from the value's type.
        Select Case DataType
            Case KS_TLV_Bin_DataTypes.Undefined, KS_TLV_Bin_DataTypes.TmxBinary
                SetBinaryData(DirectCast(Value, Byte()), DataType)
            Case KS_TLV_Bin_DataTypes.String, KS_TLV_Bin_DataTypes.StringUnitycode, _
                 KS_TLV_Bin_DataTypes.StringOem, KS_TLV_Bin_DataTypes.StringUtf8, _
                 KS_TLV_Bin_DataTypes.StringUtf7, KS_TLV_Bin_DataTypes.Base64
                SetStringData(CType(Value, String), DataType)
            Case Else
                ParamValue = Value
        End Select
    End Sub
    '
    ' <ParamName>|<KsTLVDataType[Hex]>|<ParamData>          ' Directly base64-codierte Daten!
    '
    Public Function GetParamLine() As String
        ' GetFnctDataString catches this exception and returns an empty string.
        If _ParamName.Length = 0 Then
            Throw New ApplicationException("No parametername")
        End If
        ' Example: name "Count" set through ParamValue with the Integer 5 gives "Count|06|5", 06
        ' being the integer code from the conversion table.
        Return _ParamName.Trim() & SEPARATOR & _
               _DataType.ToString("X2") & SEPARATOR & _
               _ParamVal
    End Function
    '
    Public Function ParseParamLine(ByVal Line As String) As Boolean
        ' Returns False for fewer than two fields, a type that is not hex or above FF, or a value
        ' that is not valid Base64 where decoding is needed; fields set before the failure stay
        ' set. A value must not contain |, since only the third field is kept.
        Try
            Line = Line.Trim()
            Dim parts() As String = Line.Split(SEPARATOR.ToCharArray())
            If parts.Length < 2 Then
                Return False
            Else
                _ParamName = parts(0).Trim()
                ' HexNumber accepts "0d" and "0D" but not a "0x" prefix.
                _DataType = Byte.Parse(parts(1).Trim(), Globalization.NumberStyles.HexNumber)
                If parts.Length > 2 Then
                    _ParamVal = parts(2).Trim()
                Else
                    _ParamVal = String.Empty
                End If
                '-- decode Paramvalue into String, if necessary --------------------------
                Select Case _DataType
                    Case KS_TLV_Bin_DataTypes.String
                        Dim Enc As Encoding = New UnicodeEncoding()
                        _ParamVal = Enc.GetString(Convert.FromBase64String(_ParamVal))
                    Case KS_TLV_Bin_DataTypes.StringUtf8
                        Dim Enc As Encoding = New UTF8Encoding()
                        _ParamVal = Enc.GetString(Convert.FromBase64String(_ParamVal))
                    Case KS_TLV_Bin_DataTypes.StringUtf7
                        Dim Enc As Encoding = New UTF7Encoding()
                        _ParamVal = Enc.GetString(Convert.FromBase64String(_ParamVal))
                End Select
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    '
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' True for any non-empty text; whether it parses as the stored type is not checked.
            Return (_ParamVal <> String.Empty)
        End Get
    End Property
    '
    Public ReadOnly Property DataType() As Byte
        Get
            Return _DataType
        End Get
    End Property
    '
    Public Property ParamName() As String
        Get
            Return _ParamName
        End Get
        Set(ByVal value As String)
            ' Concatenating with "" turns Nothing into an empty string before the trim.
            _ParamName = ("" & value).Trim()
        End Set
    End Property
    ' Datenkonvertierung:
    '                                   ' Set:
    ' - Byte Array          -> base64   : DataType 0x00
    ' - byte/sbyte          -> dec      : DataType 0x01/0x02 
    ' - ushort/short        -> dec      : DataType 0x03/0x04
    ' - uint/int            -> dec      : DataType 0x05/0x06
    ' - ulong/long          -> dec      : DataType 0x07/0x08
    ' - Single/Double       -> dec +Pkt.: DataType 0x09/0x0A
    ' - DateTime            -> text     : DataType 0x30
    ' - Decimal             -> dec +Pkt.: DataType 0x0C
    ' - Boolean             -> 1/0      : DataType 0x0D
    ' - String              -> text     : DataType 0x20
    ' 
    '                                   ' Get:
    ' - base64              -> Byte Array
    ' - dec                 -> byte/sbyte
    ' - dec                 -> ushort/short
    ' - dec                 -> uint/int
    ' - dec                 -> ulong/long
    ' - dec +Pkt.           -> Single/Double
    ' - text                -> String
    '
    Public Property ParamValue() As Object
        Get
            ' Empty text yields the type's zero or empty value; non-empty text that does not parse
            ' makes the Parse call throw to the caller. Numeric Parse calls with only NumberStyles
            ' use the current culture.
            With Me
                Select Case ._DataType
                    Case KS_TLV_Bin_DataTypes.Undefined
                        Return If(.IsValid, Convert.FromBase64String(._ParamVal), New Byte() {})
                    Case KS_TLV_Bin_DataTypes.Byte
                        Return If(.IsValid, Byte.Parse(._ParamVal, Globalization.NumberStyles.Number), Byte.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.sByte
                        Return If(.IsValid, SByte.Parse(._ParamVal, Globalization.NumberStyles.Number), SByte.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.uShort
                        Return If(.IsValid, UShort.Parse(._ParamVal, Globalization.NumberStyles.Number), UShort.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.Short
                        Return If(.IsValid, Short.Parse(._ParamVal, Globalization.NumberStyles.Number), Short.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.uInteger
                        Return If(.IsValid, UInteger.Parse(._ParamVal, Globalization.NumberStyles.Number), UInteger.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.Integer
                        Return If(.IsValid, Integer.Parse(._ParamVal, Globalization.NumberStyles.Number), Integer.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.uLong
                        Return If(.IsValid, ULong.Parse(._ParamVal, Globalization.NumberStyles.Number), ULong.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.Long
                        Return If(.IsValid, Long.Parse(._ParamVal, Globalization.NumberStyles.Number), Long.Parse("0"))
                    Case KS_TLV_Bin_DataTypes.Float
                        Return If(.IsValid, [Single].Parse(._ParamVal, Globalization.NumberStyles.Number), [Single].Parse("0"))
                    Case KS_TLV_Bin_DataTypes.Double
                        Return If(.IsValid, [Double].Parse(._ParamVal, Globalization.NumberStyles.Number), [Double].Parse("0"))
                    Case KS_TLV_Bin_DataTypes.DateTime, KS_TLV_Bin_DataTypes.DateTimeMs
                        ' Parses with the same German culture the setter uses for its dd.MM.yyyy
                        ' pattern; empty text yields the default Date, since the If gives Nothing
                        ' the Date type.
                        Return If(.IsValid, Date.Parse(._ParamVal, Globalization.CultureInfo.CreateSpecificCulture("de-DE")), Nothing)
                    Case KS_TLV_Bin_DataTypes.[Decimal]
                        ' Empty text yields 0, because Nothing takes the Decimal type in this If.
                        Return If(.IsValid, [Decimal].Parse(._ParamVal), Nothing)
                    Case KS_TLV_Bin_DataTypes.Bool
                        ' Only the exact text "1" is True; "0", "true" or any other text is False.
                        Return If(.IsValid, ._ParamVal.Equals("1"), False)
                    Case KS_TLV_Bin_DataTypes.String, _
                                 KS_TLV_Bin_DataTypes.StringUnitycode, _
                                 KS_TLV_Bin_DataTypes.StringOem, _
                                 KS_TLV_Bin_DataTypes.StringUtf8, _
                                 KS_TLV_Bin_DataTypes.StringAnsi
                        ' Returns the stored text unchanged, which is decoded text after
                        ' ParseParamLine but Base64 after SetStringData with String or StringUtf8.
                        Return ._ParamVal
                    Case KS_TLV_Bin_DataTypes.Base64
                        Return ._ParamVal
                    Case KS_TLV_Bin_DataTypes.TmxBinary
                        ' No IsValid check here; empty text decodes to an empty array, while any
                        ' other text that is not Base64 throws.
                        Return Convert.FromBase64String(._ParamVal)
                    Case Else
                        Return Nothing
                End Select
            End With
        End Get
        Set(ByVal value As Object)
            ' Each branch sets text and code together; a Byte array gets the Undefined code, not
            ' TmxBinary.
            If TypeOf value Is Byte() Then
                With Me
                    ._ParamVal = Convert.ToBase64String(DirectCast(value, Byte()))
                    ._DataType = KS_TLV_Bin_DataTypes.Undefined
                End With
            ElseIf TypeOf value Is Byte Then    ' - byte -> dec      : DataType 0x01 
                With Me
                    ._ParamVal = CByte(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.Byte
                End With
            ElseIf TypeOf value Is SByte Then   ' - sbyte -> dec     : DataType 0x02
                With Me
                    ._ParamVal = CSByte(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.sByte
                End With
            ElseIf TypeOf value Is UShort Then  ' - ushort -> dec    : DataType 0x03
                With Me
                    ._ParamVal = CUShort(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.uShort
                End With
            ElseIf TypeOf value Is Short Then   ' - short -> dec     : DataType 0x04
                With Me
                    ._ParamVal = CShort(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.Short
                End With
            ElseIf TypeOf value Is UInteger Then    ' - uint -> dec   : DataType 0x05
                With Me
                    ._ParamVal = CUInt(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.uInteger
                End With
            ElseIf TypeOf value Is Integer Then ' - int -> dec       : DataType 0x06
                With Me
                    ._ParamVal = CInt(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.Integer
                End With
            ElseIf TypeOf value Is ULong Then   ' - ulong -> dec     : DataType 0x07
                With Me
                    ._ParamVal = CULng(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.uLong
                End With
            ElseIf TypeOf value Is Long Then    ' - long -> dec      : DataType 0x08
                With Me
                    ._ParamVal = CLng(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.Long
                End With
            ElseIf TypeOf value Is [Single] Then    ' - Single -> dec+Pkt: DataType 0x09
                With Me
                    ._ParamVal = CSng(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.Float
                End With
            ElseIf TypeOf value Is [Double] Then    ' - Double -> dec+Pkt: DataType 0x0A
                With Me
                    ._ParamVal = CDbl(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.Double
                End With
            ElseIf TypeOf value Is DateTime Then    ' - DateTime -> text : DataType 0x30
                With Me
                    ' Milliseconds are always written and the code is DateTimeMs; the getter reads
                    ' DateTime and DateTimeMs the same way.
                    ._ParamVal = CDate(value).ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
                    ._DataType = KS_TLV_Bin_DataTypes.DateTimeMs
                End With
            ElseIf TypeOf value Is [Decimal] Then   ' - Decimal -> dec+Pkt: DataType 0x0C
                With Me
                    ._ParamVal = CDec(value).ToString(Globalization.CultureInfo.InvariantCulture)
                    ._DataType = KS_TLV_Bin_DataTypes.[Decimal]
                End With
            ElseIf TypeOf value Is Boolean Then ' - Boolean -> 1/0   : DataType 0x0D
                ' Stored as "1" or "0", matching the getter's test for "1".
                If CBool(value) Then
                    _ParamVal = "1"
                Else
                    _ParamVal = "0"
                End If
                _DataType = KS_TLV_Bin_DataTypes.Bool
            ElseIf TypeOf value Is String Then  ' - Not needed.....
                With Me
                    ' Kept verbatim with the String code, whereas SetStringData with that code
                    ' stores UTF-16 bytes as Base64.
                    ._ParamVal = DirectCast(value, String)
                    ._DataType = KS_TLV_Bin_DataTypes.String
                End With
            Else
                ' A Nothing value reaches this line too and fails on GetType with a
                ' NullReferenceException.
                Throw New InvalidCastException("The type """ & value.GetType().Name & """ is not allowed here!")
            End If
        End Set
    End Property
    '
    Public Sub SetBinaryData(ByVal Data() As Byte, ByVal xDataType As Byte)
        ' Only the Undefined and TmxBinary codes are accepted; Nothing and an empty array both
        ' store empty text, which IsValid reports as False.
        If xDataType = KS_TLV_Bin_DataTypes.Undefined OrElse _
           xDataType = KS_TLV_Bin_DataTypes.TmxBinary Then
            '
            _DataType = xDataType
        Else
            Throw New ArgumentOutOfRangeException("Only values 0x00 and 0xFF allowed")
        End If
        If Data Is Nothing Then
            _ParamVal = String.Empty
        ElseIf Data.Length = 0 Then
            _ParamVal = String.Empty
        Else
            _ParamVal = Convert.ToBase64String(Data)
        End If
    End Sub
    '
    Public Sub SetStringData(ByVal Data As String, ByVal xDataType As Byte)
        ' Concatenation turns Nothing into an empty string so the encoders get a value.
        Data = String.Empty & Data
        Dim bData() As Byte = Nothing
        Select Case xDataType
            Case KS_TLV_Bin_DataTypes.String
                ' UnicodeEncoding is UTF-16 little-endian: "A" becomes bytes 41 00 and then
                ' "QQA=".
                Dim Enc As Encoding = New UnicodeEncoding()
                bData = Enc.GetBytes(Data)
                _ParamVal = Convert.ToBase64String(bData)
            Case KS_TLV_Bin_DataTypes.StringUnitycode, _
                 KS_TLV_Bin_DataTypes.Base64
                ' These codes store the text exactly as given, with no encoding step.
                _ParamVal = Data
            Case KS_TLV_Bin_DataTypes.StringOem
                _ParamVal = Data
            Case KS_TLV_Bin_DataTypes.StringUtf8
                Dim Enc As Encoding = New UTF8Encoding()
                bData = Enc.GetBytes(Data)
                _ParamVal = Convert.ToBase64String(bData)
            Case KS_TLV_Bin_DataTypes.StringUtf7
                Dim Enc As Encoding = New UTF7Encoding()
                bData = Enc.GetBytes(Data)
                _ParamVal = Convert.ToBase64String(bData)
            Case Else
                ' An unlisted code throws before either field changes, so the previous value and
                ' code are kept.
                Throw New ArgumentOutOfRangeException("Only values 0x00 and 0xFF allowed")
        End Select
        ' Set only after the value was stored, so the code always matches the text written above.
        _DataType = xDataType
    End Sub
End Class
End Namespace
