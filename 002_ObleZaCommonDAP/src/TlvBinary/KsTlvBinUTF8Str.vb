' Provides typed TLV elements on top of KsTlvBinBase: UTF-8 and UTF-7 strings, an eight-byte
' date/time layout, IPv4/IPv6 addresses, a generic wrapper for primitive .NET types, and a
' container for any object serialized by BinaryFormatter. Constructors take one of two routes.
' Some set mBytTypId, a TagID and an optional value directly. Others rebuild the element from one
' complete encoded record through FromTlvBytes, where a KsTlvBinInfoEx gives the record's Start
' and TotLength inside a byte array or stream. Each class converts its value in the Value
' property, whose setter turns the value into payload bytes through SetDataBytes and whose getter
' rebuilds it from GetDataBytes.
Imports System.Text, System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace TlvBinary

    ''' <summary>
    ''' UTF-8 string element; the setter stores only the encoded characters, with no length prefix
    ''' or terminator added here.
    ''' </summary>
    <Serializable()> _
   Public Class KsTlvBinUTF8Str
        Inherits KsTlvBinBase

        Public Sub New()
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.StringUTF8
        End Sub

        Public Sub New(ByVal TagID As Integer)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.StringUTF8
            'Setze den Tag - ID
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.StringUTF8
            'Setze den Tag - ID
            Me.TagID = TagID
            'Setze den Inhalt
            Me.value = Value
        End Sub

        ''' <summary>
        ''' Rebuilds the element from one complete encoded record, so the type id and tag come from
        ''' the data through FromTlvBytes; nothing here checks that the decoded id is the UTF-8
        ''' string id.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte)
            MyBase.New()

            FromTlvBytes(Data)
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            ' Copies exactly TotLength bytes starting at Info.Start into a fresh array so
            ' FromTlvBytes sees the record alone; ConstrainedCopy throws if the source holds fewer
            ' than Start + TotLength bytes, and a TotLength of 0 gives an empty array.
            Dim NeededBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, NeededBytes, 0, Info.TotLength)

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            ' Seeking to the record's start makes the stream's position on entry irrelevant;
            ' afterwards the position sits just past the bytes read.
            DataStream.Position = Info.Start
            ' A short read means the record runs past the end of the stream, and throwing here
            ' keeps FromTlvBytes from parsing a zero-filled tail.
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Property value() As String
            Get
                ' If GetDataBytes throws or returns Nothing, GetString fails and the getter
                ' returns an empty string instead of raising.
                Try
                    ' A default UTF8Encoding replaces invalid byte sequences with U+FFFD rather
                    ' than throwing, so a malformed payload still decodes to some text.
                    Dim uniEncoding As New UTF8Encoding
                    Return uniEncoding.GetString(GetDataBytes)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal Value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string, so a Nothing
                ' value stores an empty payload instead of failing in GetBytes.
                Value = String.Empty & Value
                Dim uniEncoding As New UTF8Encoding
                ' GetBytes on a plain UTF8Encoding writes no byte order mark; e.g. "é" becomes the
                ' two bytes C3 A9.
                SetDataBytes(uniEncoding.GetBytes(Value))
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Same structure as the UTF-8 element, differing only in the type id and the encoding; UTF-7
    ''' keeps every payload byte in the 7-bit range by escaping non-ASCII characters as modified
    ''' base64.
    ''' </summary>
    <Serializable()> _
    Public Class KsTlvBinUTF7Str
        Inherits KsTlvBinBase

        Public Sub New()
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.StringUTF7
        End Sub

        Public Sub New(ByVal TagID As Integer)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.StringUTF7
            'Setze den Tag - ID
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.StringUTF7
            'Setze den Tag - ID
            Me.TagID = TagID
            'Setze den Inhalt
            Me.value = Value
        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()

            FromTlvBytes(Data)
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, NeededBytes, 0, Info.TotLength)

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Property value() As String
            Get
                Try
                    Dim uniEncoding As New UTF7Encoding
                    Return uniEncoding.GetString(GetDataBytes)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal Value As String)
                Value = String.Empty & Value
                Dim uniEncoding As New UTF7Encoding
                SetDataBytes(uniEncoding.GetBytes(Value))
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Date/time element with a fixed eight-byte payload: byte 0 holds hundredths of a second,
    ''' bytes 1 to 5 second, minute, hour, day and month, and bytes 6 and 7 the year as a UInt16 in
    ''' BitConverter byte order.
    ''' </summary>
    <Serializable()> Public Class KsTlvBinDateTmx
        Inherits KsTlvBinBase

        Public Sub New()
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.DateTimeTmx
        End Sub

        Public Sub New(ByVal TagID As Integer)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.DateTimeTmx
            'Setze den Tag - ID
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As DateTime)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.DateTimeTmx
            'Setze den Tag - ID
            Me.TagID = TagID

            Me.Value = Value
        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()

            FromTlvBytes(Data)
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, NeededBytes, 0, Info.TotLength)

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Property Value() As DateTime
            Get
                Try
                    ' The getter reads the layout written by the setter; a payload shorter than
                    ' eight bytes, or fields outside DateTime's ranges such as month 0, make it
                    ' throw and fall through to the Catch.
                    Dim Bytes() As Byte = GetDataBytes()
                    ' Byte 0 is multiplied back by ten, so only 10-millisecond resolution
                    ' survives: 456 ms is stored as 45 and reads back as 450 ms.
                    Dim dt As New DateTime(BitConverter.ToUInt16(Bytes, 6), _
                                            CInt(Bytes(5)), _
                                            CInt(Bytes(4)), _
                                            CInt(Bytes(3)), _
                                            CInt(Bytes(2)), _
                                            CInt(Bytes(1)), _
                                            CInt(Bytes(0)) * 10)
                    Return dt

                Catch ex As Exception
                    ' Any failure yields the default DateTime value rather than an exception.
                    Dim dt As New DateTime
                    Return dt
                End Try
            End Get
            Set(ByVal Value As DateTime)
                ' Exceptions are swallowed, so a failed conversion leaves the previous payload in
                ' place.
                Try
                    Dim bytA(7) As Byte
                    ' Integer division drops the last millisecond digit, keeping the value in 0 to
                    ' 99; DateTime.Kind and ticks below a millisecond are not stored.
                    bytA(0) = CByte(Value.Millisecond \ 10)
                    bytA(1) = CByte(Value.Second)
                    bytA(2) = CByte(Value.Minute)
                    bytA(3) = CByte(Value.Hour)
                    bytA(4) = CByte(Value.Day)
                    bytA(5) = CByte(Value.Month)
                    ' A year of 1 to 9999 always fits a UInt16; BitConverter uses the machine's
                    ' byte order, so reader and writer must share it.
                    Dim sTmp() As Byte = BitConverter.GetBytes(CUShort(Value.Year))
                    Array.ConstrainedCopy(sTmp, 0, bytA, 6, 2)

                    SetDataBytes(bytA)
                Catch ex As Exception

                End Try
            End Set
        End Property

    End Class


    ''' <summary>
    ''' IP address element with type id 22; the payload is the raw address bytes, four for IPv4 and
    ''' sixteen for IPv6, and Bytes2Str and Str2Byte produce and parse the text forms.
    ''' </summary>
    <Serializable()> Public Class KsTlvBinINETadr
        Inherits KsTlvBinBase

        Public Sub New()
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = 22
        End Sub

        Public Sub New(ByVal TagID As Integer)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = 22
            'Setze den Tag - ID
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As String)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = 22
            'Setze den Tag - ID
            Me.TagID = TagID

            Me.Value = Value
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value() As Byte)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = 22
            'Setze den Tag - ID
            Me.TagID = TagID

            ' The bytes are stored as given with no length check, so only lengths 4 and 16 later
            ' format as addresses.
            Me.FromBytes(Value)
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As System.Net.IPAddress)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = 22
            'Setze den Tag - ID
            Me.TagID = TagID

            ' GetAddressBytes yields 4 bytes for IPv4 and 16 for IPv6, the two lengths Bytes2Str
            ' formats.
            Me.FromBytes(Value.GetAddressBytes)
        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()

            FromTlvBytes(Data)
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, NeededBytes, 0, Info.TotLength)

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Property Value() As String
            Get
                ' Returns the unpadded form: dotted decimal for four bytes, eight hex groups for
                ' sixteen.
                Return Bytes2Str(False, False)
            End Get
            Set(ByVal Value As String)
                ' Str2Byte's result is discarded, so text that cannot be parsed leaves the
                ' previous payload in place; Nothing becomes an empty string, which Str2Byte
                ' rejects because it has neither a dot nor a colon.
                Me.Str2Byte(String.Empty & Value)
            End Set
        End Property

        ''' <summary>
        ''' Raw access to the payload, bypassing the text parsing and formatting.
        ''' </summary>
        Public Function GetBytes() As Byte()
            Return Me.GetDataBytes
        End Function

        Public Sub FromBytes(ByVal Data() As Byte)
            Me.SetDataBytes(Data)
        End Sub

        ''' <summary>
        ''' The parameterless ToString is left to the base class; the overloads below give the
        ''' address text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyBase.ToString
        End Function

        Public Overloads Function ToString(ByVal WithFormat As Boolean) As String
            Return Bytes2Str(WithFormat, False)
        End Function

        Public Overloads Function ToString(ByVal WithFormat As Boolean, ByVal AsV6Format As Boolean) As String
            Return Bytes2Str(WithFormat, AsV6Format)
        End Function

        ''' <summary>
        ''' Accepts dotted IPv4, an IPv4 value written as ":ff:hhhh:hhhh", or eight-group IPv6, and
        ''' writes 4 or 16 bytes; SetDataBytes runs only after every part has parsed, so a False
        ''' result always leaves the payload unchanged.
        ''' </summary>
        Private Function Str2Byte(ByVal Data As String) As Boolean
            Dim IsValid As Boolean = True
            Try
                Dim iPos As Integer = Data.IndexOf(".")

                ' A dot is tested for first, so any text containing a dot takes the IPv4 branch
                ' even if it also contains colons.
                If iPos > -1 Then
                    'Dies ist ein normaler IPv4 Wert
                    Dim v4Array() As String = Data.Split(".".ToCharArray)
                    If Not v4Array.Length = 4 Then
                        IsValid = False
                    Else
                        Dim vByt(3) As Byte
                        vByt(0) = Byte.Parse(v4Array(0))
                        vByt(1) = Byte.Parse(v4Array(1))
                        vByt(2) = Byte.Parse(v4Array(2))
                        vByt(3) = Byte.Parse(v4Array(3))

                        Me.SetDataBytes(vByt)

                    End If
                ElseIf Data.IndexOf(":") > -1 Then
                    ' This is the form Bytes2Str produces with AsV6Format; Substring throws for
                    ' texts shorter than four characters such as "::1", which also ends as False.
                    If Data.Substring(0, 4).ToUpper = ":FF:" Then
                        ' ":ff:c0a8:0114" splits into "", "ff", "c0a8" and "0114", so exactly four
                        ' parts are expected and the address lies in parts 2 and 3.
                        Dim IPV6hexArr() As String = Data.Split(":".ToCharArray)
                        If Not IPV6hexArr.Length = 4 Then
                            IsValid = False
                        Else
                            Dim vByt(3) As Byte
                            ' The loop runs for i = 1 and 2 and reads part i + 1; each part is
                            ' left-padded to four hex digits and split into bytes 2i-2 and 2i-1,
                            ' so "a8" becomes "00a8" and gives 00 A8.
                            For i As Integer = 1 To IPV6hexArr.GetUpperBound(0) - 1
                                IPV6hexArr(i + 1) = IPV6hexArr(i + 1).PadLeft(4, "0".ToCharArray()(0))
                                vByt((i * 2) - 2) = Byte.Parse(IPV6hexArr(i + 1).Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                vByt((i * 2) - 1) = Byte.Parse(IPV6hexArr(i + 1).Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                            Next
                            Me.SetDataBytes(vByt)
                        End If

                    Else
                        Dim IPV6hexArr() As String = Data.Split(":".ToCharArray)
                        ' Exactly eight colon-separated groups are required, one for each pair of
                        ' the sixteen bytes.
                        If Not IPV6hexArr.Length = 8 Then
                            IsValid = False
                        Else
                            Dim vByt(15) As Byte
                            ' Here i runs from 1 to 8 over part i - 1; group "db8" is padded to
                            ' "0db8" and stored as 0D B8 at bytes 2i-2 and 2i-1.
                            For i As Integer = 1 To IPV6hexArr.GetUpperBound(0) + 1
                                IPV6hexArr(i - 1) = IPV6hexArr(i - 1).PadLeft(4, "0".ToCharArray()(0))
                                vByt((i * 2) - 2) = Byte.Parse(IPV6hexArr(i - 1).Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                vByt((i * 2) - 1) = Byte.Parse(IPV6hexArr(i - 1).Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                            Next
                            Me.SetDataBytes(vByt)
                        End If

                    End If

                Else
                    IsValid = False
                End If

            Catch ex As Exception
                IsValid = False
            End Try

            Return IsValid

        End Function

        ''' <summary>
        ''' Chooses the format by payload length: 4 bytes as IPv4 (or the :ff: form when
        ''' AsV6Format), 16 bytes as IPv6, and any other length as an empty string. WithFormat pads
        ''' each decimal octet to three digits and each hex byte to two.
        ''' </summary>
        Private Function Bytes2Str(ByVal WithFormat As Boolean, ByVal AsV6Format As Boolean) As String
            Try
                Dim Data() As Byte = Me.GetDataBytes()

                If Data Is Nothing Then
                    Return ""
                Else
                    Select Case Data.Length
                        Case 4 'Dies ist ein v4Wert
                            Dim retStr As String = ""
                            If AsV6Format Then
                                'Liefert den Wert 4 Byte des IP-Wertes als IPv6-Value
                                retStr = ":ff:"
                                For i As Integer = 0 To Data.GetUpperBound(0) Step 2
                                    'Für jeden Byte Wert
                                    If WithFormat Then
                                        ' With padding, C0 A8 01 14 becomes ":ff:C0A8:0114"; Hex
                                        ' gives upper-case digits, which the hex parsing in
                                        ' Str2Byte accepts.
                                        retStr &= Hex(Data(i)).PadLeft(2, "0".ToCharArray()(0)) & _
                                                    Hex(Data(i + 1)).PadLeft(2, "0".ToCharArray()(0)) & ":"
                                    Else
                                        retStr &= Hex(Data(i)) & Hex(Data(i + 1)) & ":"
                                    End If
                                Next
                            Else
                                'Liefert den Wert 4 Byte des IP-Wertes als IPv4-Value
                                For i As Integer = 0 To Data.GetUpperBound(0)
                                    'Für jeden Byte Wert
                                    If WithFormat Then
                                        retStr &= Data(i).ToString("000") & "."
                                    Else
                                        retStr &= Data(i).ToString & "."
                                    End If
                                Next
                            End If


                            ' Each pass appends a separator, so the last character is cut off.
                            Return retStr.Substring(0, retStr.Length - 1)

                        Case 16 'Dies ist ein v6 Wert
                            'Liefert den Wert 16 Byte des IP-Wertes als IPv6-Value
                            Dim retStr As String = ""
                            ' Byte pairs form the eight groups; 20 01 0D B8 … gives "2001:0DB8:…"
                            ' with WithFormat and "2001:DB8:…" without.
                            For i As Integer = 0 To Data.GetUpperBound(0) Step 2
                                'Für jeden Byte Wert
                                If WithFormat Then
                                    retStr &= Hex(Data(i)).PadLeft(2, "0".ToCharArray()(0)) & _
                                                Hex(Data(i + 1)).PadLeft(2, "0".ToCharArray()(0)) & ":"
                                Else
                                    retStr &= Hex(Data(i)) & Hex(Data(i + 1)) & ":"
                                End If
                            Next

                            Return retStr.Substring(0, retStr.Length - 1)

                        Case Else
                                Return ""

                    End Select

                End If

            Catch ex As Exception
                ' Any failure yields an empty string rather than an exception.
                Return ""

            End Try

        End Function

    End Class


    ''' <summary>
    ''' Generic element for primitive .NET types: AnalyseType derives the type id from the TypeCode
    ''' of NativeType, and Value converts between the value and its BitConverter bytes.
    ''' </summary>
    Public Class KsTlvBinNative(Of NativeType)
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Constructing with an unsupported NativeType such as Char or Object fails at this point,
        ''' because AnalyseType throws.
        ''' </summary>
        Public Sub New()
            'Setze den Byte - Datentypen
            mBytTypId = AnalyseType()
        End Sub

        Public Sub New(ByVal TagID As Integer)
            'Setze den Byte - Datentypen
            mBytTypId = AnalyseType()
            'Setze den Tag - ID
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As NativeType)
            'Setze den Byte - Datentypen
            mBytTypId = AnalyseType()
            'Setze den Tag - ID
            Me.TagID = TagID

            Me.Value = Value
        End Sub

        ''' <summary>
        ''' After decoding, the type id read from the record must equal the one NativeType maps to;
        ''' e.g. a record with type id 6 loads only into KsTlvBinNative(Of Int32).
        ''' </summary>
        Public Sub New(ByVal Data() As Byte)
            FromTlvBytes(Data)

            If mBytTypId <> AnalyseType() Then Throw New ArgumentOutOfRangeException("Data()", "Datatype given by binary data doesn't fit to generic data")
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, NeededBytes, 0, Info.TotLength)

            FromTlvBytes(NeededBytes)

            'Trage die Daten ein, wenn der Datentyp stimmt
            If mBytTypId <> AnalyseType() Then Throw New ArgumentOutOfRangeException("Data()", "Datatype given by binary data doesn't fit to generic data")
        End Sub

        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)

            'Trage die Daten ein, wenn der Datentyp stimmt
            If mBytTypId <> AnalyseType() Then Throw New ArgumentOutOfRangeException("Data()", "Datatype given by binary data doesn't fit to generic data")
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)

            'Trage die Daten ein, wenn der Datentyp stimmt
            If mBytTypId <> AnalyseType() Then Throw New ArgumentOutOfRangeException("Data()", "Datatype given by binary data doesn't fit to generic data")
        End Sub


        Public Property Value() As NativeType
            Get
                Try
                    'Teste auf die verschiedenen Datentypen
                    Select Case TC
                        Case TypeCode.Boolean
                            ' BitConverter.ToBoolean reads any non-zero first byte as True.
                            Return CType(CObj(BitConverter.ToBoolean(GetDataBytes, 0)), NativeType)

                        Case TypeCode.Byte
                            Return CType(CObj(GetDataBytes(0)), NativeType)

                        Case TypeCode.DateTime
                            ' ToBinary and FromBinary carry the DateTime's Kind along with its
                            ' ticks in eight bytes.
                            Return CType(CObj(DateTime.FromBinary(BitConverter.ToInt64(GetDataBytes, 0))), NativeType)

                        Case TypeCode.Decimal
                            ' The 16-byte payload holds the four Int32 of Decimal.GetBits in order
                            ' (low, middle, high, then sign and scale), each in BitConverter byte
                            ' order.
                            Dim deci(3) As Integer
                            Dim bytTmp() As Byte = GetDataBytes()
                            For i As Integer = 0 To 3
                                deci(i) = BitConverter.ToInt32(bytTmp, i * 4)
                            Next
                            Dim newDeci As New Decimal(deci)
                            Return CType(Convert.ChangeType(newDeci, GetType(NativeType)), NativeType)

                        Case TypeCode.Double
                            Return CType(CObj(BitConverter.ToDouble(GetDataBytes, 0)), NativeType)

                        Case TypeCode.Int16
                            Return CType(CObj(BitConverter.ToInt16(GetDataBytes, 0)), NativeType)

                        Case TypeCode.Int32
                            Return CType(CObj(BitConverter.ToInt32(GetDataBytes, 0)), NativeType)

                        Case TypeCode.Int64
                            Return CType(CObj(BitConverter.ToInt64(GetDataBytes, 0)), NativeType)

                        Case TypeCode.SByte
                            Dim Wert As Byte = GetDataBytes(0)
                            ' Maps the stored byte back to two's complement: 200 becomes 200 - 256
                            ' = -56, while 100 stays 100.
                            Return CType(CObj(CSByte(If(Wert > 127, CInt(Wert) - 256, CInt(Wert)))), NativeType)

                        Case TypeCode.Single
                            Return CType(CObj(BitConverter.ToSingle(GetDataBytes, 0)), NativeType)

                        Case TypeCode.String
                            ' Strings here use UTF-16 little-endian without a byte order mark,
                            ' unlike the UTF-8 and UTF-7 element classes.
                            Return CType(CObj(New UnicodeEncoding().GetString(GetDataBytes)), NativeType)

                        Case TypeCode.UInt16
                            Return CType(CObj(BitConverter.ToUInt16(GetDataBytes, 0)), NativeType)

                        Case TypeCode.UInt32
                            Return CType(CObj(BitConverter.ToUInt32(GetDataBytes, 0)), NativeType)

                        Case TypeCode.UInt64
                            Return CType(CObj(BitConverter.ToUInt64(GetDataBytes, 0)), NativeType)

                    End Select

                Catch ex As Exception
                    ' Any read error, such as a payload too short for the BitConverter call, is
                    ' rethrown as DAPBaseException with the target type name and the original
                    ' exception inside.
                    Throw New DAPBaseException("Error while converting to datatype """ & GetType(NativeType).FullName & """", _
                                                     "prop.Value.Get", ex)
                End Try
            End Get
            Set(ByVal Value As NativeType)
                Try
                    'Teste auf die verschiedenen Datentypen
                    Select Case TC

                        Case TypeCode.Boolean
                            ' Because TC matches NativeType, each Convert call receives a value
                            ' that already has the target type.
                            Dim Wert As Boolean = Convert.ToBoolean(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.Byte
                            Dim Wert As Byte = Convert.ToByte(Value)
                            Dim t(0) As Byte
                            t(0) = Wert
                            SetDataBytes(t)

                        Case TypeCode.DateTime
                            Dim Wert As DateTime = Convert.ToDateTime(Value)
                            ' ToBinary packs ticks and Kind into one Int64, giving eight payload
                            ' bytes.
                            SetDataBytes(BitConverter.GetBytes(Wert.ToBinary))

                        Case TypeCode.Decimal
                            Dim Wert As Decimal = Convert.ToDecimal(Value)
                            'Extrahiere die Integer aus dem Decimal-Wert
                            Dim deci() As Integer = Decimal.GetBits(Wert)

                            Dim t(15) As Byte
                            For i As Integer = 0 To 3
                                ' Each Int32 is written as four bytes at offset 4i, mirroring the
                                ' getter's read loop.
                                Array.ConstrainedCopy(BitConverter.GetBytes(deci(i)), 0, t, i * 4, 4)
                            Next

                            SetDataBytes(t)

                        Case TypeCode.Double
                            Dim Wert As Double = Convert.ToDouble(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.Int16
                            Dim Wert As Int16 = Convert.ToInt16(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.Int32
                            Dim Wert As Int32 = Convert.ToInt32(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.Int64
                            Dim Wert As Int64 = Convert.ToInt64(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.SByte
                            ' Masking with &HFF stores the two's-complement byte: -56 And &HFF
                            ' gives 200, which the getter turns back into -56.
                            Dim Wert As Byte = CByte(CInt(Convert.ToSByte(Value)) And &HFF)
                            Dim t(0) As Byte
                            t(0) = Wert
                            SetDataBytes(t)

                        Case TypeCode.Single
                            Dim Wert As Single = Convert.ToSingle(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.String
                            Dim Wert As String = Convert.ToString(Value)
                            ' Convert.ToString turns a Nothing string into an empty string, which
                            ' is stored as an empty payload.
                            SetDataBytes(New UnicodeEncoding().GetBytes(Wert))

                        Case TypeCode.UInt16
                            Dim Wert As UInt16 = Convert.ToUInt16(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.UInt32
                            Dim Wert As UInt32 = Convert.ToUInt32(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                        Case TypeCode.UInt64
                            Dim Wert As UInt64 = Convert.ToUInt64(Value)
                            SetDataBytes(BitConverter.GetBytes(Wert))

                    End Select
                Catch ex As Exception
                    ' Write errors are wrapped the same way as read errors, with the failing
                    ' exception kept as the inner exception.
                    Throw New DAPBaseException("Error while converting to datatype """ & GetType(NativeType).FullName & """", _
                                                     "prop.Value.Get", ex)
                End Try
            End Set
        End Property

#Region "Benötigte privaten Felder"
        Private Tmp As NativeType                       'Generic temporäre Variable
        ''' <summary>
        ''' The field initializer runs before each constructor body, so AnalyseType and Value can
        ''' rely on TC being set.
        ''' </summary>
        Private TC As TypeCode = Type.GetTypeCode(GetType(NativeType))     'Primitiver Datentyp
#End Region

#Region "Hilfs-Funktionen"
        'Analysieren des Typen
        Private Function AnalyseType() As Byte
            ' The returned numbers are the byte type ids written into records and checked against
            ' decoded ones; any TypeCode not listed throws, wrapped in a
            ' TypeInitializationException.
            Try
                'Teste auf die verschiedenen Datentypen
                Select Case TC
                    Case TypeCode.Boolean
                        Return 13

                    Case TypeCode.Byte
                        Return 1

                    Case TypeCode.DateTime
                        Return 11

                    Case TypeCode.Decimal
                        Return 12

                    Case TypeCode.Double
                        Return 10

                    Case TypeCode.Int16
                        Return 4

                    Case TypeCode.Int32
                        Return 6

                    Case TypeCode.Int64
                        Return 8

                    Case TypeCode.SByte
                        Return 2

                    Case TypeCode.Single
                        Return 9

                    Case TypeCode.String
                        Return 32

                    Case TypeCode.UInt16
                        Return 3

                    Case TypeCode.UInt32
                        Return 5

                    Case TypeCode.UInt64
                        Return 7

                End Select

                Throw New ApplicationException("Type is not supported by this generic class")
            Catch ex As Exception
                Throw New TypeInitializationException(GetType(TmxData).FullName, ex)
            End Try
        End Function
#End Region

    End Class


    ''' <summary>
    ''' Object container element: the payload is the BinaryFormatter serialization of a T, and
    ''' reading deserializes it through a KsTlvObjContBinder built for GetType(T).
    ''' </summary>
    <Serializable()> Public Class KsTlvBinObjCont(Of T)
        'DAP_ST_ObjCont(128)
        Inherits KsTlvBinBase

        Public Sub New()
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.ObjContainer
        End Sub

        Public Sub New(ByVal TagID As Integer)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.ObjContainer
            'Setze den Tag - ID
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Integer, ByVal Value As T)
            MyBase.New()
            'Setze den Byte - Datentypen
            mBytTypId = KsTlvBinDataTypes.ObjContainer
            'Setze den Tag - ID
            Me.TagID = TagID

            Me.Value = Value
        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()

            FromTlvBytes(Data)
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, NeededBytes, 0, Info.TotLength)

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Dim NeededBytes(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(NeededBytes, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(NeededBytes)
        End Sub

        Public Property Value() As T
            Get
                Try
                    ' MS is an instance field shared by both accessors; each use is closed in
                    ' Finally.
                    Me.MS = New MemoryStream(GetDataBytes)
                    MS.Position = 0
                    ' The binder is given GetType(T) and takes over type resolution during
                    ' Deserialize.
                    FMT.Binder = New KsTlvObjContBinder(GetType(T))
                    Return CType(FMT.Deserialize(MS), T)
                Catch ex As Exception
                    ' Any failure, including a payload that does not deserialize or a result not
                    ' convertible to T, returns Nothing, which is T's default.
                    Return Nothing
                Finally
                    MS.Close()
                End Try
            End Get
            Set(ByVal Value As T)
                ' With no Catch here, a value that BinaryFormatter cannot serialize, such as one
                ' whose type is not marked Serializable, raises to the caller and leaves the
                ' previous payload in place.
                Try
                    Me.MS = New MemoryStream
                    FMT.Serialize(MS, Value)
                    MS.Position = 0
                    ' ToArray copies the whole stream regardless of Position, so the payload is
                    ' the complete serialized graph.
                    SetDataBytes(MS.ToArray)
                Finally
                    MS.Close()
                End Try
            End Set
        End Property

#Region "Privatge Felder"
        Private MS As MemoryStream
        ''' <summary>
        ''' One formatter per element instance is shared by reads and writes, and the getter
        ''' replaces its Binder on every read.
        ''' </summary>
        Private FMT As New BinaryFormatter
#End Region

    End Class

End Namespace
