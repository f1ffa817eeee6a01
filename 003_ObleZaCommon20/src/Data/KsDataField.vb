' Holds one named value as a line of text and reads it back as a typed value. SetValue turns a
' .NET value into a text form in _Data and records its kind in _ValueType. The Value property and
' the GetXxx functions turn that text back, choosing the parser by the kind. ToDataLine and
' FromDataLine write and read "name:data" lines. Only the name and the text form travel in a line,
' so after FromDataLine the caller must know the type and call the matching getter.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Text
Imports System.Data
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Data
  ''' <summary>
  ''' A single name/value pair. _Data always holds the encoded text, never the live value.
  ''' </summary>
  Public Class KsDataField
    ' - :- - Constants
    Private Const cSEP As String = ":"

#Region " Fields_____________________________________________________________________________________ "
    ''' <summary>
    ''' Kept trimmed and never Nothing by the Name setter. FromDataLine stores the decoded name
    ''' without trimming.
    ''' </summary>
    Private _Name As String = String.Empty
    ''' <summary>
    ''' Encoded form whose layout depends on _ValueType, for example "1" for True, invariant "1.5"
    ''' for a Double, or Base64 for strings, byte arrays and objects.
    ''' </summary>
    Private _Data As String = String.Empty
    ''' <summary>
    ''' Set only by SetValue. It stays UnknownOrEmpty for a field built from a data line, and the
    ''' Value getter then returns Nothing.
    ''' </summary>
    Private _ValueType As KsDataFieldValueType = KsDataFieldValueType.UnknownOrEmpty
#End Region

#Region " init "
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Any error from SetValue is swallowed here. Check DataValueType to see whether the value was
    ''' stored.
    ''' </summary>
    Public Sub New(Name As String, Value As Object)
      Me.Name = Name
      SetValue(Value, False)
    End Sub
    Public Sub New(DataLine As String)
      ' The Boolean result is dropped. A malformed line leaves the field empty or only partly
      ' filled.
      FromDataLine(DataLine)
    End Sub
#End Region ' init

#Region " Transfer "
    Public Overloads Function ToDataLine() As String
      ' The literal False is passed ByRef, so any error flag is lost and the caller only sees
      ' String.Empty.
      Return ToDataLine(False)
    End Function
    Public Overloads Function ToDataLine(ByRef HasError As Boolean) As String
      Try
        Dim sResult As String = String.Empty
        If String.IsNullOrEmpty(_Name) Then
          ' An empty name is written as the Base64 of a single space so the part before the
          ' separator is never blank. Reading it back gives a Name of " " rather than "".
          sResult = System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(" ")) & cSEP
        Else
          sResult = System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(_Name)) & cSEP
        End If
        If String.IsNullOrEmpty(_Data) Then
          ' A single space stands in for empty data. FromDataLine trims it back to "".
          sResult &= " "
        Else
          sResult &= _Data
        End If
        Return sResult
      Catch ex As Exception
        ' Sets the flag only on failure and never clears it, so the caller must start it at False.
        HasError = True
        Return String.Empty
      End Try
    End Function ' ToDataLine
    Public Overloads Function FromDataLine(Line As String) As Boolean
      Return FromDataLine(Line, False)
    End Function
    Public Overloads Function FromDataLine(Line As String, ByRef HasError As Boolean) As Boolean
      Try
        ' Returns -1 when the separator is missing. Substring(0, -1) then throws and the method
        ' returns False, leaving both fields unchanged.
        Dim iP As Integer = Line.IndexOf(cSEP)
        ' Both parts are trimmed, which drops the space written for empty data.
        _Name = Line.Substring(0, iP).Trim
        _Data = Line.Substring(iP + 1).Trim
        ' Decoded after _Data is assigned. Invalid Base64 therefore fails with _Data already
        ' updated and _Name holding the undecoded text.
        _Name = New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(_Name))
        Return True
      Catch ex As Exception
        HasError = True
        Return False
      End Try
    End Function ' FromDataLine
#End Region ' Transfer

#Region " props "
    Public Property Name As String
      Get
        Return _Name
      End Get
      Set(value As String)
        ' Concatenating with String.Empty turns Nothing into "" before Trim, so Trim never sees
        ' Nothing.
        _Name = (String.Empty & value).Trim()
      End Set
    End Property
    Public Property FieldRawData As String
      Get
        Return _Data
      End Get
      Set(value As String)
        ' Nothing becomes "". _ValueType is left as it was, so the new text must fit the current
        ' kind or the getters fall back to defaults.
        _Data = String.Empty & value
      End Set
    End Property
    Public ReadOnly Property DataValueType As KsDataFieldValueType
      Get
        Return _ValueType
      End Get
    End Property
#End Region ' props

#If SILVERLIGHT <> 1 Then
#Region " Stream "
    ' The form the client's gateway calls (019), without asking for the error flag.
    Public Sub SetValue(Value As Object)
      ' The literal False discards the error flag.
      SetValue(Value, False)
    End Sub
    Public Sub SetValue(Value As Object, ByRef HasError As Boolean)
      Try

        ' Select Case True runs the first branch whose TypeOf test holds. Nothing matches none of
        ' them and reaches Case Else.
        Select Case True
          Case TypeOf Value Is Boolean
            If CBool(Value) Then
              _Data = "1"
            Else
              _Data = "0"
            End If
            _ValueType = KsDataFieldValueType.Boolean

          Case TypeOf Value Is Byte
            _Data = CByte(Value).ToString
            _ValueType = KsDataFieldValueType.Byte

          Case TypeOf Value Is Byte()
            _Data = System.Convert.ToBase64String(DirectCast(Value, Byte()))
            _ValueType = KsDataFieldValueType.ByteArray

          Case TypeOf Value Is SByte
            _Data = CSByte(Value).ToString
            _ValueType = KsDataFieldValueType.SByte

          Case TypeOf Value Is Short
            _Data = CShort(Value).ToString
            _ValueType = KsDataFieldValueType.Int16

          Case TypeOf Value Is UShort
            _Data = CUShort(Value).ToString
            _ValueType = KsDataFieldValueType.UInt16

          Case TypeOf Value Is Integer
            _Data = CInt(Value).ToString
            _ValueType = KsDataFieldValueType.Int32

          Case TypeOf Value Is UInteger
            _Data = CUInt(Value).ToString
            _ValueType = KsDataFieldValueType.UInt32

          Case TypeOf Value Is Long
            _Data = CLng(Value).ToString
            _ValueType = KsDataFieldValueType.Int64

          Case TypeOf Value Is ULong
            _Data = CULng(Value).ToString
            _ValueType = KsDataFieldValueType.Uint64

          Case TypeOf Value Is Single
            _Data = CSng(Value).ToString(System.Globalization.CultureInfo.InvariantCulture())
            _ValueType = KsDataFieldValueType.Single

          Case TypeOf Value Is Double
            _Data = CDbl(Value).ToString(System.Globalization.CultureInfo.InvariantCulture())
            _ValueType = KsDataFieldValueType.Double

          Case TypeOf Value Is Decimal
            _Data = CDec(Value).ToString(System.Globalization.CultureInfo.InvariantCulture())
            _ValueType = KsDataFieldValueType.Decimal

          Case TypeOf Value Is System.DateTime
            ' ToBinary packs ticks and Kind into one Int64, so the Kind survives the round trip
            ' through GetDateTime.
            _Data = CDate(Value).ToBinary.ToString
            _ValueType = KsDataFieldValueType.DateTime

          Case TypeOf Value Is String
            ' Strings are stored as Base64 of their UTF-16 bytes, while names use UTF-8. For
            ' example, "A" gives the bytes 41 00 and the text "QQA=".
            _Data = System.Convert.ToBase64String((New System.Text.UnicodeEncoding).GetBytes(CStr(Value)))
            _ValueType = KsDataFieldValueType.String

          Case Else
            Try
              ' Any other type goes through BinaryFormatter. The type must be serializable, or the
              ' inner Catch clears the field.
              Dim bn As New BinaryFormatter()
              Dim ms As New MemoryStream()
              bn.Serialize(ms, Value)
              ' Setting the position is not needed, because ToArray copies the whole buffer
              ' whatever the position.
              ms.Position = 0
              _Data = System.Convert.ToBase64String(ms.ToArray())
              _ValueType = KsDataFieldValueType.Object
            Catch ex As Exception
              _ValueType = KsDataFieldValueType.UnknownOrEmpty
              _Data = String.Empty
              HasError = True
            End Try

        End Select
      Catch ex As Exception
        ' _Data keeps whatever it held before this call.
        _ValueType = KsDataFieldValueType.UnknownOrEmpty
        HasError = True
      End Try
    End Sub
    Public Property Value As Object
      Get
        Try
          ' Each getter swallows its own parse errors and returns that type's default. An Int32
          ' field holding "abc" therefore yields 0, not Nothing.
          Select Case _ValueType
            Case KsDataFieldValueType.Boolean
              Return GetBoolean()

            Case KsDataFieldValueType.Byte
              Return GetByte()

            Case KsDataFieldValueType.ByteArray
              Return GetBytes()

            Case KsDataFieldValueType.DateTime
              Return GetDateTime()

            Case KsDataFieldValueType.Decimal
              Return GetDecimal()

            Case KsDataFieldValueType.Double
              Return GetDouble()

            Case KsDataFieldValueType.Int16
              Return GetInt16()

            Case KsDataFieldValueType.Int32
              Return GetInt32()

            Case KsDataFieldValueType.Int64
              Return GetInt64()

            Case KsDataFieldValueType.Object
              Return GetObject()

            Case KsDataFieldValueType.SByte
              Return GetSByte()

            Case KsDataFieldValueType.Single
              Return GetSingle()

            Case KsDataFieldValueType.String
              Return GetString()

            Case KsDataFieldValueType.UInt16
              Return GetUInt16()

            Case KsDataFieldValueType.UInt32
              Return GetUInt32()

            Case KsDataFieldValueType.Uint64
              Return GetUInt64()

            Case Else
              Return Nothing
          End Select
        Catch ex As Exception
          Return Nothing
        End Try
      End Get
      Set(ByVal value As Object)
        SetValue(value, False)
      End Set
    End Property
    Public Function GetDbValue() As Object
      Return GetDbValue(True)
    End Function
    Public Function GetDbValue(WithDbNULL As Boolean) As Object
      Dim mObjVal As Object = Value
      ' With the default True, a missing value or empty data becomes DBNull.Value for use as a
      ' database parameter. With False, Nothing is returned as is.
      If (mObjVal Is Nothing And WithDbNULL = True) Then
        Return DBNull.Value
      ElseIf (String.IsNullOrEmpty(_Data) And WithDbNULL = True) Then
        Return DBNull.Value
      End If
      Return mObjVal
    End Function
    Public Function GetBoolean() As Boolean
      Try
        ' Only the exact text "1" is True. Any other text, including "", gives False.
        Return (_Data.Equals("1"))
      Catch ex As Exception
        Return False
      End Try
    End Function
    Public Function GetByte() As Byte
      Dim mRetVal As Byte
      ' The error flag is discarded, so a failed parse returns the type's default, here 0.
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetBytes() As Byte()
      ' Stays Nothing when the data is not valid Base64.
      Dim mRetVal() As Byte = Nothing
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetSByte() As SByte
      Dim mRetVal As SByte
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetInt16() As Int16
      Dim mRetVal As Int16
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetUInt16() As UInt16
      Dim mRetVal As UInt16
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetInt32() As Int32
      Dim mRetVal As Int32
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetUInt32() As UInt32
      Dim mRetVal As UInt32
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetInt64() As Int64
      Dim mRetVal As Int64
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetUInt64() As UInt64
      Dim mRetVal As UInt64
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetSingle() As Single
      Dim mRetVal As Single
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetDouble() As Double
      Dim mRetVal As Double
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetDecimal() As Decimal
      Dim mRetVal As Decimal
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetDateTime() As Date
      Dim mRetVal As Date
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetString() As String
      ' Starts as String.Empty so that a decode failure returns "" rather than Nothing.
      Dim mRetVal As String = String.Empty
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    Public Function GetObject() As Object
      Dim mRetVal As Object = Nothing
      GetValue(mRetVal, False)
      Return mRetVal
    End Function
    ''' <summary>
    ''' In every GetValue overload, a failure leaves Value unchanged and sets HasError to True. None
    ''' of them resets HasError to False.
    ''' </summary>
    Public Overloads Sub GetValue(ByRef Value As Boolean, ByRef HasError As Boolean)
      Try
        Value = (_Data.Equals("1"))
      Catch eX As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Byte, ByRef HasError As Boolean)
      Try
        ' Parses with the current culture. The setter also wrote integer types with the current
        ' culture, so reading and writing on the same machine agree.
        Value = Byte.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Byte(), ByRef HasError As Boolean)
      Try
        Value = System.Convert.FromBase64String(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As SByte, ByRef HasError As Boolean)
      Try
        Value = SByte.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Int16, ByRef HasError As Boolean)
      Try
        Value = Int16.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As UInt16, ByRef HasError As Boolean)
      Try
        Value = UInt16.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Int32, ByRef HasError As Boolean)
      Try
        Value = Int32.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As UInt32, ByRef HasError As Boolean)
      Try
        Value = UInt32.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Int64, ByRef HasError As Boolean)
      Try
        Value = Int64.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As UInt64, ByRef HasError As Boolean)
      Try
        Value = UInt64.Parse(_Data)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Single, ByRef HasError As Boolean)
      Try
        ' Uses the invariant culture to match SetValue, so "1.5" parses the same on a machine
        ' whose decimal separator is a comma.
        Value = Single.Parse(_Data, System.Globalization.CultureInfo.InvariantCulture())
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Double, ByRef HasError As Boolean)
      Try
        Value = Double.Parse(_Data, System.Globalization.CultureInfo.InvariantCulture())
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Decimal, ByRef HasError As Boolean)
      Try
        Value = Decimal.Parse(_Data, System.Globalization.CultureInfo.InvariantCulture())
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Date, ByRef HasError As Boolean)
      Try
        ' Reverses ToBinary. The text must be the Int64 written by SetValue, not a formatted date.
        Value = Date.FromBinary(Int64.Parse(_Data))
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As String, ByRef HasError As Boolean)
      Try
        ' Must use UnicodeEncoding to match SetValue. Decoding those bytes as UTF-8 would give
        ' other text.
        Value = (New System.Text.UnicodeEncoding).GetString(System.Convert.FromBase64String(_Data))
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    Public Overloads Sub GetValue(ByRef Value As Object, ByRef HasError As Boolean)
      Try

        Dim bn As New BinaryFormatter()
        ' The stream is built over the decoded bytes and already starts at position 0.
        Dim ms As New MemoryStream(System.Convert.FromBase64String(_Data))
        ms.Position = 0
        Value = bn.Deserialize(ms)
      Catch ex As Exception
        HasError = True
      End Try
    End Sub
    ''' <summary>
    ''' Overridable hook. The base class reports no conversion by setting IsOk to False and
    ''' returning Nothing.
    ''' </summary>
    Protected Overridable Function ToSpecialObj(ByRef IsOk As Boolean) As Object
      IsOk = False
      Return Nothing
    End Function
    ''' <summary>
    ''' Base implementation accepts nothing and returns False. A derived class decides what it
    ''' takes.
    ''' </summary>
    Protected Overridable Function FromSpecialObj(DtaObj As Object) As Boolean
      Return False
    End Function
#End Region ' Stream
#End If


  End Class ' KsDataField.vb
End Namespace
