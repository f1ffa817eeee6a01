' Wraps a TLV element whose value is a four- or six-byte address, held in the base class's byte
' value and typed as AsciiIP. The constructors fix the data type and pass any given bytes through
' the checking Value setter before storing the tag. IPStr converts between the stored bytes and
' dotted decimal text. Callers may set either form and read back the other, and both setters apply
' the same four-or-six count rule.
Option Explicit On
Option Strict On
Namespace TLV
<System.Serializable()> Public Class DAPTLVAsciiIP
     Inherits DAP_BASE_TVL
#Region " Objektbezogenes Konstruktor-Verhalten"
     Public Sub New()
          MyBase.New(DapTlvDataTypes.AsciiIP)
     End Sub
     Public Sub New(ByVal Value As Byte())
          MyBase.New(DapTlvDataTypes.AsciiIP)
          Me.Value = Value
     End Sub
     Public Sub New(ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.AsciiIP)
          Me.TAGdec = TAG
     End Sub
     Public Sub New(ByVal Value As Byte(), ByVal TAG As Integer)
          MyBase.New(DapTlvDataTypes.AsciiIP)
          Me.Value = Value
          Me.TAGdec = TAG
     End Sub
#End Region
#Region " Objektbezogene Eigenschaften und Methoden"
     Public ReadOnly Property Datatype() As DapTlvDataTypes
          Get
               Return MyBase.Datatype
          End Get
     End Property
     ''' <summary>
     ''' Nothing skips the check and is stored. Otherwise only lengths 4 and 6 pass: an empty array,
     ''' or 3, 5 or 7 bytes, throws ArgumentOutOfRangeException before the base value is touched.
     ''' </summary>
     Public Overridable Shadows Property Value() As Byte()
          Get
               Return MyBase.Value
          End Get
          Set(ByVal Hashcode As Byte())
               If Hashcode Is Nothing Then
               Else
                    Select Case Hashcode.Length
                         Case Is < 4
                              Throw New ArgumentOutOfRangeException("DAPTLVAsciiIP.Value", "Less than four bytes count is not allowed!")
                         Case Is > 6
                              Throw New ArgumentOutOfRangeException("DAPTLVAsciiIP.Value", "No more than 6 bytes allowed!")
                         Case 5
                              Throw New ArgumentOutOfRangeException("DAPTLVAsciiIP.Value", "Only a number of four or six bytes is allowed")
                    End Select
               End If
               MyBase.Value = Hashcode
          End Set
     End Property
     Public Overridable Property IPStr() As String
          Get
               Try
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
                    ' Each dot-separated part becomes one byte, and the part count is checked as
                    ' in Value. Byte.Parse is not caught, so a part such as "256" throws
                    ' OverflowException. The stored value is replaced only after every part has
                    ' parsed.
                    Dim strArr() As String = Str.Split("."c)
                    Dim bytArr(strArr.Length - 1) As Byte
                    Select Case strArr.Length
                         Case Is < 4
                              Throw New ArgumentOutOfRangeException("DAPTLVAsciiIP.IPstr", "Less than four bytes count is not allowed!")
                         Case Is > 6
                              Throw New ArgumentOutOfRangeException("DAPTLVAsciiIP.IPstr", "No more than 6 bytes allowed!")
                         Case 5
                              Throw New ArgumentOutOfRangeException("DAPTLVAsciiIP.IPstr", "Only a number of four or six bytes is allowed")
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
