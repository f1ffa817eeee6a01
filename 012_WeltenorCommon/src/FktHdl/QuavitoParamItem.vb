Imports System.Globalization
Imports System.Text

Namespace FktHdl
''' <summary>
''' One named, typed parameter of a QuavitoParameters/TmxParameters collection, written as the
''' line "Name|Type|Value" (type as two hex digits of QuavitoParamDataTypes). Binary and string
''' values are carried as Base64 (strings in the encoding of their type), numbers as invariant
''' text, Boolean as 1/0 and dates as "dd.MM.yyyy HH:mm:ss.fff". Typed getters that cannot read
''' the value return the type's default and do not throw.
''' </summary>
<Serializable()> _
Public Class QuavitoParamItem

    Private Const cSEPARATOR As Char = "|"c
    Private Const cDATEFMT As String = "dd.MM.yyyy HH:mm:ss.fff"

    Private _Name As String = String.Empty
    Private _DataType As QuavitoParamDataTypes = QuavitoParamDataTypes.UnKnown
    Private _Value As String = String.Empty

#Region " Construction "
    Public Sub New()
    End Sub

    ''' <summary>Reads a line as written by MakeParamLine.</summary>
    Public Sub New(ByVal ParamLine As String)
        Dim Parts() As String = (String.Empty & ParamLine).Split(New Char() {cSEPARATOR}, 3)
        _Name = Parts(0).Trim()
        If Parts.Length > 1 Then _DataType = CType(Byte.Parse(Parts(1).Trim(), NumberStyles.AllowHexSpecifier), QuavitoParamDataTypes)
        If Parts.Length > 2 Then _Value = Parts(2).Trim()
    End Sub

    ''' <summary>The type follows the runtime type of Value.</summary>
    Public Sub New(ByVal Name As String, ByVal Value As Object)
        _Name = (String.Empty & Name).Trim()
        SetValue(Value, TypeOfValue(Value))
    End Sub

    Public Sub New(ByVal Name As String, ByVal Value As Object, ByVal DataType As QuavitoParamDataTypes)
        _Name = (String.Empty & Name).Trim()
        SetValue(Value, DataType)
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property ParameterName() As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>The value as text: strings decoded by the encoding of their type, other types as written.</summary>
    Public Property [String]() As String
        Get
            Dim Enc As Encoding = EncodingOf(_DataType)
            If Enc Is Nothing Then Return _Value
            Return Decode(Enc)
        End Get
        Set(ByVal value As String)
            SetValue(value, _DataType)
        End Set
    End Property

    Public ReadOnly Property StringASC() As String
        Get
            Return Decode(Encoding.ASCII)
        End Get
    End Property

    Public ReadOnly Property StringUTF8() As String
        Get
            Return Decode(Encoding.UTF8)
        End Get
    End Property

    Public Property StringUTF7() As String
        Get
            Return Decode(Encoding.UTF7)
        End Get
        Set(ByVal value As String)
            SetValue(value, QuavitoParamDataTypes.StrUTF7)
        End Set
    End Property

    Public Property [Boolean]() As Boolean
        Get
            Return _Value.Equals("1")
        End Get
        Set(ByVal value As Boolean)
            SetValue(value, QuavitoParamDataTypes.Boolean)
        End Set
    End Property

    Public Property Int32() As Integer
        Get
            Dim Val As Integer
            Integer.TryParse(_Value, NumberStyles.Integer, CultureInfo.InvariantCulture, Val)
            Return Val
        End Get
        Set(ByVal value As Integer)
            SetValue(value, QuavitoParamDataTypes.Int32)
        End Set
    End Property

    Public ReadOnly Property UInt64() As ULong
        Get
            Dim Val As ULong
            ULong.TryParse(_Value, NumberStyles.Integer, CultureInfo.InvariantCulture, Val)
            Return Val
        End Get
    End Property

    Public ReadOnly Property [Decimal]() As Decimal
        Get
            Dim Val As Decimal
            Decimal.TryParse(_Value, NumberStyles.Number, CultureInfo.InvariantCulture, Val)
            Return Val
        End Get
    End Property

    Public ReadOnly Property [Date]() As DateTime
        Get
            Dim Val As DateTime
            DateTime.TryParseExact(_Value, cDATEFMT, CultureInfo.InvariantCulture, DateTimeStyles.None, Val)
            Return Val
        End Get
    End Property
#End Region

#Region " Methods "
    Public Function MakeParamLine() As String
        Return _Name & cSEPARATOR & CByte(_DataType).ToString("X2") & cSEPARATOR & _Value
    End Function

    Private Sub SetValue(ByVal Value As Object, ByVal DataType As QuavitoParamDataTypes)
        Dim Inv As CultureInfo = CultureInfo.InvariantCulture
        Dim Enc As Encoding = EncodingOf(DataType)

        If Enc IsNot Nothing Then
            _Value = Convert.ToBase64String(Enc.GetBytes(String.Empty & Convert.ToString(Value, Inv)))
        Else
            Select Case DataType
                Case QuavitoParamDataTypes.ByteStream, QuavitoParamDataTypes.SerialObj, QuavitoParamDataTypes.TlvStruct
                    If TypeOf Value Is Byte() Then
                        _Value = Convert.ToBase64String(DirectCast(Value, Byte()))
                    Else
                        _Value = String.Empty & Convert.ToString(Value, Inv)
                    End If
                Case QuavitoParamDataTypes.Boolean
                    If Convert.ToBoolean(Value, Inv) Then _Value = "1" Else _Value = "0"
                Case QuavitoParamDataTypes.Date, QuavitoParamDataTypes.DateQUAVITO
                    _Value = Convert.ToDateTime(Value, Inv).ToString(cDATEFMT, Inv)
                Case QuavitoParamDataTypes.Single, QuavitoParamDataTypes.Double
                    _Value = Convert.ToDouble(Value, Inv).ToString("R", Inv)
                Case QuavitoParamDataTypes.Decimal
                    _Value = Convert.ToDecimal(Value, Inv).ToString(Inv)
                Case QuavitoParamDataTypes.Byte, QuavitoParamDataTypes.UInt16, QuavitoParamDataTypes.UInt32, QuavitoParamDataTypes.UInt64
                    _Value = Convert.ToUInt64(Value, Inv).ToString(Inv)
                Case QuavitoParamDataTypes.SByte, QuavitoParamDataTypes.Int16, QuavitoParamDataTypes.Int32, QuavitoParamDataTypes.Int64
                    _Value = Convert.ToInt64(Value, Inv).ToString(Inv)
                Case Else
                    _Value = (String.Empty & Convert.ToString(Value, Inv)).Trim()
            End Select
        End If
        _DataType = DataType
    End Sub

    Private Function Decode(ByVal Enc As Encoding) As String
        Try
            Return Enc.GetString(Convert.FromBase64String(_Value))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Shared Function EncodingOf(ByVal DataType As QuavitoParamDataTypes) As Encoding
        Select Case DataType
            Case QuavitoParamDataTypes.StrUnicode : Return Encoding.Unicode
            Case QuavitoParamDataTypes.StrAscii : Return Encoding.ASCII
            Case QuavitoParamDataTypes.StrIso8859 : Return Encoding.GetEncoding("iso-8859-1")
            Case QuavitoParamDataTypes.StrUTF8 : Return Encoding.UTF8
            Case QuavitoParamDataTypes.StrUTF7 : Return Encoding.UTF7
            Case Else : Return Nothing
        End Select
    End Function

    Private Shared Function TypeOfValue(ByVal Value As Object) As QuavitoParamDataTypes
        If TypeOf Value Is Byte() Then Return QuavitoParamDataTypes.ByteStream
        If TypeOf Value Is Byte Then Return QuavitoParamDataTypes.Byte
        If TypeOf Value Is SByte Then Return QuavitoParamDataTypes.SByte
        If TypeOf Value Is UShort Then Return QuavitoParamDataTypes.UInt16
        If TypeOf Value Is Short Then Return QuavitoParamDataTypes.Int16
        If TypeOf Value Is UInteger Then Return QuavitoParamDataTypes.UInt32
        If TypeOf Value Is Integer Then Return QuavitoParamDataTypes.Int32
        If TypeOf Value Is ULong Then Return QuavitoParamDataTypes.UInt64
        If TypeOf Value Is Long Then Return QuavitoParamDataTypes.Int64
        If TypeOf Value Is Single Then Return QuavitoParamDataTypes.Single
        If TypeOf Value Is Double Then Return QuavitoParamDataTypes.Double
        If TypeOf Value Is Decimal Then Return QuavitoParamDataTypes.Decimal
        If TypeOf Value Is Boolean Then Return QuavitoParamDataTypes.Boolean
        If TypeOf Value Is DateTime Then Return QuavitoParamDataTypes.Date
        If TypeOf Value Is String Then Return QuavitoParamDataTypes.StrUnicode
        Return QuavitoParamDataTypes.UnKnown
    End Function
#End Region

End Class
End Namespace
