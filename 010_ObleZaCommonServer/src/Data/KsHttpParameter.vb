' Wraps one named HTTP parameter whose value is kept only as a string, with typed properties that
' convert to and from that string. Every typed setter formats with the invariant culture and every
' typed getter parses the same way, so a value written through one property reads back through the
' matching one. Getters swallow parse failures and return zero, False or DateTime.MinValue instead
' of throwing. The constructors choose a typed setter by argument type, and ToUrlStr and
' FromUrlStr turn the name and value into a URL-encoded name=value pair and back.
Option Explicit On
Option Strict On

Imports System
Imports System.Globalization
Imports System.Web

Namespace Data

    Public Class KsHttpParameter

        ''' <summary>
        ''' Shared by the typed getters and setters so the stored text does not depend on the
        ''' thread's culture; e.g. 1.5 is stored as "1.5", never "1,5".
        ''' </summary>
        Private _CI As CultureInfo = CultureInfo.InvariantCulture
        ''' <summary>
        ''' Stays empty when no name is given, which makes ToUrlStr emit the value alone.
        ''' </summary>
        Private _Name As String = String.Empty
        ''' <summary>
        ''' The only storage for the value; the typed properties are views over it, so setting one
        ''' replaces what every other property reads.
        ''' </summary>
        Private _ValStr As String = String.Empty

        Public Sub New()

        End Sub

        Public Sub New(ByVal Value As Boolean)
            Me.BoolVal = Value
        End Sub

        Public Sub New(ByVal Value As Byte)
            Me.ByteVal = Value
        End Sub

        Public Sub New(ByVal Value As SByte)
            Me.SByteVal = Value
        End Sub

        Public Sub New(ByVal Value As Short)
            Me.Int16Val = Value
        End Sub

        Public Sub New(ByVal Value As Integer)
            Me.Int32Val = Value
        End Sub

        Public Sub New(ByVal Value As Long)
            Me.Int64Val = Value
        End Sub

        Public Sub New(ByVal Value As UShort)
            Me.UInt16Val = Value
        End Sub

        Public Sub New(ByVal Value As UInteger)
            Me.UInt32Val = Value
        End Sub

        Public Sub New(ByVal Value As ULong)
            Me.UInt64Val = Value
        End Sub

        Public Sub New(ByVal Value As Single)
            Me.SingleVal = Value
        End Sub

        Public Sub New(ByVal Value As Double)
            Me.DoubleVal = Value
        End Sub

        Public Sub New(ByVal Value As Decimal)
            Me.DecimalVal = Value
        End Sub

        Public Sub New(ByVal Value As DateTime)
            Me.DateVal = Value
        End Sub

        Public Sub New(ByVal Value As String)
            Me.ValueString = Value
        End Sub

        Public Sub New(ByVal Value As Boolean, ByVal Name As String)
            Me.BoolVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Byte, ByVal Name As String)
            Me.ByteVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As SByte, ByVal Name As String)
            Me.SByteVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Short, ByVal Name As String)
            Me.Int16Val = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Integer, ByVal Name As String)
            Me.Int32Val = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Long, ByVal Name As String)
            Me.Int64Val = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As UShort, ByVal Name As String)
            Me.UInt16Val = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As UInteger, ByVal Name As String)
            Me.UInt32Val = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As ULong, ByVal Name As String)
            Me.UInt64Val = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Single, ByVal Name As String)
            Me.SingleVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Double, ByVal Name As String)
            Me.DoubleVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As Decimal, ByVal Name As String)
            Me.DecimalVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As DateTime, ByVal Name As String)
            Me.DateVal = Value
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Value As String, ByVal Name As String)
            Me.ValueString = Value
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' Chooses the typed setter from the boxed runtime type; the checks are exact type tests
        ''' that never overlap, so their order does not matter. Nothing fails every test and throws
        ''' ApplicationException, as does any other type such as Char, rather than storing its text.
        ''' </summary>
        Public Sub New(ByVal Value As Object)
            If TypeOf Value Is Boolean Then
                Me.BoolVal = CType(Value, Boolean)
            ElseIf TypeOf Value Is Byte Then
                Me.ByteVal = CType(Value, Byte)
            ElseIf TypeOf Value Is SByte Then
                Me.SByteVal = CType(Value, SByte)
            ElseIf TypeOf Value Is Short Then
                Me.Int16Val = CType(Value, Short)
            ElseIf TypeOf Value Is Integer Then
                Me.Int32Val = CType(Value, Integer)
            ElseIf TypeOf Value Is Long Then
                Me.Int64Val = CType(Value, Long)
            ElseIf TypeOf Value Is UShort Then
                Me.UInt16Val = CType(Value, UShort)
            ElseIf TypeOf Value Is UInteger Then
                Me.UInt32Val = CType(Value, UInteger)
            ElseIf TypeOf Value Is ULong Then
                Me.UInt64Val = CType(Value, ULong)
            ElseIf TypeOf Value Is Single Then
                Me.SingleVal = CType(Value, Single)
            ElseIf TypeOf Value Is Double Then
                Me.DoubleVal = CType(Value, Double)
            ElseIf TypeOf Value Is Decimal Then
                Me.DecimalVal = CType(Value, Decimal)
            ElseIf TypeOf Value Is DateTime Then
                Me.DateVal = CType(Value, DateTime)
            ElseIf TypeOf Value Is String Then
                Me.ValueString = CType(Value, String)
            Else
                Throw New ApplicationException("Unsupported valuetype!")
            End If
        End Sub

        ''' <summary>
        ''' Same dispatch as the single-argument object constructor, with the name applied
        ''' afterwards. A call with two String arguments binds to the (Value, Name) string overload
        ''' instead, because it matches without widening, so New("a", "b") yields value "a" and name
        ''' "b".
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Value As Object)
            If TypeOf Value Is Boolean Then
                Me.BoolVal = CType(Value, Boolean)
            ElseIf TypeOf Value Is Byte Then
                Me.ByteVal = CType(Value, Byte)
            ElseIf TypeOf Value Is SByte Then
                Me.SByteVal = CType(Value, SByte)
            ElseIf TypeOf Value Is Short Then
                Me.Int16Val = CType(Value, Short)
            ElseIf TypeOf Value Is Integer Then
                Me.Int32Val = CType(Value, Integer)
            ElseIf TypeOf Value Is Long Then
                Me.Int64Val = CType(Value, Long)
            ElseIf TypeOf Value Is UShort Then
                Me.UInt16Val = CType(Value, UShort)
            ElseIf TypeOf Value Is UInteger Then
                Me.UInt32Val = CType(Value, UInteger)
            ElseIf TypeOf Value Is ULong Then
                Me.UInt64Val = CType(Value, ULong)
            ElseIf TypeOf Value Is Single Then
                Me.SingleVal = CType(Value, Single)
            ElseIf TypeOf Value Is Double Then
                Me.DoubleVal = CType(Value, Double)
            ElseIf TypeOf Value Is Decimal Then
                Me.DecimalVal = CType(Value, Decimal)
            ElseIf TypeOf Value Is DateTime Then
                Me.DateVal = CType(Value, DateTime)
            ElseIf TypeOf Value Is String Then
                Me.ValueString = CType(Value, String)
            Else
                Throw New ApplicationException("Unsupported valuetype!")
            End If
            Me.Name = Name
        End Sub

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                ' Prefixing String.Empty turns Nothing into an empty string before Trim, so a null
                ' name never throws; surrounding spaces are dropped, e.g. " id " becomes "id".
                _Name = (String.Empty + value).Trim
            End Set
        End Property

        Public Property ValueString As String
            Get
                Return _ValStr
            End Get
            Set(ByVal value As String)
                ' Concatenation with String.Empty stores Nothing as an empty string, keeping
                ' _ValStr non-null for the getters and ToUrlStr.
                _ValStr = String.Empty + value
            End Set
        End Property

        Public Property BoolVal As [Boolean]
            Get
                If String.IsNullOrEmpty(_ValStr) Then Return False
                ' Accepts "true" and "wahr" in any letter case and exactly "1"; anything else,
                ' including "0", "yes" or " true" with a space, reads as False.
                Return _ValStr.ToUpper.Equals("TRUE") Or _ValStr.ToUpper.Equals("WAHR") Or _ValStr.Equals("1")
            End Get
            Set(ByVal value As [Boolean])
                ' Boolean.ToString writes "True" or "False", which the getter's upper-case
                ' comparison accepts, so a set value reads back unchanged.
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property ByteVal As [Byte]
            Get
                Try
                    ' Parse with only a provider uses the integer number style: surrounding
                    ' whitespace and a sign are allowed, but out-of-range text throws
                    ' OverflowException and empty or unparsable text throws FormatException. Both
                    ' end in 0, e.g. "300" reads as 0 here. The other integer getters follow the
                    ' same pattern with their own ranges.
                    Return [Byte].Parse(_ValStr, _CI)
                Catch ex As Exception
                    ' A stored "0" and unparsable text both give 0; check ValueString when the
                    ' difference matters.
                    Return 0
                End Try
            End Get
            Set(ByVal value As [Byte])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property SByteVal As [SByte]
            Get
                Try
                    ' "-129" or "128" overflows SByte and returns 0.
                    Return [SByte].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [SByte])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property Int16Val As [Int16]
            Get
                Try
                    Return [Int16].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [Int16])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property Int32Val As [Int32]
            Get
                Try
                    Return [Int32].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [Int32])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property Int64Val As [Int64]
            Get
                Try
                    Return [Int64].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [Int64])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property UInt16Val As [UInt16]
            Get
                Try
                    ' Unsigned getters return 0 for negative text such as "-1", because it lies
                    ' outside the range.
                    Return [UInt16].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [UInt16])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property UInt32Val As [UInt32]
            Get
                Try
                    Return [UInt32].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [UInt32])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property UInt64Val As [UInt64]
            Get
                Try
                    Return [UInt64].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [UInt64])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property SingleVal As [Single]
            Get
                Try
                    ' The floating-point style allows exponents and thousands separators, so
                    ' "1,000.5" reads as 1000.5 under the invariant culture.
                    Return [Single].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [Single])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property DoubleVal As [Double]
            Get
                Try
                    Return [Double].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As [Double])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property DecimalVal As [Decimal]
            Get
                Try
                    ' The number style allows thousands separators and a decimal point but no
                    ' exponent, so "1,000" reads as 1000 while "1E3" returns Decimal.Zero.
                    Return [Decimal].Parse(_ValStr, _CI)
                Catch ex As Exception
                    Return [Decimal].Zero
                End Try
            End Get
            Set(ByVal value As [Decimal])
                _ValStr = value.ToString(_CI)
            End Set
        End Property

        Public Property DateVal As DateTime
            Get
                Try
                    ' Reads only the RFC 1123 pattern that the setter writes. Text in any other
                    ' shape, including what SetDate writes with other formats, returns
                    ' DateTime.MinValue.
                    Return DateTime.ParseExact(_ValStr, "R", _CI)
                Catch ex As Exception
                    Dim tmp As New DateTime()
                    Return tmp
                End Try
            End Get
            Set(ByVal value As DateTime)
                ' The "R" pattern carries whole seconds only, so milliseconds are lost on a round
                ' trip through DateVal; the value is formatted as given, with no conversion to
                ' UTC.
                _ValStr = value.ToString("R", _CI)
            End Set
        End Property

        ''' <summary>
        ''' Exact parse with a caller-given pattern and culture, the counterpart of the
        ''' three-argument SetDate; a mismatch returns DateTime.MinValue.
        ''' </summary>
        Public Function GetDate(ByVal Format As String, ByVal CI As CultureInfo) As DateTime
            Try
                Return DateTime.ParseExact(_ValStr, Format, CI)
            Catch ex As Exception
                Dim tmp As New DateTime()
                Return tmp
            End Try
        End Function

        ''' <summary>
        ''' Lenient parse of any date shape the given culture understands.
        ''' </summary>
        Public Function GetDate(ByVal CI As CultureInfo) As DateTime
            Try
                Return DateTime.Parse(_ValStr, CI)
            Catch ex As Exception
                Dim tmp As New DateTime()
                Return tmp
            End Try
        End Function

        ''' <summary>
        ''' Uses the current thread culture, so the same stored text can read differently under
        ''' different culture settings; this pairs with the one-argument SetDate.
        ''' </summary>
        Public Function GetDate() As DateTime
            Try
                Return DateTime.Parse(_ValStr)
            Catch ex As Exception
                Dim tmp As New DateTime()
                Return tmp
            End Try
        End Function

        ''' <summary>
        ''' An invalid format string throws FormatException, which clears the value to an empty
        ''' string instead of keeping the old one.
        ''' </summary>
        Public Sub SetDate(ByVal [Date] As DateTime, ByVal Format As String, ByVal CI As CultureInfo)
            Try
                _ValStr = [Date].ToString(Format, CI)
            Catch ex As Exception
                _ValStr = String.Empty
            End Try
        End Sub

        ''' <summary>
        ''' Formats with the current thread culture, not the invariant one used by the typed
        ''' setters.
        ''' </summary>
        Public Sub SetDate(ByVal [Date] As DateTime, ByVal Format As String)
            Try
                _ValStr = [Date].ToString(Format)
            Catch ex As Exception
                _ValStr = String.Empty
            End Try
        End Sub

        ''' <summary>
        ''' Writes the current culture's default date and time text, which GetDate() can read back
        ''' under the same culture; DateVal cannot, since it expects "R".
        ''' </summary>
        Public Sub SetDate(ByVal [Date] As DateTime)
            Try
                _ValStr = [Date].ToString()
            Catch ex As Exception
                _ValStr = String.Empty
            End Try
        End Sub

        Public Function ToUrlStr() As String
            ' Without a name the output is just the encoded value, e.g. "a b" gives "a+b".
            If String.IsNullOrEmpty(_Name) Then Return HttpUtility.UrlEncode(_ValStr)
            ' UrlEncode turns spaces into "+" and "=" into "%3d", so an encoded name never holds a
            ' raw "=" and FromUrlStr can split at the first one; name "k" with value "x=y" gives
            ' "k=x%3dy".
            Return HttpUtility.UrlEncode(_Name) & "=" & HttpUtility.UrlEncode(_ValStr)
        End Function

        Public Function FromUrlStr(ByVal UrlStr As String) As Boolean
            Try
                ' Set up front so every path that leaves the Try normally reports success; only an
                ' exception, such as one from a Nothing argument, yields False.
                FromUrlStr = True
                ' Splits at the first "=", so "k=v=w" gives name "k" and value "v=w".
                Dim SepPos As Integer = UrlStr.IndexOf("=")
                If SepPos > -1 Then
                    ' Goes through the Name property, so the decoded name is also trimmed.
                    Name = HttpUtility.UrlDecode(UrlStr.Substring(0, SepPos))
                    _ValStr = HttpUtility.UrlDecode(UrlStr.Substring(SepPos + 1))
                Else
                    ' Without "=", the whole text becomes the value and the existing Name is kept
                    ' unchanged.
                    _ValStr = HttpUtility.UrlDecode(UrlStr)
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
