' Wraps one value of any supported scalar, array or nested serializable type so it can be written
' as a length-prefixed binary packet and read back from one. Assigning Value records the runtime
' type in _ValType through SetValueType, and the typed ValueXxx properties convert the stored
' object on read, falling back to a default when the conversion throws. Writing goes GetBytes() to
' GetBytes(Stream), which writes a 12-byte header and then GetPayloadData; the length in that
' header comes from GetTotalLen, which builds on GetBaseLen, so GetBaseLen and GetPayloadData must
' agree byte for byte for every type. Reading goes FromBytes(Buffer, Offset) to FromBytes(Stream),
' which checks the header and hands the rest to SetPayloadData.
Imports ObleZa.Common20.BinData

Namespace BinData
''' <summary>Eine Klasse zur Verwaltung eines Datenwertes zur binären bwz. JSON Serialisierung</summary>
Partial Public Class KsBinValue
    Implements IKsBinSerial

    ''' <summary>
    ''' Mask for bit 30 (&amp;H40000000); ValType clears this bit so that a scalar type and its
    ''' array form land in the same Select Case branch.
    ''' </summary>
    Private Const cArrayFlag As Int32 = &H40000000
    ''' <summary>
    ''' Type tag written as the second Int32 of every packet; FromBytes rejects any packet whose tag
    ''' differs.
    ''' </summary>
    Private Const cDType As Int32 = 18

#Region " Properties of KsBinData Object"

    ''' <summary>
    ''' The raw stored object; Nothing counts as empty, and GetBaseLen then reports 0 payload bytes.
    ''' </summary>
    Private _Value As Object = Nothing
    ''' <summary>
    ''' Kept in step with _Value by SetValueType, but FromBytes overwrites it straight from the
    ''' stream; the array flag bit stays set here and is stripped only by ValType.
    ''' </summary>
    Protected _ValType As KsBinDataValueType = KsBinDataValueType.UnknownOrEmpty

#End Region

#Region "Konstruktoren der Klasse"

    ''' <summary>Standardkonstruktor</summary>
    Public Sub New()
    End Sub

#End Region

#Region " Properties of KsBinValue Object"

    ''' <summary>Setzt oder liefert den Standardwert</summary>
    Public Property Value() As Object
        Get
            Value = _Value
        End Get
        Set(ByVal Value As Object)
            ' Every typed setter below routes through here, so the value kind is always recomputed
            ' from the runtime type of the new object, never taken from which setter was used.
            _Value = Value
            SetValueType()
        End Set
    End Property

    ''' <summary>Setzt oder liefert einen Boolean Wert</summary>
    Public Property ValueBool() As Boolean
        Get
            Dim Rtn As Boolean
            Try
                ' CBool accepts numbers and strings such as "True"; a value it cannot convert
                ' throws, and the getter then returns False instead of passing on the exception.
                Rtn = CBool(_Value)
            Catch ex As Exception
                Rtn = False
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Boolean)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Byte Wert</summary>
    Public Property ValueByte() As Byte
        Get
            Dim Rtn As Byte
            Try
                ' Out-of-range values throw and fall back to 0, e.g. a stored Int32 of 300 gives 0
                ' here rather than a truncated byte.
                Rtn = CByte(_Value)
            Catch ex As Exception
                Rtn = Byte.MinValue
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Byte)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert ein Byte Array</summary>
    Public Property ValueBytes() As Byte()
        Get
            Dim Rtn As Byte()
            Try
                ' This succeeds only when the stored object really is a Byte array; any other
                ' object gives an empty array, not Nothing.
                Rtn = CType(_Value, Byte())
            Catch ex As Exception
                Rtn = New Byte() {}
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Byte())
            ' Replacing Nothing with an empty array makes SetValueType classify the value as
            ' ByteArray instead of UnknownOrEmpty.
            If Value Is Nothing Then
                Value = New Byte() {}
            End If
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen SByte Wert</summary>
    Public Property ValueSByte() As SByte
        Get
            Dim Rtn As SByte
            Try
                Rtn = CSByte(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As SByte)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen DateTime Wert</summary>
    Public Property ValueDate() As DateTime
        Get
            Dim Rtn As DateTime
            Try
                ' Strings are parsed with the current culture's date rules; anything unparsable
                ' yields the default DateTime.
                Rtn = CDate(_Value)
            Catch ex As Exception
                Rtn = New DateTime
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As DateTime)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Decimal Wert</summary>
    Public Property ValueDecimal() As Decimal
        Get
            Dim Rtn As Decimal
            Try
                ' A stored Double or a numeric string converts; a non-numeric string throws and
                ' returns Decimal.Zero.
                Rtn = CDec(_Value)
            Catch ex As Exception
                Rtn = Decimal.Zero
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Decimal)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Double Wert</summary>
    Public Property ValueDouble() As Double
        Get
            Dim Rtn As Double
            Try
                ' A non-numeric string throws and returns 0, so 0 cannot tell a stored zero apart
                ' from a failed conversion.
                Rtn = CDbl(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Double)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Short Wert (Int16)</summary>
    Public Property ValueInt16() As Int16
        Get
            Dim Rtn As Int16
            Try
                Rtn = CShort(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Int16)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Integer Wert (Int32)</summary>
    Public Property ValueInt32() As Int32
        Get
            Dim Rtn As Int32
            Try
                ' CInt rounds half to even, so a stored Double of 2.5 gives 2 and 3.5 gives 4;
                ' values beyond Int32 range throw and give 0.
                Rtn = CInt(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Int32)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Long Wert (Int64)</summary>
    Public Property ValueInt64() As Int64
        Get
            Dim Rtn As Int64
            Try
                ' Like the other integer getters, fractional values are rounded rather than
                ' truncated, and overflow falls back to 0.
                Rtn = CLng(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Int64)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen Single Wert</summary>
    Public Property ValueSingle() As Single
        Get
            Dim Rtn As Single
            Try
                Rtn = CSng(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As Single)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen String Wert</summary>
    Public Property ValueString() As String
        Get
            Dim Rtn As String
            Try
                ' Numbers are turned into their string form; only objects with no string
                ' conversion reach the String.Empty fallback.
                Rtn = CStr(_Value)
            Catch ex As Exception
                Rtn = String.Empty
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As String)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen TimeSpan Wert</summary>
    Public Property ValueTimeSpan() As TimeSpan
        Get
            Dim Rtn As TimeSpan
            Try
                ' TimeSpan is a structure, so this unboxes only a stored TimeSpan; any other
                ' object gives a zero TimeSpan.
                Rtn = CType(_Value, TimeSpan)
            Catch ex As Exception
                Rtn = New TimeSpan
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As TimeSpan)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen UShort Wert (UInt16)</summary>
    Public Property ValueUInt16() As UInt16
        Get
            Dim Rtn As UInt16
            Try
                Rtn = CUShort(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As UInt16)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen UInteger Wert (UInt32)</summary>
    Public Property ValueUInt32() As UInt32
        Get
            Dim Rtn As UInt32
            Try
                Rtn = CUInt(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As UInt32)
            Me.Value = Value
        End Set
    End Property
    ''' <summary>Setzt oder liefert einen ULong Wert (UInt64)</summary>
    Public Property ValueUInt64() As UInt64
        Get
            Dim Rtn As UInt64
            Try
                ' Negative numbers cannot convert to an unsigned type and fall back to 0, e.g. a
                ' stored -1 gives 0.
                Rtn = CULng(_Value)
            Catch ex As Exception
                Rtn = 0
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As UInt64)
            Me.Value = Value
        End Set
    End Property

    ''' <summary>Setzt oder liefert einen DBNULL Wert</summary>
    Public Property ValueDBNull() As DBNull
        Get
            Dim Rtn As DBNull
            Try
                ' A stored object of another type throws here and the getter returns DBNull.Value.
                Rtn = CType(_Value, DBNull)
            Catch ex As Exception
                Rtn = DBNull.Value
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As DBNull)
            Me.Value = Value
        End Set
    End Property

    ''' <summary>Setzt oder liefert ein KsBinValue Objekt</summary>
    Public Property ValueKsBinVal() As KsBinValue
        Get
            Dim Rtn As KsBinValue
            Try
                ' A reference cast: a stored object of another type gives Nothing instead of an
                ' exception.
                Rtn = CType(_Value, KsBinValue)
            Catch ex As Exception
                Rtn = Nothing
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As KsBinValue)
            Me.Value = Value
        End Set
    End Property

    ''' <summary>Setzt oder liefert ein KsBinNamedValue Objekt</summary>
    Public Property ValueKsBinNmeVal() As KsBinNamedValue
        Get
            Dim Rtn As KsBinNamedValue
            Try
                Rtn = CType(_Value, KsBinNamedValue)
            Catch ex As Exception
                Rtn = Nothing
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As KsBinNamedValue)
            Me.Value = Value
        End Set
    End Property

    ''' <summary>Setzt oder liefert ein KsBinObject Objekt</summary>
    Public Property ValueKsBinObj() As KsBinObject
        Get
            Dim Rtn As KsBinObject
            Try
                Rtn = CType(_Value, KsBinObject)
            Catch ex As Exception
                Rtn = Nothing
            End Try
            Return Rtn
        End Get
        Set(ByVal Value As KsBinObject)
            Me.Value = Value
        End Set
    End Property

    ''' <summary>Meldet ob der Datenwert ein Array ist</summary>
    Public ReadOnly Property IsArray() As Boolean
        Get
            ' Tests the enum's KsArrayFlag bit in the raw _ValType, the only place that tells an
            ' array apart from a scalar once ValType has cleared the flag.
            Return ((_ValType And KsBinDataValueType.KsArrayFlag) = KsBinDataValueType.KsArrayFlag)
        End Get
    End Property
    ''' <summary>Meldet den Datenwert Typ des Inhalts</summary>
    Public ReadOnly Property ValType() As KsBinDataValueType
        Get
            ' Clears bit 30 so callers and the Select Case blocks see the element type; scalar and
            ' array forms of one type give the same result here.
            Return _ValType And CType(Not cArrayFlag, KsBinDataValueType) 'Liefert ohne dem Array Flag
        End Get
    End Property

#End Region

#Region " Public Methodes of KsBinData Object"

    ''' <summary>
    ''' Liest die komplette Binäre Struktur eines Datenobjektes aus einem den Stream in das Object ein
    ''' </summary>
    ''' <param name="Buffer">Der Puffer aus dem das Objekt gelesen wird</param>
    ''' <param name="Offset">Byteposition des ersten Bytes des Objektes im Puffer</param>
    ''' <returns>True wenn erfolgreich</returns>
    Public Overridable Function FromBytes(ByRef Buffer As Byte(), ByVal Offset As Int32) As Boolean Implements IKsBinSerial.FromBytes
        Try
            FromBytes = True 'initialisierung

            ' The first Int32 counts the bytes after itself, so 4 is added for the length field;
            ' for a single Int32 value the field holds 12 and TotalLen is 16.
            Dim TotalLen As Int32 = BitConverter.ToInt32(Buffer, Offset) + 4 'Kompletter länger des Packets Alle Bytes
            ' Views just this packet's bytes; if Offset plus TotalLen runs past the buffer end the
            ' constructor throws and the method returns False.
            Dim MS As New System.IO.MemoryStream(Buffer, Offset, TotalLen)
            MS.Position = 0

            ' Held in a Stream-typed variable so the argument matches the ByRef Stream parameter
            ' of the overload it calls.
            Dim Stream As System.IO.Stream = MS
            FromBytes = FromBytes(Stream)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Liest die komplette Binäre Struktur eines Datenobjektes aus dem Stream in das Object ein.
    ''' Achtung: Liest auch die Länge des Packets aus!
    ''' </summary>
    ''' <param name="Stream">Das Stream Object das zu lesen ist</param>
    ''' <returns>True wenn erfolgreich</returns>
    Public Overridable Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
        Dim BR As System.IO.BinaryReader
        Try
            FromBytes = True 'Initialisierung

            ' The reader is not disposed, because disposing a BinaryReader also closes the
            ' caller's stream.
            BR = New System.IO.BinaryReader(Stream)

            ' This is the GetTotalLen value written by GetBytes, i.e. the bytes from the type tag
            ' to the end of the payload.
            Dim PayLoadLen As Int32 = BR.ReadInt32    'Länge der Nutzdatan ohne Längen und Datentyp angabe
            Dim StartPos As Int64 = Stream.Position   'Startpossition des Blocks nach der Länge. Ist als nachfolgendes feld DatenTyp enthalten
            Dim DataType As Int32 = BR.ReadInt32
            ' A wrong tag returns False before _ValType is touched, so the object keeps its old
            ' state in that case.
            If DataType <> cDType Then
                Return False
            End If
            ' Set before the payload is parsed; if SetPayloadData then fails, _ValType already
            ' holds the new kind while the value may not match it.
            _ValType = CType(BR.ReadInt32, KsBinDataValueType)


            ' StartPos lies just past the length field, so StartPos plus that length marks the end
            ' of this packet, e.g. 4 + 12 = 16 for a single Int32.
            Dim NextPos As Int64 = StartPos + PayLoadLen             'Die Position ab der Nächste Block folgt
            ' The stream now sits right after the 12-byte header; the result of SetPayloadData
            ' becomes the result of the whole read.
            FromBytes = SetPayloadData(Stream, PayLoadLen, NextPos)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Liefert die komplette Binäre Struktur eines Datenobjektes, also auch die Startblocklänge im Puffer.
    ''' Kann die Destination in der Länge verändern. Besser GetBytes(ByRef Stream As System.IO.Stream) benutzen
    ''' </summary>
    ''' <returns>True wenn erfolgreich</returns>
    Public Overridable Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
        Try
            ' Collects the packet in memory so the caller gets exactly the packet bytes.
            Dim MS As New System.IO.MemoryStream
            Dim Stream As System.IO.Stream = MS
            If GetBytes(Stream) Then
                GetBytes = MS.ToArray
            Else
                ' A failed write gives an empty array, so callers check Length rather than
                ' catching an exception.
                GetBytes = New Byte() {}
            End If
            ' Safe to dispose here because ToArray has already copied the contents out.
            MS.Dispose()
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Stellt die komplette Binäre Struktur eines Datenobjektes in den Stream zur Verfügung.
    ''' Die Binäre struktur hat die Form:
    ''' Int32 totallen, Int32 DataType, Int32 ValueType, Data[PayloadLen]
    ''' </summary>
    ''' <returns>True wenn erfolgreich</returns>
    Public Overridable Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
        Dim BW As System.IO.BinaryWriter
        Dim PacketPos As Int64
        Dim PacketTotalLen As Int32

        Try
            GetBytes = True 'initialisierung

            ' The writer is not disposed, because disposing a BinaryWriter would also close the
            ' caller's stream, which nested GetBytes calls keep writing to.
            BW = New System.IO.BinaryWriter(Stream)

            'globale Länge des Objektes
            PacketPos = Stream.Position
            ' Computed from the current value before any payload byte is written, so it must match
            ' exactly what GetPayloadData writes afterwards.
            PacketTotalLen = GetTotalLen()
            BW.Write(PacketTotalLen)

            'Typ kennung
            BW.Write(cDType)
            'Datenwert Typ
            BW.Write(CType(_ValType, Int32))

            ' The header is 12 bytes in all: length, type tag and value kind, each an Int32.
            GetBytes = GetPayloadData(BW)
            BW.Flush()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Liefert die Länge des Gesamten Datenobjektes im Puffer</summary>
    ''' <remarks>TotalLen = PayLoadLen + 8</remarks>
    Public Overridable Function GetTotalLen() As Int32 Implements IKsBinSerial.GetTotalLen
        ' The 8 covers the type tag and value kind fields; e.g. the string "abc" gives a base of 3
        ' + 4 = 7 and a total of 15, so the full packet is 19 bytes.
        Return GetBaseLen() + 8
    End Function

    ''' <summary>Liefert die Länge der reinen Nutzdaten ohne Kopfinformationen im Puffer</summary>
    Public Overridable Function GetPayLoadLen() As Int32 Implements IKsBinSerial.GetPayLoadLen
        ' Same as GetBaseLen: only the value bytes, without the 8 header bytes that GetTotalLen
        ' adds.
        Return GetBaseLen()
    End Function

#End Region

#Region " Protected Methodes of KsBinData Object"

    ''' <summary>
    ''' Writes only the value bytes after the header, in the layout that GetBaseLen counts; the
    ''' caller's stream is written through BW and also directly through BW.BaseStream for nested
    ''' objects.
    ''' </summary>
    Protected Function GetPayloadData(ByRef BW As System.IO.BinaryWriter) As Boolean
        Try
            GetPayloadData = True
            Dim NeedLen As Int32
            ' Uses the flag-free ValType, so each branch serves both forms and IsArray picks a
            ' loop or a single write; a kind that matches no Case writes nothing and still reports
            ' True.
            Select Case ValType
                Case KsBinDataValueType.Boolean
                    If Me.IsArray Then
                        ' Array elements are written back to back with no count in front, so a
                        ' reader has to work out the element count from the payload length.
                        For Each Val As Boolean In CType(_Value, Boolean())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CBool(_Value))
                    End If
                Case KsBinDataValueType.Byte
                    If Me.IsArray Then
                        For Each Val As Byte In CType(_Value, Byte())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CByte(_Value))
                    End If
                Case KsBinDataValueType.DateTime
                    If Me.IsArray Then
                        For Each Val As DateTime In CType(_Value, DateTime())
                            ' ToBinary packs ticks and DateTimeKind into one Int64, giving the 8
                            ' bytes that GetBaseLen counts.
                            BW.Write(Val.ToBinary)
                        Next
                    Else
                        BW.Write(CDate(_Value).ToBinary)
                    End If
                Case KsBinDataValueType.TimeSpan
                    If Me.IsArray Then
                        For Each Val As TimeSpan In CType(_Value, TimeSpan())
                            ' Only the Int64 tick count is written, 8 bytes per element.
                            BW.Write(Val.Ticks)
                        Next
                    Else
                        BW.Write(CType(_Value, TimeSpan).Ticks)
                    End If
                Case KsBinDataValueType.DbNull
                    'Nichts Schreiben. DBNull hat keine Inhalte außer "Value". Sollte aber als feld angegeben werden 
                    If Me.IsArray Then BW.Write(CType(_Value, DBNull()).Length) 'Längenfeld der Liste
                Case KsBinDataValueType.Decimal
                    If Me.IsArray Then
                        For Each Val As Decimal In CType(_Value, Decimal())
                            ' BinaryWriter writes a Decimal as 16 bytes, matching the 16 per
                            ' element in GetBaseLen.
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CDec(_Value))
                    End If
                Case KsBinDataValueType.Double
                    If Me.IsArray Then
                        For Each Val As Double In CType(_Value, Double())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CDbl(_Value))
                    End If
                Case KsBinDataValueType.Int16
                    If Me.IsArray Then
                        For Each Val As Int16 In CType(_Value, Int16())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CShort(_Value))
                    End If
                Case KsBinDataValueType.Int32
                    If Me.IsArray Then
                        For Each Val As Int32 In CType(_Value, Int32())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CInt(_Value))
                    End If
                Case KsBinDataValueType.Int64
                    If Me.IsArray Then
                        For Each Val As Int64 In CType(_Value, Int64())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CLng(_Value))
                    End If
                Case KsBinDataValueType.KsBinNamedValue
                    If Me.IsArray Then
                        For Each Val As KsBinNamedValue In CType(_Value, KsBinNamedValue())
                            With Val
                                ' Each element writes its own complete length-prefixed packet
                                ' straight into the underlying stream, so nested values nest whole
                                ' packets.
                                .GetBytes(BW.BaseStream)
                            End With
                        Next
                    Else
                        With CType(_Value, KsBinNamedValue)
                            ' Goes to BW.BaseStream, which works because the writer has nothing
                            ' buffered to interleave; GetPayloadData flushes at its end for the
                            ' writer's own bytes.
                            .GetBytes(BW.BaseStream)
                        End With
                    End If

                Case KsBinDataValueType.KsBinValue
                    If Me.IsArray Then
                        For Each Val As KsBinValue In CType(_Value, KsBinValue())
                            With Val
                                .GetBytes(BW.BaseStream)
                            End With
                        Next
                    Else
                        With CType(_Value, KsBinValue)
                            .GetBytes(BW.BaseStream)
                        End With
                    End If
                Case KsBinDataValueType.KsBinObject, KsBinDataValueType.KsBinNamedDataRow, KsBinDataValueType.KsBinRowset
                    ' These kinds have no array branch; the stored object is written as one packet
                    ' through its IKsBinSerial implementation.
                    With CType(_Value, IKsBinSerial)
                        .GetBytes(BW.BaseStream)
                    End With
                Case KsBinDataValueType.SByte
                    If Me.IsArray Then
                        For Each Val As SByte In CType(_Value, SByte())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CSByte(_Value))
                    End If
                Case KsBinDataValueType.Single
                    If Me.IsArray Then
                        For Each Val As Single In CType(_Value, Single())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CSng(_Value))
                    End If
                Case KsBinDataValueType.String
                    ' Strings are stored as UTF-8 with a byte-count prefix rather than
                    ' BinaryWriter's own string format, so the prefix matches GetBaseLen's count
                    ' of 4 plus the byte count.
                    Dim UTF8Encoder As New System.Text.UTF8Encoding
                    If Me.IsArray Then
                        For Each Val As String In CType(_Value, String())
                            ' The prefix counts bytes, not characters: "ä" gives 2, so "aä" is
                            ' written as 3 followed by 3 bytes.
                            NeedLen = UTF8Encoder.GetByteCount(Val)
                            BW.Write(NeedLen)
                            BW.Write(UTF8Encoder.GetBytes(Val))
                        Next
                    Else
                        Dim Val As String = CStr(_Value)
                        NeedLen = UTF8Encoder.GetByteCount(Val)
                        BW.Write(NeedLen)
                        BW.Write(UTF8Encoder.GetBytes(Val))
                    End If
                Case KsBinDataValueType.UInt16
                    If Me.IsArray Then
                        For Each Val As UInt16 In CType(_Value, UInt16())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CUShort(_Value))
                    End If
                Case KsBinDataValueType.UInt32
                    If Me.IsArray Then
                        For Each Val As UInt32 In CType(_Value, UInt32())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CUInt(_Value))
                    End If
                Case KsBinDataValueType.Uint64
                    If Me.IsArray Then
                        For Each Val As UInt64 In CType(_Value, UInt64())
                            BW.Write(Val)
                        Next
                    Else
                        BW.Write(CULng(_Value))
                    End If
            End Select
            ' Pushes out any bytes still held by the writer before the caller goes on using the
            ' stream.
            BW.Flush()
        Catch ex As Exception
            ' An element that cannot be cast, e.g. a Nothing entry in a string array, ends the
            ' write with False after part of the payload may already be in the stream.
            Return False
        End Try
    End Function

#End Region

#Region "Private Mehods of KsBinData Object"

    ''' <summary>Stelle den Datenwerttye abhängig vom übergebenen Value</summary>
    Private Sub SetValueType()
        ' Reset first so that Nothing, or any type not matched below, leaves the value kind as
        ' UnknownOrEmpty.
        _ValType = KsBinDataValueType.UnknownOrEmpty

        ' Only the first matching branch applies, so the order of these tests decides the kind.
        If TypeOf _Value Is Boolean Then
            _ValType = KsBinDataValueType.Boolean
        ElseIf TypeOf _Value Is Byte Then
            _ValType = KsBinDataValueType.Byte
        ElseIf TypeOf _Value Is Byte() Then
            _ValType = KsBinDataValueType.ByteArray
        ElseIf TypeOf _Value Is SByte Then
            _ValType = KsBinDataValueType.SByte
        ElseIf TypeOf _Value Is Int16 Then
            _ValType = KsBinDataValueType.Int16
        ElseIf TypeOf _Value Is UInt16 Then
            _ValType = KsBinDataValueType.UInt16
        ElseIf TypeOf _Value Is Int32 Then
            _ValType = KsBinDataValueType.Int32
        ElseIf TypeOf _Value Is UInt32 Then
            _ValType = KsBinDataValueType.UInt32
        ElseIf TypeOf _Value Is Int64 Then
            _ValType = KsBinDataValueType.Int64
        ElseIf TypeOf _Value Is UInt64 Then
            _ValType = KsBinDataValueType.Uint64
        ElseIf TypeOf _Value Is Single Then
            _ValType = KsBinDataValueType.Single
        ElseIf TypeOf _Value Is Double Then
            _ValType = KsBinDataValueType.Double
        ElseIf TypeOf _Value Is Decimal Then
            _ValType = KsBinDataValueType.Decimal
        ElseIf TypeOf _Value Is DateTime Then
            _ValType = KsBinDataValueType.DateTime
        ElseIf TypeOf _Value Is TimeSpan Then
            _ValType = KsBinDataValueType.TimeSpan
        ElseIf TypeOf _Value Is String Then
            _ValType = KsBinDataValueType.String
        ElseIf TypeOf _Value Is DBNull Then
            _ValType = KsBinDataValueType.DbNull

        ElseIf TypeOf _Value Is KsBinValue Then
            _ValType = KsBinDataValueType.KsBinValue
        ElseIf TypeOf _Value Is KsBinNamedValue Then
            _ValType = KsBinDataValueType.KsBinNamedValue
        ElseIf TypeOf _Value Is IKsBinSerial Then
            _ValType = KsBinDataValueType.KsBinObject

            'Arrays
        ElseIf TypeOf _Value Is Boolean() Then
            _ValType = KsBinDataValueType.BooleanArray
        ElseIf TypeOf _Value Is Byte() Then
            _ValType = KsBinDataValueType.ByteArray
        ElseIf TypeOf _Value Is SByte() Then
            _ValType = KsBinDataValueType.SByteArray
        ElseIf TypeOf _Value Is Int16() Then
            _ValType = KsBinDataValueType.Int16Array
        ElseIf TypeOf _Value Is UInt16() Then
            _ValType = KsBinDataValueType.UInt16Array
        ElseIf TypeOf _Value Is Int32() Then
            _ValType = KsBinDataValueType.Int32Array
        ElseIf TypeOf _Value Is UInt32() Then
            _ValType = KsBinDataValueType.UInt32Array
        ElseIf TypeOf _Value Is Int64() Then
            _ValType = KsBinDataValueType.Int64Array
        ElseIf TypeOf _Value Is UInt64() Then
            _ValType = KsBinDataValueType.Uint64Array
        ElseIf TypeOf _Value Is Single() Then
            _ValType = KsBinDataValueType.SingleArray
        ElseIf TypeOf _Value Is Double() Then
            _ValType = KsBinDataValueType.DoubleArray
        ElseIf TypeOf _Value Is Decimal() Then
            _ValType = KsBinDataValueType.DecimalArray
        ElseIf TypeOf _Value Is DateTime() Then
            _ValType = KsBinDataValueType.DateTimeArray
        ElseIf TypeOf _Value Is TimeSpan() Then
            _ValType = KsBinDataValueType.TimeSpanArray
        ElseIf TypeOf _Value Is String() Then
            _ValType = KsBinDataValueType.StringArray
        ElseIf TypeOf _Value Is DBNull() Then
            _ValType = KsBinDataValueType.DbNullArray

        ElseIf TypeOf _Value Is KsBinNamedValue() Then
            _ValType = KsBinDataValueType.KsBinNamedValueArray
        ElseIf TypeOf _Value Is KsBinValue() Then
            _ValType = KsBinDataValueType.KsBinValueArray

        End If
    End Sub

    ''' <summary>
    ''' Counts the value bytes that GetPayloadData writes; both GetTotalLen and GetPayLoadLen are
    ''' derived from it, so any format change has to be made in both places.
    ''' </summary>
    Protected Function GetBaseLen() As Int32
        Try
            ' An empty value has no payload, so the whole packet is just 12 header bytes with 8 as
            ' its length field.
            If _Value Is Nothing Then Return 0
            GetBaseLen = 0

            ' Fixed-size types take their element size and, for arrays, multiply it by the element
            ' count, e.g. an Int32 array of 3 gives 4 × 3 = 12.
            Select Case ValType
                Case KsBinDataValueType.Boolean
                    GetBaseLen = 1
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Boolean()).Length
                    End If
                Case KsBinDataValueType.Byte
                    GetBaseLen = 1
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Byte()).Length
                    End If
                Case KsBinDataValueType.DateTime
                    GetBaseLen = 8
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, DateTime()).Length
                    End If
                Case KsBinDataValueType.TimeSpan
                    GetBaseLen = 8
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, TimeSpan()).Length
                    End If
                Case KsBinDataValueType.DbNull
                    GetBaseLen = 0
                    ' Matches the single count Int32 that GetPayloadData writes for a DBNull
                    ' array, whatever its length.
                    If Me.IsArray Then GetBaseLen = 4 'Längenfeld der Liste
                Case KsBinDataValueType.Decimal
                    GetBaseLen = 16
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Decimal()).Length
                    End If
                Case KsBinDataValueType.Double
                    GetBaseLen = 8
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Double()).Length
                    End If
                Case KsBinDataValueType.Int16
                    GetBaseLen = 2
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Int16()).Length
                    End If
                Case KsBinDataValueType.Int32
                    GetBaseLen = 4
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Int32()).Length
                    End If
                Case KsBinDataValueType.Int64
                    GetBaseLen = 8
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Int64()).Length
                    End If
                Case KsBinDataValueType.KsBinObject, KsBinDataValueType.KsBinNamedDataRow, KsBinDataValueType.KsBinRowset
                    ' The extra 4 accounts for the nested packet's own length field, which its
                    ' GetTotalLen does not include.
                    GetBaseLen = CType(_Value, IKsBinSerial).GetTotalLen + 4 '+4 DLen Feld der Daten
                Case KsBinDataValueType.KsBinValue, KsBinDataValueType.KsBinNamedValue
                    If Me.IsArray Then
                        ' Each nested packet adds its total length plus its 4-byte length field,
                        ' e.g. two values of 12 each give 16 + 16 = 32.
                        For Each Obj As IKsBinSerial In CType(_Value, IKsBinSerial())
                            GetBaseLen += Obj.GetTotalLen + 4
                        Next
                    Else
                        GetBaseLen = CType(_Value, IKsBinSerial).GetTotalLen + 4
                    End If
                Case KsBinDataValueType.SByte
                    GetBaseLen = 1
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, SByte()).Length
                    End If
                Case KsBinDataValueType.Single
                    GetBaseLen = 4
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, Single()).Length
                    End If
                Case KsBinDataValueType.String
                    Dim UTF8Encoder As New System.Text.UTF8Encoding
                    If Me.IsArray Then
                        For Each Str As String In CType(_Value, String())
                            ' Each string adds its UTF-8 byte count plus a 4-byte prefix, e.g.
                            ' {"a", "bc"} gives (1 + 4) + (2 + 4) = 11.
                            GetBaseLen += UTF8Encoder.GetByteCount(Str) + 4 'Heder Feld Zeichnkettenlänge in Byte
                        Next
                    Else
                        GetBaseLen = UTF8Encoder.GetByteCount(CStr(_Value)) + 4 'Stringlänge in Byte
                    End If
                Case KsBinDataValueType.UInt16
                    GetBaseLen = 2
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, UInt16()).Length
                    End If
                Case KsBinDataValueType.UInt32
                    GetBaseLen = 4
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, UInt32()).Length
                    End If
                Case KsBinDataValueType.Uint64
                    GetBaseLen = 8
                    If Me.IsArray Then
                        GetBaseLen *= CType(_Value, UInt64()).Length
                    End If
            End Select

        Catch ex As Exception
            ' Any cast failure reports 0, so a packet whose value does not match its kind is sized
            ' as if it were empty.
            Return 0
        End Try
    End Function

#End Region

End Class

End Namespace
