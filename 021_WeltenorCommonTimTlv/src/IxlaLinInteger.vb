Option Explicit On
Option Strict On

Imports System.Math
Imports System.Array
Imports System.Convert
Imports System.IO

''' <summary>
''' Defines the integer type in TIM environment
''' </summary>
''' <remarks></remarks>
''' <history>
''' 03.08.2008 Created
''' </history>
<Serializable()> _
Public Class IxlaLinInteger
    Inherits QuavitoTimBaseObject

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
    ''' Creates an instance with filled values
    ''' </summary>
    ''' <param name="Tag">TIM-Tag</param>
    ''' <param name="Value">Tag content</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Integer, ByVal Value As Integer)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        Me.IntValue = Value
    End Sub
    ''' <summary>
    '''  Creates an instance with filled values
    ''' </summary>
    ''' <param name="Tag">TIM-Tag</param>
    ''' <param name="Value">Tag content</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As TimTags, ByVal Value As Integer)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        Me.IntValue = Value
    End Sub
    ''' <summary>
    '''  Creates an instance with filled values
    ''' </summary>
    ''' <param name="Tag">TIM-Tag</param>
    ''' <param name="Value">Tag content</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Byte, ByVal Value As Integer)
        MyBase.New()
        Me.TimTag = Tag
        Me.IntValue = Value
    End Sub


    ''' <summary>
    ''' gets or sets the integer value 
    ''' </summary>
    ''' <value>from Integer.MinValue to Integer.MaxValue value, LSB-notation (Intel)</value>
    ''' <returns>0 if error occurs</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Property IntValue() As Integer
        Get
            Me._LastExcept = Nothing
            Try
                ' Length 1 reads as unsigned 0..255. Length 2 reads as a signed Int16, so FF FF
                ' gives -1. Length 3 builds an unsigned 24-bit value, low byte first. Length 4
                ' reads as Int32. BitConverter uses the machine byte order, which is little-endian
                ' on Intel.
                If MyBase.TimLen = 1 Then Return CInt(MyBase.TimValue(0)) Else _
               If MyBase.TimLen = 2 Then Return BitConverter.ToInt16(MyBase.TimValue, 0) Else _
                  If MyBase.TimLen = 3 Then Return CInt(MyBase.TimValue(0)) + ShiftLeft(CInt(MyBase.TimValue(1)), 8) + _
                                 ShiftLeft(CInt(MyBase.TimValue(2)), 16) Else _
                  If MyBase.TimLen = 4 Then Return BitConverter.ToInt32(MyBase.TimValue, 0) Else
                ' A length of 0 or more than 4 yields Integer.MinValue. Callers can tell this
                ' apart from the 0 returned on an exception.
                Return Integer.MinValue
            Catch ex As Exception
                Me._LastExcept = ex
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            Me._LastExcept = Nothing
            Try
                ' The encoder picks 1 to 4 bytes by magnitude. On failure the stored value is
                ' emptied.
                MyBase.TimValue = Me.IntToByteArray(Value)
            Catch ex As Exception
                Me._LastExcept = ex
                MyBase.TimValue = New Byte() {}
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Converts a given integer to a byte array 
    ''' </summary>
    ''' <param name="Value">integer value</param>
    ''' <returns>byte array (different lengths), LSB-notation (Intel)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Protected Function IntToByteArray(ByVal Value As Integer) As Byte()
        _LastExcept = Nothing
        IntToByteArray = New Byte() {}
        Try
            Dim fs As New MemoryStream(4)
            ' Negative values are written as four bytes (two's complement) in the last branch.
            If Value >= 0 AndAlso Value < 256 Then
                fs.WriteByte(CByte(Value))
            ElseIf Value >= 0 AndAlso Value < 65536 Then
                ' Low byte first. Example: 300 gives 2C 01.
                fs.WriteByte(CByte(Value Mod 256))
                ' For 256..65535 this equals Value >> 8. Example: 300 >> 8 = 1.
                fs.WriteByte(CByte(Sign(Value) * Abs(Value >> 8)))
            ElseIf Value >= 0 AndAlso Value < 16777216 Then
                fs.WriteByte(CByte(Value And &HFF))
                fs.WriteByte(CByte((Value >> 8) And &HFF))
                fs.WriteByte(CByte((Value >> 16) And &HFF))
            Else
                fs.WriteByte(CByte(Value And &HFF))
                fs.WriteByte(CByte((Value >> 8) And &HFF))
                fs.WriteByte(CByte((Value >> 16) And &HFF))
                fs.WriteByte(CByte((Value >> 24) And &HFF))
            End If
            ' MemoryStream.ToArray still works after Close, so the bytes can be read after the
            ' stream is closed.
            fs.Close()
            IntToByteArray = fs.ToArray()
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Function

End Class
