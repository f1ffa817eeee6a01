' Keeps a DateTime and converts it to and from an eight-byte layout, checking the range 1900 to
' 2101 when the value arrives through DateValue or FromBytes.
Namespace TlvBinary

    ''' <summary>
    ''' Compact binary date value, valid between 1.1.1900 and 31.12.2101.
    ''' </summary>
    <Serializable()> Public Structure TmxData
        Private mDteVal As DateTime ' Date

        Public Sub New(ByVal [Date] As Date)
            mDteVal = [Date]
        End Sub

        Public Sub New(ByVal Data As Byte())
            FromBytes(Data)
        End Sub

        ''' <summary>
        ''' Valid only between 1.1.1900 and 31.12.2101 23:59:59
        ''' </summary>
        ''' <value>The date value.</value>
        Public Property DateValue() As DateTime
            Get
                Return mDteVal
            End Get
            Set(ByVal Value As DateTime)
                If Value < New DateTime(1900, 1, 1) Then Throw New ArgumentOutOfRangeException("propDateValue", "Value is less than 1.1.1900")
                If Value > New DateTime(2101, 12, 31, 23, 59, 59) Then Throw New ArgumentOutOfRangeException("propDateValue", "Value is bigger than 31.12.2101 23:59:59")
                mDteVal = Value
            End Set
        End Property

        Public Function GetBytes() As Byte()
            Try
                ' Byte 0 holds hundredths of a second and bytes 1 to 5 hold second, minute, hour,
                ' day and month. Bytes 6 and 7 hold the year as UInt16 in BitConverter byte order.
                ' Anything below 10 ms is dropped, so 456 ms is stored as 45.
                Dim Out(7) As Byte

                Out(0) = mDteVal.Millisecond \ 10
                Out(1) = mDteVal.Second
                Out(2) = mDteVal.Minute
                Out(3) = mDteVal.Hour
                Out(4) = mDteVal.Day
                Out(5) = mDteVal.Month
                Array.ConstrainedCopy(BitConverter.GetBytes(CType(mDteVal.Year, UInt16)), 0, Out, 6, 2)
                Return Out

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Sub FromBytes(ByVal Bytes() As Byte)
            ' Bytes needs at least eight entries. Byte 0 is scaled back by ten, so a stored 45
            ' becomes 450 ms. Impossible fields such as month 13 make the DateTime constructor
            ' throw before the range checks run.
            Dim NewDate As DateTime = New DateTime(BitConverter.ToUInt16(Bytes, 6), Bytes(5), Bytes(4), Bytes(3), Bytes(2), Bytes(1), Bytes(0) * 10)

            If NewDate < New DateTime(1900, 1, 1) Then Throw New ArgumentOutOfRangeException("FromBytes", "Value is less than 1.1.1900")
            If NewDate > New DateTime(2101, 12, 31, 23, 59, 59) Then Throw New ArgumentOutOfRangeException("FromBytes", "Value is bigger than 31.12.2101 23:59:59")
            mDteVal = NewDate
        End Sub

    End Structure
End Namespace
