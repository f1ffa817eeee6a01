Option Explicit On
Option Strict On

Imports System.Math
Imports System.Array
Imports System.Convert

''' <summary>
''' Represents the BCD-Unsigned type in TIM environment
''' </summary>
''' <remarks></remarks>
''' <history>
''' 03.08.2008 Created
''' </history>
<Serializable()> _
Public Class IxlaLinBcdUnsigned
   Inherits IxlaLinInteger

    Public Shadows Property IntValue() As Integer
        Get
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    _
    Public Shadows Property TimTag() As Byte
        Get
        End Get
        Set(ByVal Value As Byte)

        End Set
    End Property


    ''' <summary>
    ''' Creates an empty instance
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">a well known TIM-Tag</param>
    ''' <param name="Value">content</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Integer, ByVal Value As Integer)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        Me.IntValue = Value
    End Sub

    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">a well known TIM-Tag</param>
    ''' <param name="Value">content</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As TimTags, ByVal Value As Integer)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        Me.IntValue = Value
    End Sub

    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">a well known TIM-Tag</param>
    ''' <param name="Value">content</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Byte, ByVal Value As Integer)
        MyBase.New()
        Me.TimTag = Tag
        Me.IntValue = Value
    End Sub

    Public Overridable Property DecValue() As Decimal
        Get
            Me._LastExcept = Nothing
            Try
                ' Reads the stored bytes as packed BCD, two digits per byte, most significant byte
                ' first. Example: 01 39 gives 139.
                Return New Decimal(BcdByteArrayToInt(MyBase.TimValue))
            Catch ex As Exception
                Me._LastExcept = ex
                Return 0
            End Try
        End Get
        Set(ByVal Value As Decimal)
            Me._LastExcept = Nothing
            Try
                ' CInt rounds half to even, e.g. 2.5 becomes 2. Values outside 0..999999 throw,
                ' and the stored value is then emptied.
                MyBase.TimValue = IntToBcdByteArray(CInt(Value))
            Catch ex As Exception
                Me._LastExcept = ex
                MyBase.TimValue = New Byte() {}
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets the integer value corresponding to the defined BCD value
    ''' </summary>
    ''' <param name="Value">BCD byte (0-99)</param>
    ''' <returns>valid BCD digit or -1 if invalid value passed</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Private Function BcdToInt(ByVal Value As Byte) As Integer
        _LastExcept = Nothing
        BcdToInt = -1
        Try
            ' Each nibble is checked via the two-digit hex text. A nibble A..F compares greater
            ' than "9" and yields -1. Example: 0x39 gives 39, 0x3A gives -1.
            If Value.ToString("X2").Substring(0, 1) > "9" Then Exit Function
            If Value.ToString("X2").Substring(1, 1) > "9" Then Exit Function
            ' Both hex digits are decimal here, so the hex text reads as the decimal value.
            BcdToInt = CInt(Value.ToString("X2"))
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Function

    ''' <summary>
    ''' Converts a BCD value array to an integer (as empty the maximum of 3 digits is used 00 00 89 will be 89, 01 39 will be 139
    ''' </summary>
    ''' <param name="Value">BCD value array</param>
    ''' <returns>converted integer value</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Private Function BcdByteArrayToInt(ByVal Value() As Byte) As Integer
        _LastExcept = Nothing
        BcdByteArrayToInt = -1
        Try
            ' Nothing, an empty array, or more than 3 bytes all give -1.
            If Value Is Nothing Then Exit Function
            If Value.Length = 0 Then Exit Function
            If Value.Length > 3 Then Exit Function
            If Value.Length = 3 Then
                ' Three bytes give up to six digits. Example: 12 34 56 gives 123456.
                If BcdToInt(Value(0)) < 0 OrElse BcdToInt(Value(1)) < 0 OrElse BcdToInt(Value(2)) < 0 Then Exit Function
                Return BcdToInt(Value(0)) * 10000 + BcdToInt(Value(1)) * 100 _
                          + BcdToInt(Value(2))
            ElseIf Value.Length = 2 Then
                If BcdToInt(Value(0)) < 0 OrElse BcdToInt(Value(1)) < 0 Then Exit Function
                Return BcdToInt(Value(0)) * 100 + BcdToInt(Value(1))
            ElseIf Value.Length = 1 Then
                Return BcdToInt(Value(0))
            Else
                Return 0
            End If
        Catch ex As Exception
            _LastExcept = ex
        End Try

    End Function

    Private Function IntToBcdByteArray(ByVal Value As Integer) As Byte()
        If Value < 0 OrElse Value > 999999 Then Throw New System.ArgumentOutOfRangeException("Value")
        Dim Digits As String = Value.ToString("D")
        If Digits.Length Mod 2 = 1 Then Digits = "0" & Digits
        Dim Result(Digits.Length \ 2 - 1) As Byte
        For i As Integer = 0 To Result.Length - 1
            Result(i) = Convert.ToByte(Digits.Substring(i * 2, 2), 16)
        Next
        Return Result
    End Function

End Class
