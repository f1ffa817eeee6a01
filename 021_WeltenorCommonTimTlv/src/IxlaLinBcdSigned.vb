Option Explicit On
Option Strict On

Imports System.Math
Imports System.Array
Imports System.Convert
''' <summary>
''' Represents the BCD-Signed data type in TIM environment
''' </summary>
''' <remarks></remarks>
''' <history>
''' 03.08.2008 Created
''' </history>
<Serializable()> _
Public Class IxlaLinBcdSigned
    Inherits IxlaLinBcdUnsigned

    ''' <summary>
    ''' The sign is kept apart from the encoded bytes. Its enum number is used as a multiplier when
    ''' the value is read back.
    ''' </summary>
    Private _Sign As QuavitoSignType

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
        ' Only this constructor starts with Plus. Elsewhere _Sign begins at the enum's zero value
        ' until it is assigned.
        Me._Sign = QuavitoSignType.tmxtkSignPlus    'per default

    End Sub

    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">a well known Tag</param>
    ''' <param name="Value">content</param>
    ''' <param name="Sign">sign of data</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Integer, ByVal Value As Integer, ByVal Sign As QuavitoSignType)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        ' The value is encoded while _Sign still holds its zero default, and the Sign argument is
        ' stored only afterwards. Swapping these two lines changes which sign the encoder applies
        ' to the stored bytes.
        Me.SignIntValue = Value
        Me._Sign = Sign
    End Sub

    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">a well known Tag</param>
    ''' <param name="Value">content</param>
    ''' <param name="Sign">sign of data</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As TimTags, ByVal Value As Integer, ByVal Sign As QuavitoSignType)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        Me.SignIntValue = Value
        Me._Sign = Sign
    End Sub
    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">a well known Tag</param>
    ''' <param name="Value">content</param>
    ''' <param name="Sign">sign of data</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Byte, ByVal Value As Integer, ByVal Sign As QuavitoSignType)
        MyBase.New()
        Me.TimTag = Tag
        Me.SignIntValue = Value
        Me._Sign = Sign
    End Sub

    ''' <summary>
    ''' gets or set the sign type of data
    ''' </summary>
    ''' <value>defined QuavitoSignType</value>
    ''' <returns>current QuavitoSignType</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Property Sign() As QuavitoSignType
        Get
            Return Me._Sign
        End Get
        Set(ByVal Value As QuavitoSignType)
            Me._Sign = Value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the sign type of data  as integer (e.g. avoid collision with SignValue is writing
    ''' on the same object
    ''' </summary>
    ''' <value>defined QuavitoSignType as integer</value>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Overridable Property SignIntValue() As Integer
        Get
            Me._LastExcept = Nothing
            Try
                Dim i As Integer = MyBase.IntValue
                If CInt(Me._Sign) <> 0 And i <> 0 Then
                    i = i * CInt(Me._Sign)
                End If
                Return i
            Catch ex As Exception
                _LastExcept = ex
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            Me._LastExcept = Nothing
            Try
                ' With no sign yet, a positive value sets Plus. A zero or negative value leaves
                ' the sign unset.
                If Me._Sign = 0 Then
                    If Value > 0 Then
                        Me._Sign = QuavitoSignType.tmxtkSignPlus
                    End If
                Else
                    ' Math.Sign gives -1, 0 or 1, cast straight to QuavitoSignType. A zero value
                    ' therefore sets the enum's zero member.
                    Me._Sign = CType(Math.Sign(Value), QuavitoSignType)
                End If
                ' Me.IntToByteArray resolves to the private encoder of this class, which flips the
                ' value by the current _Sign before the base encoder sees it.
                MyBase.TimValue = Me.IntToByteArray(Value)
            Catch ex As Exception
                Me._LastExcept = ex
                MyBase.TimValue = New Byte() {}
            End Try
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the sign type of value as Decimal
    ''' </summary>
    ''' <value>according the QuavitoSignType defined Decimal value</value>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Overridable Property SignDecValue() As Decimal
        Get
            Return CDec(Me.SignIntValue)
        End Get
        Set(ByVal Value As Decimal)
            ' CInt rounds half to even: 2.5 becomes 2 and 3.5 becomes 4. Values beyond Integer
            ' range throw, and the exception is recorded in the setter.
            Me.SignIntValue = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Converts a given integer to a byte array, it uses the sign type to alter the integers sign only
    ''' </summary>
    ''' <param name="Value">integer value to convert</param>
    ''' <returns>converted byte array</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Private Function IntToByteArray(ByVal Value As Integer) As Byte()
        _LastExcept = Nothing
        IntToByteArray = New Byte() {}
        Try
            ' For Minus the value is negated so the magnitude is stored, e.g. -250 becomes 250,
            ' one byte FA.
            If Me._Sign = QuavitoSignType.tmxtkSignMinus Then
                Value = Value * -1
            ElseIf Me._Sign = QuavitoSignType.tmxtkFree Then
                ' tmxtkFree is negated the same way as Minus.
                Value = Value * -1
            End If
            ' Calls the Protected base encoder explicitly. A bare call would recurse into this
            ' Private one.
            Return MyBase.IntToByteArray(Value)
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Function

End Class
