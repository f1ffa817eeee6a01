' Provides typed TLV item classes on top of KsTlvBinBase: unsigned 32-bit, signed and unsigned
' 64-bit, Single, Double, Date, Decimal, Boolean, Guid, UTF-16 strings, ASCII strings, numbers
' held as ASCII text, and a Base64-labelled string. Each class sets its own type id in its
' constructors. Those constructors either start empty, set a tag, set a tag and a value, or
' rebuild the item with FromTlvBytes. A rebuilt record can come whole, as a slice of a byte array,
' or from a FileStream or MemoryStream at the offset and length held in KsTlvBinInfoEx. The typed
' value property is the only route to the payload: its setter turns the value into bytes for
' SetDataBytes, and its getter turns GetDataBytes back into a value. Binary numbers go through
' BitConverter in host byte order, and every getter catches conversion failures and returns a
' default instead of throwing.
Imports ObleZa.Common.DAP.TlvBinary

Namespace TlvBinary

#Region "Unsigned Integer 32bit"
    ''' <summary>Tag data is UInteger to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinUInt32
        Inherits KsTlvBinBase

        ''' <summary>
        ''' The parameterless constructor sets only the type id, so TagID and the payload stay as
        ''' KsTlvBinBase leaves them until they are assigned.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Integer
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Integer
            Me.TagID = TagID
        End Sub
        ''' <summary>
        ''' The value is assigned through the property, so the setter below builds the four payload
        ''' bytes and passes them to SetDataBytes; the class keeps no separate field for the number.
        ''' </summary>
        Public Sub New(ByVal TagID As Integer, ByVal Value As UInteger)
            Me.mBytTypId = KsTlvBinDataTypes.Integer
            Me.TagID = TagID
            Me.value = Value
        End Sub
        ''' <summary>
        ''' This constructor does not assign mBytTypId itself, so the type id and tag depend only on
        ''' what FromTlvBytes takes from the complete record in Data.
        ''' </summary>
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            ' Info.Start and Info.TotLength locate one whole record inside a larger buffer, and
            ' the record is copied into its own array so FromTlvBytes sees it standing alone.
            ' ConstrainedCopy throws if the range runs past Data, e.g. Start 10 with TotLength 8
            ' on a 16-byte array.
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            ' Info.Start is an absolute offset, so the stream is moved there first. After a full
            ' read the position is left at Info.Start plus TotLength, which matters to callers
            ' that go on reading the same stream.
            DataStream.Position = Info.Start
            ' Read returns fewer than TotLength bytes only at the end of the stream, and that throws
            ' EndOfStreamException.
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            ' A MemoryStream gives a short count only when Info.Start plus TotLength passes its
            ' length; for example, Start 90 with TotLength 20 on a 100-byte stream reads 10 bytes
            ' and throws.
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue32(tag data) as Integer</summary>
        Public Property value() As UInteger
            Get
                Try
                    ' BitConverter reads the first four payload bytes in host order, so 01 00 00
                    ' 00 gives 1 on a little-endian machine. Extra bytes are ignored, while fewer
                    ' than four bytes or no payload throw into the Catch.
                    Return BitConverter.ToUInt32(Me.GetDataBytes, 0)
                Catch ex As Exception
                    ' Nothing for a UInteger is 0, so a missing or short payload cannot be told
                    ' apart from a stored 0.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As UInteger)
                ' GetBytes always yields four bytes for a UInteger; for example, 258 becomes 02 01
                ' 00 00 on a little-endian host.
                Me.SetDataBytes(System.BitConverter.GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "Signed Integer 64bit"
    ''' <summary>
    ''' Holds a signed 64-bit number as eight host-order payload bytes under the LongIntSigned type
    ''' id.
    ''' </summary>
    <Serializable()> Public Class KsTlvBinInt64
        Inherits KsTlvBinBase

        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.LongIntSigned
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.LongIntSigned
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As Long)
            Me.mBytTypId = KsTlvBinDataTypes.LongIntSigned
            Me.TagID = TagID
            ' Going through Value means SetDataBytes already holds the eight-byte form when
            ' construction ends.
            Me.Value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            ' The record is read whole (tag, type and payload as one block) from the stream, so
            ' TotLength must cover all of it, not just the eight value bytes.
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue64(tag data) as Long</summary>
        Public Property Value() As Long
            Get
                Try
                    ' ToInt64 needs at least eight payload bytes. A value of -1 is eight FF bytes
                    ' and reads the same on any host, but most other values come out different if
                    ' the bytes were written on a host of the opposite byte order.
                    Return BitConverter.ToInt64(Me.GetDataBytes, 0)
                Catch ex As Exception
                    ' A short or missing payload returns 0.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Long)
                ' Negative numbers are stored in two's complement; for example, -2 becomes FE
                ' followed by seven FF bytes on a little-endian host.
                Me.SetDataBytes(System.BitConverter.GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "Unsigned Integer 64bit"
    ''' <summary>Tag data is ULong to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinUInt64
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds an unsigned 64-bit number under the LongInt type id; ULong.MaxValue is stored as
        ''' eight FF bytes.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.LongInt
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.LongInt
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As ULong)
            Me.mBytTypId = KsTlvBinDataTypes.LongInt
            Me.TagID = TagID
            ' The setter fills the payload at construction, so the record holds its eight value
            ' bytes without a later assignment.
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue64(tag data) as Word64</summary>
        Public Property value() As ULong
            Get
                Try
                    ' Assigning to the property name sets the getter's implicit return value in
                    ' VB, and the Get then ends normally and returns it.
                    value = BitConverter.ToUInt64(Me.GetDataBytes, 0)
                Catch ex As Exception
                    ' Fewer than eight payload bytes end here and give 0.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As ULong)
                ' Always eight bytes; for example, 1 becomes 01 followed by seven 00 bytes on a
                ' little-endian host.
                Me.SetDataBytes(System.BitConverter.GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "Single"
    ''' <summary>Tag data is Single to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinSingle
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a 32-bit IEEE 754 float under the Single type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Single
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Single
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As Single)
            Me.mBytTypId = KsTlvBinDataTypes.Single
            Me.TagID = TagID
            Me.Value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue32(tag data) as Single</summary>
        Public Property Value() As Single
            Get
                Try
                    ' ToSingle reinterprets the first four bytes as a float, so 00 00 80 3F reads
                    ' as 1.0 on a little-endian host. NaN and infinities pass through unchanged.
                    Return BitConverter.ToSingle(Me.GetDataBytes, 0)
                Catch ex As Exception
                    ' A short or missing payload returns 0.0, which cannot be told apart from a
                    ' stored zero.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Single)
                ' The four bytes are the exact bit pattern, so the value reads back unchanged,
                ' including -0.0.
                Me.SetDataBytes(System.BitConverter.GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "Double"
    ''' <summary>Tag data is Double to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinDouble
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a 64-bit IEEE 754 float under the Double type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Double
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Double
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As Double)
            Me.mBytTypId = KsTlvBinDataTypes.Double
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue64(tag data) as Double</summary>
        Public Property value() As Double
            Get
                Try
                    ' This uses the same implicit return-variable assignment as the ULong getter;
                    ' for example, 00 00 00 00 00 00 F0 3F reads as 1.0 on a little-endian host.
                    value = BitConverter.ToDouble(Me.GetDataBytes, 0)
                Catch ex As Exception
                    ' Fewer than eight payload bytes give 0.0.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Double)
                ' GetBytes writes the eight-byte bit pattern, so the value reads back exactly with
                ' no rounding.
                Me.SetDataBytes(System.BitConverter.GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "Date"
    ''' <summary>Tag data is Date Int64 to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinDate
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a Date as the 64-bit result of Date.ToBinary, under the Date type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Date
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Date
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As Date)
            Me.mBytTypId = KsTlvBinDataTypes.Date
            Me.TagID = TagID
            Me.Value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue64(tag data) as Date</summary>
        Public Property Value() As Date
            Get
                Try
                    ' FromBinary decodes both the ticks and the DateTimeKind from the stored
                    ' Int64. A value it cannot map to a valid Date throws ArgumentException and
                    ' ends in the Catch.
                    Return Date.FromBinary(System.BitConverter.ToInt64(Me.GetDataBytes, 0))
                Catch ex As Exception
                    ' Nothing here is the default Date value, so a bad payload cannot be told
                    ' apart from a stored default Date.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Date)
                ' ToBinary keeps the Kind in the high bits. A Local value is stored in UTC-based
                ' form and turned back into the reading machine's local time by FromBinary, so the
                ' clock time shown can differ between time zones while the instant stays the same.
                Me.SetDataBytes(System.BitConverter.GetBytes(value.ToBinary))
            End Set
        End Property
    End Class
#End Region

#Region "Decimal"
    ''' <summary>Tag data is Decimal Int32(s)-array(32bit lo, 32bit mid, 32bit hi, 32bit sign and scale) to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinDecimal
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a Decimal as 16 payload bytes, its four GetBits words in order, under the Decimal
        ''' type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Decimal
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Decimal
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As Decimal)
            Me.mBytTypId = KsTlvBinDataTypes.Decimal
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue128(tag data) as Decimal</summary>
        Public Property value() As Decimal
            Get
                Try
                    Dim bytGet() As Byte
                    Dim intIdx As Integer
                    Dim intSet(3) As Integer
                    ' The payload must have at least 16 bytes; with fewer, ToInt32 throws on a
                    ' later word and the Catch returns Zero.
                    bytGet = Me.GetDataBytes
                    ' intIdx starts at 0 by default and steps 0, 4, 8, 12, taking lo, mid, hi and
                    ' then the flags word, each in host order.
                    For i As Integer = 0 To 3
                        intSet(i) = BitConverter.ToInt32(bytGet, intIdx)
                        intIdx += 4
                    Next
                    ' The Decimal(Integer()) constructor checks the flags word, so a scale above
                    ' 28 or stray bits throw ArgumentException and the getter gives Zero.
                    Return New Decimal(intSet)
                Catch
                    Return Decimal.Zero
                End Try
            End Get
            Set(ByVal value As Decimal)
                ' For example, 1.5D gives {15, 0, 0, 65536}: the mantissa is 15 and scale 1 sits
                ' in bits 16 to 23 of the flags word.
                Dim intGet() As Integer = Decimal.GetBits(value)
                Dim bytSet(15) As Byte
                For i As Integer = 0 To 3
                    ' Each word is written at offset i*4, so all 16 bytes of bytSet are filled;
                    ' for 1.5D on a little-endian host these are 0F 00 00 00, eight 00 bytes, then
                    ' 00 00 01 00.
                    Array.ConstrainedCopy(BitConverter.GetBytes(intGet(i)), 0, bytSet, i * 4, 4)
                Next
                Me.SetDataBytes(bytSet)
            End Set
        End Property
    End Class
#End Region

#Region "Boolean"
    ''' <summary>Tag data is Boolean to convert/read bytes in system order</summary>
    <Serializable()> Public Class KsTlvBinBoolean
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a Boolean as a single payload byte under the Bool type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Bool
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Bool
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As Boolean)
            Me.mBytTypId = KsTlvBinDataTypes.Bool
            Me.TagID = TagID
            Me.Value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue8(tag data) as Boolean</summary>
        Public Property Value() As Boolean
            Get
                Try
                    ' ToBoolean looks only at the first byte and returns True for any non-zero
                    ' value, so a stored 02 also reads as True.
                    Return BitConverter.ToBoolean(Me.GetDataBytes, 0)
                Catch ex As Exception
                    ' An empty or missing payload reads as False.
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Boolean)
                ' GetBytes for a Boolean gives one byte: 01 for True and 00 for False.
                Me.SetDataBytes(System.BitConverter.GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "Guid"
    ''' <summary>Tag data is Bytes(16) to convert/read bytes to System Guid value</summary>
    <Serializable()> Public Class KsTlvBinGuid
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a Guid as its 16-byte ToByteArray form under the Guid type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.Guid
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.Guid
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As System.Guid)
            Me.mBytTypId = KsTlvBinDataTypes.Guid
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValue128(tag data) as System Guid</summary>
        Public Property value() As System.Guid
            Get
                Try
                    ' The Guid(Byte()) constructor needs exactly 16 bytes; any other length throws
                    ' ArgumentException and the Catch returns Guid.Empty.
                    Return New System.Guid(Me.GetDataBytes)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As System.Guid)
                ' ToByteArray writes the first three Guid fields little-endian and the last eight
                ' bytes as they are, which is the layout the constructor above reads back.
                Me.SetDataBytes(value.ToByteArray)
            End Set
        End Property
    End Class
#End Region

#Region "String Unicode"
    ''' <summary>Tag data is UnicodeString to convert/write/read with .NET defaults</summary>
    <Serializable()> Public Class KsTlvBinString
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds text as UTF-16 little-endian bytes under the String type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.String
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.String
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            Me.mBytTypId = KsTlvBinDataTypes.String
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValueN(tag data) as String with default Input/Output Encoding</summary>
        Public Property value() As String
            Get
                Try
                    ' A default UnicodeEncoding neither expects nor writes a byte-order mark, so
                    ' 48 00 69 00 reads as "Hi". An odd trailing byte becomes a replacement
                    ' character rather than an error, so the Catch is reached mainly when there is
                    ' no payload.
                    Return New System.Text.UnicodeEncoding().GetString(Me.GetDataBytes)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                ' Joining with String.Empty turns Nothing into "", so assigning Nothing stores
                ' zero payload bytes instead of passing null to GetBytes.
                value = String.Empty & value
                Me.SetDataBytes(New System.Text.UnicodeEncoding().GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "String Unicode Cobol"
    ''' <summary>Tag data is UnicodeCobolString to convert/write/read with .NET defaults</summary>
    <Serializable()> Public Class KsTlvBinUCStr
        Inherits KsTlvBinBase

        ''' <summary>
        ''' The encoding is the same UTF-16 as KsTlvBinString; only the StringUC type id tells the
        ''' two apart in a record.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.StringUC
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.StringUC
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            Me.mBytTypId = KsTlvBinDataTypes.StringUC
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValueN(tag data) as String with default Input/Output Encoding</summary>
        Public Property value() As String
            Get
                Try
                    ' Each character takes two bytes, so a three-character string needs a six-byte
                    ' payload.
                    Return New System.Text.UnicodeEncoding().GetString(Me.GetDataBytes)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                ' "" & value likewise turns Nothing into an empty string before encoding.
                Me.SetDataBytes(New System.Text.UnicodeEncoding().GetBytes("" & value))
            End Set
        End Property
    End Class
#End Region

#Region "String Ansi"
    ''' <summary>Tag data is AsciiString to convert/write/read with .NET defaults</summary>
    <Serializable()> Public Class KsTlvBinAsciiStr
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds text as one byte per character under the StringAscii type id.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.StringAscii
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.StringAscii
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            Me.mBytTypId = KsTlvBinDataTypes.StringAscii
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValueN(tag data) as Ascii String with default Input/Output Encoding</summary>
        Public Property value() As String
            Get
                Try
                    ' ASCIIEncoding decodes any byte above 7F as "?", so 41 E9 reads back as "A?".
                    Return New System.Text.ASCIIEncoding().GetString(Me.GetDataBytes)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                value = String.Empty & value
                ' Characters outside ASCII are encoded as 3F, so "é" is stored as one byte and
                ' reads back as "?"; the conversion loses such characters.
                Me.SetDataBytes(New System.Text.ASCIIEncoding().GetBytes(value))
            End Set
        End Property
    End Class
#End Region

#Region "String Ansi as Float"
    ''' <summary>Tag data is Float(ascii) to convert/write/read with .NET defaults, value as Ascii-String common Culture and number int/long/float/double</summary>
    <Serializable()> Public Class KsTlvBinAsciiFloat
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Holds a number as ASCII text under the FloatAscii type id, read or written as a string,
        ''' Double, Integer or Long.
        ''' </summary>
        Public Sub New()
            Me.mBytTypId = KsTlvBinDataTypes.FloatAscii
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = KsTlvBinDataTypes.FloatAscii
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            Me.mBytTypId = KsTlvBinDataTypes.FloatAscii
            Me.TagID = TagID
            ' The text is stored as given; whether it is a number is only checked later, when one
            ' of the numeric properties parses it.
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValueN(tag data) as Ascii String with default Input/Output Encoding</summary>
        Public Property value() As String
            Get
                Try
                    ' value, ValueFloat, ValueInt32 and ValueInt64 all read and replace the same
                    ' payload. For example, setting ValueInt32 to 42 stores 34 32, after which
                    ' value returns "42" and ValueFloat returns 42.0.
                    Return New System.Text.ASCIIEncoding().GetString(Me.GetDataBytes)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                value = String.Empty & value
                Me.SetDataBytes(New System.Text.ASCIIEncoding().GetBytes(value))
            End Set
        End Property
        ''' <summary>Get the TValueN(tag data) as Double Value with CultureInfo.InvariantCulture</summary>
        Public Property ValueFloat() As Double
            Get
                Try
                    ' Double.Parse with default styles accepts a sign, an exponent and invariant
                    ' thousands separators, so "1e3" and "1,000" both give 1000. Failure returns
                    ' NaN rather than 0, which callers can test with Double.IsNaN.
                    Return Double.Parse(New System.Text.ASCIIEncoding().GetString(Me.GetDataBytes), System.Globalization.CultureInfo.InvariantCulture)
                Catch
                    Return Double.NaN
                End Try
            End Get
            Set(ByVal value As Double)
                ' Invariant formatting always uses "." as the decimal separator, so 2.5 is stored
                ' as 32 2E 35 whatever the current culture is.
                Me.SetDataBytes(New System.Text.ASCIIEncoding().GetBytes(value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            End Set
        End Property
        ''' <summary>Get the TValueN(tag data) as Integer Value with CultureInfo.InvariantCulture</summary>
        Public Property ValueInt32() As Integer
            Get
                Try
                    ' Parsing uses InvariantCulture, as the setter does. Text such as "1.5", or values
                    ' beyond Integer range such as "3000000000", end in the Catch and give 0.
                    Return Integer.Parse(New System.Text.ASCIIEncoding().GetString(Me.GetDataBytes), System.Globalization.CultureInfo.InvariantCulture)
                Catch
                    Return 0
                End Try
            End Get
            Set(ByVal value As Integer)
                ' Negative numbers keep their sign; for example, -5 is stored as 2D 35.
                Me.SetDataBytes(New System.Text.ASCIIEncoding().GetBytes(value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            End Set
        End Property
        ''' <summary>Get the TValueN(tag data) as Long Value with CultureInfo.InvariantCulture</summary>
        Public Property ValueInt64() As Long
            Get
                Try
                    ' Parsing uses InvariantCulture, as the setter does, and failures, including
                    ' overflow past Long range, return 0.
                    Return Long.Parse(New System.Text.ASCIIEncoding().GetString(Me.GetDataBytes), System.Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception
                    Return 0L
                End Try
            End Get
            Set(ByVal value As Long)
                ' Long.MinValue is written as 20 ASCII bytes, its sign plus 19 digits, and reads
                ' back through ValueInt64 unchanged.
                Me.SetDataBytes(New System.Text.ASCIIEncoding().GetBytes(value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            End Set
        End Property
    End Class
#End Region

#Region "String Base64 of String"
    ''' <summary>Tag data is AsciiString to convert/write/read base64-string as Ascii or Unicode</summary>
    <Serializable()> Public Class KsTlvBinB64ByteA
        Inherits KsTlvBinBase

        Public Sub New()
            ' The type id is the literal 36 rather than a KsTlvBinDataTypes member, so changes to
            ' that enum do not alter what this class writes.
            Me.mBytTypId = 36
        End Sub
        Public Sub New(ByVal TagID As Integer)
            Me.mBytTypId = 36
            Me.TagID = TagID
        End Sub
        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            Me.mBytTypId = 36
            Me.TagID = TagID
            Me.value = Value
        End Sub
        Sub New(ByRef Data() As Byte)
            Me.FromTlvBytes(Data)
        End Sub
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, InfoBytes, 0, Info.TotLength)
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub
        Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim InfoBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(InfoBytes, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
            Me.FromTlvBytes(InfoBytes)
        End Sub

        ''' <summary>Get the TValueN(tag data) as String(converted) with default Input/Output Encoding</summary>
        Public Property value() As String
            Get
                Try
                    Dim strGetB64String As String = System.Convert.ToBase64String(Me.GetDataBytes)
                    ' Encoding to Base64 and decoding again gives back the same bytes, so the
                    ' result equals a UTF-16 decode of the stored payload, the same as
                    ' KsTlvBinString.
                    Dim bytGetStr As Byte() = System.Convert.FromBase64String(strGetB64String)
                    Return New System.Text.UnicodeEncoding().GetString(bytGetStr)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                value = String.Empty & value
                Dim strSetB64String As String
                Dim bytGetStr As Byte() = New System.Text.UnicodeEncoding().GetBytes(value)
                strSetB64String = System.Convert.ToBase64String(bytGetStr)
                ' The Base64 round trip leaves the UTF-16 bytes unchanged, so "A" is stored as 41
                ' 00; the payload holds no Base64 text.
                Me.SetDataBytes(System.Convert.FromBase64String(strSetB64String))
            End Set
        End Property
    End Class
#End Region

End Namespace
