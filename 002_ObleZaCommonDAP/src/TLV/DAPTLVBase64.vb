' Defines six TLV element types that all keep their payload in the base class's byte value. They
' differ in the data type passed to the base constructor and in how Value maps to those bytes:
' Base64 text, UTF-16 text, raw bytes, a 16-byte hash with a hex view, or a four-or-six byte
' address with a dotted decimal view. In every class the value-taking constructors go through the
' shadowing Value setter, so its checks and conversions apply, and the tag is set afterwards.
Option Explicit On
Option Strict On
Imports System.Text
Namespace TLV
''' <summary>
''' Stores the decoded bytes; the Base64 form exists only at the property boundary.
''' </summary>
<System.Serializable()> Public Class DAPTLVBase64String
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.Base64String)
     End Sub
     Public Sub New(ByVal Value As String)
          MyBase.New(DapTlvDataTypes.Base64String)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64String)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As String, ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64String)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public Shadows ReadOnly Property DataType() As DapTlvDataTypes
          Get
               Return MyBase.DataType
          End Get
     End Property
     ''' <summary>
     ''' Benutzerdefiniert auszuwertender Wert
     ''' </summary>
     ''' <value>Aus dem Base64-Value Bereich generierte String</value>
     ''' <returns>Der Inhalt des Base64-Codierten Value Bereichs</returns>
     ''' <remarks></remarks>
     Public Overridable Shadows Property Value() As String
          Get
               ' Encodes the stored bytes on every read, e.g. bytes {1,2,3} give "AQID". With
               ' nothing stored, Convert throws ArgumentNullException, which is caught, so an
               ' empty string is returned both for no value and for an empty array.
               Try
                    Return Convert.ToBase64String(MyBase.Value)
               Catch ex As Exception
                    Return ""
               End Try
          End Get
          Set(ByVal Str As String)
               ' Nothing clears the stored bytes; any other text is decoded. Text that is not
               ' valid Base64 throws FormatException out of the setter, and out of the
               ' value-taking constructors, without changing the stored bytes.
               If Str Is Nothing Then
                    MyBase.Value = Nothing
               Else
                    MyBase.Value = Convert.FromBase64String(Str)
               End If
          End Set
     End Property
#End Region
End Class
''' <summary>
''' Plain byte payload: Value reads and writes the base bytes with no check or conversion, so
''' Nothing and arrays of any length are accepted.
''' </summary>
<System.Serializable()> Public Class DAPTLVBase64Binary
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.Base64Binary)
     End Sub
     Public Sub New(ByVal Value As Byte())
          MyBase.New(DapTlvDataTypes.Base64Binary)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64Binary)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As Byte(), ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64Binary)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public Shadows ReadOnly Property Datatype() As DapTlvDataTypes
          Get
               Return MyBase.DataType
          End Get
     End Property
     ''' <summary>
     ''' Benutzerdefiniert auszuwertender Wert
     ''' </summary>
     ''' <value>Bytearray direkt auslesbar</value>
     ''' <returns>Byte Array</returns>
     ''' <remarks></remarks>
     Public Overridable Shadows Property Value() As Byte()
          Get
               Return MyBase.Value
          End Get
          Set(ByVal Array As Byte())
               MyBase.Value = Array
          End Set
     End Property
#End Region
End Class
''' <summary>
''' Keeps text as UTF-16 little-endian bytes without a byte order mark, two bytes per character for
''' characters in the Basic Multilingual Plane.
''' </summary>
<System.Serializable()> Public Class DAPTLVBase64Unicode
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.Base64Unicode)
     End Sub
     Public Sub New(ByVal Value As String)
          MyBase.New(DapTlvDataTypes.Base64Unicode)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64Unicode)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As String, ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64Unicode)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public Shadows ReadOnly Property DataType() As DapTlvDataTypes
          Get
               Return MyBase.DataType
          End Get
     End Property
     ''' <summary>
     ''' Benutzerdefiniert auszuwertender Wert
     ''' </summary>
     ''' <value>String</value>
     ''' <returns>String</returns>
     ''' <remarks></remarks>
     Public Overridable Shadows Property Value() As String
               Get
                    ' Decodes the stored bytes on every read, e.g. {65,0,66,0} gives "AB". With
                    ' nothing stored, GetString throws and the catch returns an empty string
                    ' instead.
                    Try
                         ' Convert the image bytes into a string
                         Dim un As New UnicodeEncoding
                         Return un.GetString(MyBase.Value)
                    Catch ex As Exception
                         Return ""
                    End Try
               End Get
               Set(ByVal Str As String)
                    ' Nothing clears the bytes; otherwise "AB" is stored as {65,0,66,0}, so the
                    ' stored length is twice the character count for such text.
                    If Str Is Nothing Then
                         MyBase.Value = Nothing
                    Else
                         ' Convert the string into an image-bytes
                         Dim un As New UnicodeEncoding
                         MyBase.Value = un.GetBytes(Str)
                    End If
               End Set
     End Property
#End Region
End Class
''' <summary>
''' Holds a 16-byte hash. Only the Value setter enforces that size, so the parameterless and
''' tag-only constructors leave the value unset.
''' </summary>
<System.Serializable()> Public Class DAPTLVBase64Hash
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.Base64Hash)
     End Sub
     Public Sub New(ByVal Value As Byte())
          MyBase.New(DapTlvDataTypes.Base64Hash)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64Hash)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As Byte(), ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64Hash)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public Shadows ReadOnly Property Datatype() As DapTlvDataTypes
          Get
               Return MyBase.DataType
          End Get
     End Property
     ''' <summary>
     ''' Benutzerdefiniert auszuwertender Wert
     ''' </summary>
     ''' <value>Bytearray direkt auslesbar</value>
     ''' <returns>Byte Array</returns>
     ''' <remarks></remarks>
     Public Overridable Shadows Property Value() As Byte()
          Get
               Return MyBase.Value
          End Get
          Set(ByVal Hashcode As Byte())
               ' Any length other than 16 throws ApplicationException and keeps the previous
               ' value. Passing Nothing fails on Length with a NullReferenceException, because no
               ' Nothing check precedes it.
               If Hashcode.Length = 16 Then
                    MyBase.Value = Hashcode
               Else
                    Throw New System.ApplicationException("Länge des übergebenen Hashcodes paßt nicht!")
               End If
          End Set
     End Property
     ''' <summary>
     ''' Gibt den Hashcode als Zeichenketten-Stream zurück
     ''' </summary>
     ''' <value></value>
     ''' <returns></returns>
     ''' <remarks></remarks>
     Public ReadOnly Property HashcodeString() As String
          Get
               ' Hex returns uppercase digits without a leading zero, so each byte is padded to
               ' two characters. For example {10,255} becomes "0AFF", and a 16-byte hash yields 32
               ' characters. With nothing stored, the loop throws and an empty string is returned.
               Try
                    Dim tmpRes As String = ""
                    Dim bytTmp As Byte
                    For Each bytTmp In MyBase.Value
                         tmpRes &= Hex(bytTmp).PadLeft(2, "0"c)
                    Next
                    Return tmpRes
               Catch ex As Exception
                    Return ""
               End Try
          End Get
     End Property
#End Region
End Class
''' <summary>
''' Uses the same UTF-16 storage and conversion as DAPTLVBase64Unicode but is tagged with the
''' Base64IPuc data type.
''' </summary>
<System.Serializable()> Public Class DAPTLVBase64IPuc
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.Base64IPuc)
     End Sub
     Public Sub New(ByVal Value As String)
          MyBase.New(DapTlvDataTypes.Base64IPuc)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64IPuc)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As String, ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64IPuc)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public Shadows ReadOnly Property DataType() As DapTlvDataTypes
          Get
               Return MyBase.DataType
          End Get
     End Property
     ''' <summary>
     ''' Benutzerdefiniert auszuwertender Wert
     ''' </summary>
     ''' <value>String</value>
     ''' <returns>String</returns>
     ''' <remarks></remarks>
     Public Overridable Shadows Property Value() As String
          Get
               Try
                    ' Convert the image bytes into a string
                    Dim un As New UnicodeEncoding
                    Return un.GetString(MyBase.Value)
               Catch ex As Exception
                    Return ""
               End Try
          End Get
          Set(ByVal Str As String)
               If Str Is Nothing Then
                    MyBase.Value = Nothing
               Else
                    ' Convert the string into an image-bytes
                    Dim un As New UnicodeEncoding
                    MyBase.Value = un.GetBytes(Str)
               End If
          End Set
     End Property
#End Region
End Class
''' <summary>
''' Address value handled like DAPTLVAsciiIP but tagged Base64IP: Value checks the byte count and
''' IPStr offers the dotted decimal view.
''' </summary>
<System.Serializable()> Public Class DAPTLVBase64IP
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.Base64IP)
     End Sub
     Public Sub New(ByVal Value As Byte())
          MyBase.New(DapTlvDataTypes.Base64IP)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64IP)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As Byte(), ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.Base64IP)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public Shadows ReadOnly Property Datatype() As DapTlvDataTypes
          Get
               Return MyBase.DataType
          End Get
     End Property
     ''' <summary>
     ''' Benutzerdefiniert auszuwertender Wert
     ''' </summary>
     ''' <value></value>
     ''' <returns></returns>
     ''' <remarks></remarks>
     Public Overridable Shadows Property Value() As Byte()
          Get
               Return MyBase.Value
          End Get
          Set(ByVal Hashcode As Byte())
               ' Nothing skips the check and is stored. Lengths 4 and 6 pass; every other length
               ' throws ArgumentOutOfRangeException before the base value changes, and 5 bytes is
               ' caught by the explicit Case 5.
               If Hashcode Is Nothing Then
               Else
                    Select Case Hashcode.Length
                         Case Is < 4
                              Throw New ArgumentOutOfRangeException("DAPTLVBase64IP.Value", "Less than four bytes count is not allowed!")
                         Case Is > 6
                              Throw New ArgumentOutOfRangeException("DAPTLVBase64IP.Value", "No more than 6 bytes allowed!")
                         Case 5
                              Throw New ArgumentOutOfRangeException("DAPTLVBase64IP.Value", "Only a number of four or six bytes is allowed")
                    End Select
               End If
               MyBase.Value = Hashcode
          End Set
     End Property
     Public Overridable Shadows Property IPStr() As String
          Get
               Try
                    ' Builds "a.b.c.d" by appending each byte and a dot, then cutting the final
                    ' dot. An unset or empty value makes the loop or Substring(0, -1) throw, and
                    ' the catch returns an empty string.
                    Dim sRtn As String = ""
                    Dim bt As Byte
                    For Each bt In MyBase.Value
                         sRtn &= bt.ToString & "."
                    Next
                    Return sRtn.Substring(0, sRtn.Length - 1)
               Catch ex As Exception
                    Return ""
               End Try
          End Get
          Set(ByVal Str As String)
               If Str Is Nothing Then
                    MyBase.Value = Nothing
               Else
                    ' "10.0.0.1.2.3" splits into six parts and six bytes. A trailing dot adds an
                    ' empty part that Byte.Parse rejects with an uncaught FormatException. The
                    ' stored value changes only after every part has parsed.
                    Dim strArr() As String = Str.Split("."c)
                    Dim bytArr(strArr.Length - 1) As Byte
                    Select Case strArr.Length
                         Case Is < 4
                              Throw New ArgumentOutOfRangeException("DAPTLVBase64IP.IPstr", "Less than four bytes count is not allowed!")
                         Case Is > 6
                              Throw New ArgumentOutOfRangeException("DAPTLVBase64IP.IPstr", "No more than 6 bytes allowed!")
                         Case 5
                              Throw New ArgumentOutOfRangeException("DAPTLVBase64IP.IPstr", "Only a number of four or six bytes is allowed")
                    End Select
                    Dim Cntr As Integer
                    For Cntr = 0 To strArr.GetUpperBound(0)
                         bytArr(Cntr) = Byte.Parse(strArr(Cntr))
                    Next
                    MyBase.Value = bytArr
               End If
          End Set
     End Property
#End Region
End Class
End Namespace
