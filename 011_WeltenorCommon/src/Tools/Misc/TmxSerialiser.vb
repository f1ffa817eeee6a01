' Converts objects to and from byte arrays, streams and Base64 text. General objects go through
' BinaryFormatter, while primitive values use BitConverter and strings use UTF-16. The generic
' methods pick their encoding from the declared type T, and the Ex methods pick it from the
' runtime type of the value passed in. Deserialize, the Serialize methods, ObjectToBytes and
' BytesToObject let exceptions reach the caller. BytesToObjectEx, CloneObject, SerializeObj and
' the DeserializeObj overloads catch them and return False or Nothing, and ObjectToBytesEx does so
' in its fallback path. Bytes from one encoding are readable only by the matching decoder, so both
' ends must use the same type.
Option Strict On
Option Explicit On
Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Tools.Misc

    <TmxCodeInfo("Jan Beispiel", "2009-11-12", "1.0.1")>
    Public Class TmxSerialiser

        '----------------------------------------------------------'
        ' AUSWAHL                                                  '
        '----------------------------------------------------------'
        <TmxCodeInfo("Jan Beispiel", "2009-11-05", "1.0.0")>
        Public Shared Function Deserialize(Of T)(ByVal Data As Byte()) As T
            ' The stream wraps the given array, so Data must not be Nothing. The final cast to T
            ' throws InvalidCastException if the stored object is of another type.
            Dim Mst As New MemoryStream(Data)
            Dim Bnf As New BinaryFormatter()

            Mst.Position = 0

            Return CType(Bnf.Deserialize(Mst), T)
        End Function
        <TmxCodeInfo("Jan Beispiel", "2009-11-05", "1.0.0")>
        Public Shared Function Deserialize(Of T)(ByVal Data As System.IO.Stream) As T
            Dim Bnf As New BinaryFormatter()

            ' Rewinding means the whole stream is read from its start, whatever position the
            ' caller left, so Data must be seekable. This lets a stream from SerializeToStream,
            ' whose position is at its end, be passed straight in.
            Data.Position = 0

            Return CType(Bnf.Deserialize(Data), T)
        End Function
        <TmxCodeInfo("Jan Beispiel", "2009-11-05", "1.0.0")>
        Public Shared Function Deserialize(Of T)(ByVal DataBase64 As String) As T
            ' Convert.FromBase64String throws FormatException for text that is not valid Base64,
            ' before any deserialization starts.
            Dim Mst As New MemoryStream(Convert.FromBase64String(DataBase64))
            Dim Bnf As New BinaryFormatter()

            Mst.Position = 0

            Return CType(Bnf.Deserialize(Mst), T)
        End Function

        <TmxCodeInfo("Jan Beispiel", "2009-11-05", "1.0.0")>
        Public Shared Function SerializeToBytes(Of T)(ByVal Data As T) As Byte()
            Dim Bnf As New BinaryFormatter()
            Dim Mst As New MemoryStream()

            ' BinaryFormatter needs every object in the graph to be marked serializable; otherwise
            ' Serialize throws a SerializationException that reaches the caller.
            Bnf.Serialize(Mst, Data)

            ' ToArray copies the whole written content regardless of the stream position.
            Return Mst.ToArray()
        End Function
        <TmxCodeInfo("Jan Beispiel", "2009-11-05", "1.0.0")>
        Public Shared Function SerializeToStream(Of T)(ByVal Data As T) As System.IO.MemoryStream
            Dim Bnf As New BinaryFormatter()
            Dim Mst As New MemoryStream()

            Bnf.Serialize(Mst, Data)

            ' The returned stream's Position is at the end of the written data, so a caller
            ' reading it directly must first set Position to 0.
            Return Mst
        End Function
        <TmxCodeInfo("Jan Beispiel", "2009-11-05", "1.0.0")>
        Public Shared Function SerializeToBase64(Of T)(ByVal Data As T) As String
            Dim Bnf As New BinaryFormatter()
            Dim Mst As New MemoryStream()

            Bnf.Serialize(Mst, Data)

            ' Base64 gives four characters for every three bytes, padded with '=', so 30
            ' serialized bytes become a 40-character string.
            Return Convert.ToBase64String(Mst.ToArray())
        End Function

        '----------------------------------------------------------'
        ' SCHNELLKONVERTERUNG                                      '
        '----------------------------------------------------------'
        <TmxCodeInfo("Jan Beispiel", "2009-11-12", "1.0.1")>
        Public Shared Function ObjectToBytes(Of T)(ByVal Data As T) As Byte()
            ' The TypeCode of the declared type T selects the encoding, not the value's runtime
            ' type. A T of Object falls to the Case Else serializer even if the value is a
            ' primitive. BitConverter writes in the machine's byte order, so the reading side must
            ' share it.
            Select Case System.Type.GetTypeCode(GetType(T))
                Case System.TypeCode.Boolean
                    Dim Temp As Boolean = Convert.ToBoolean(Data)

                    ' BitConverter writes a Boolean as a single byte, 1 for True and 0 for False.
                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Byte
                    Dim Temp(0) As Byte

                    Temp(0) = Convert.ToByte(Data)

                    Return Temp

                Case System.TypeCode.DateTime
                    Dim Temp As DateTime = Convert.ToDateTime(Data)

                    ' ToBinary packs the ticks and the Kind into one Int64, giving 8 bytes that
                    ' DateTime.FromBinary in BytesToObject turns back into a DateTime.
                    Return BitConverter.GetBytes(Temp.ToBinary)

                Case System.TypeCode.Decimal
                    ' GetBits returns four Int32 values: the low, middle and high 32 bits of the
                    ' 96-bit integer, then a flags word with scale and sign. For example, 1.5
                    ' gives 15, 0, 0 and 65536 (scale 1 in bits 16 to 23). On a little-endian
                    ' machine the 16 bytes therefore start 0F 00 00 00 and end 00 00 01 00.
                    Dim Bits As Integer() = System.Decimal.GetBits(Convert.ToDecimal(Data))
                    Dim Temp(15) As Byte
                    Dim i As Integer = 0

                    For i = 0 To 3
                        ' Each Int32 fills its own 4-byte slot at offset i * 4, that is 0, 4, 8
                        ' and 12, the order in which BytesToObject reads them back.
                        Array.ConstrainedCopy(BitConverter.GetBytes(Bits(i)), 0, Temp, i * 4, 4)
                    Next

                    Return Temp

                Case System.TypeCode.Double
                    Dim Temp As Double = Convert.ToDouble(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Int16
                    Dim Temp As Int16 = Convert.ToInt16(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Int32
                    Dim Temp As Int32 = Convert.ToInt32(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Int64
                    Dim Temp As Int64 = Convert.ToInt64(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.SByte
                    Dim Temp(0) As Byte

                    ' Masking the widened value with &HFF keeps its two's-complement bit pattern,
                    ' so -1 becomes 255 and 5 stays 5. A direct CByte of a negative SByte would
                    ' overflow.
                    Temp(0) = CByte(CInt(Convert.ToSByte(Data)) And &HFF)

                    Return Temp

                Case System.TypeCode.Single
                    Dim Temp As Single = Convert.ToSingle(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.String
                    Dim Temp As String = Convert.ToString(Data)

                    ' UnicodeEncoding.GetBytes writes UTF-16 little-endian without a byte order
                    ' mark, two bytes per code unit. So "Hi" gives 4 bytes and an empty string
                    ' gives an empty array.
                    Return New System.Text.UnicodeEncoding().GetBytes(Temp)

                Case System.TypeCode.UInt16
                    Dim Temp As UInt16 = Convert.ToUInt16(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.UInt32
                    Dim Temp As UInt32 = Convert.ToUInt32(Data)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.UInt64
                    Dim Temp As UInt64 = Convert.ToUInt64(Data)

                    Return BitConverter.GetBytes(Temp)

                ' Char, Object and every other type code not listed above go through
                ' BinaryFormatter. The result carries the formatter's type header and is read back
                ' by the Case Else of BytesToObject.
                Case Else
                    'Alles andere via "Deserialisierung" ausführen
                    Return SerializeToBytes(Data)
            End Select

        End Function

        <TmxCodeInfo("Jan Beispiel", "2009-12-21", "1.0.3", LastChangeDesc:="Konvertierung des Objektes in ein Bytearray, wenn DATA vom Typ ""Byte[]""")>
        Public Overloads Shared Function ObjectToBytesEx(ByVal Data As Object) As Byte()
            ' Here the runtime type of Data selects the case, so a boxed Integer passed as Object
            ' still gets the 4-byte encoding. Data must not be Nothing, since GetType is called
            ' outside any Try and throws NullReferenceException.
            Select Case System.Type.GetTypeCode(Data.GetType)
                Case System.TypeCode.Boolean
                    Dim Temp As Boolean = CType(Data, Boolean)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Byte
                    Dim Temp(0) As Byte

                    Temp(0) = CType(Data, Byte)

                    Return Temp

                Case System.TypeCode.DateTime
                    Dim Temp As DateTime = CType(Data, DateTime)

                    Return BitConverter.GetBytes(Temp.ToBinary)

                Case System.TypeCode.Decimal
                    Dim Bits As Integer() = System.Decimal.GetBits(CType(Data, Decimal))
                    Dim Temp(15) As Byte
                    Dim i As Integer = 0

                    For i = 0 To 3
                        Array.ConstrainedCopy(BitConverter.GetBytes(Bits(i)), 0, Temp, i * 4, 4)
                    Next

                    Return Temp

                Case System.TypeCode.Double
                    Dim Temp As Double = CType(Data, Double)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Int16
                    Dim Temp As Int16 = CType(Data, Int16)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Int32
                    Dim Temp As Int32 = CType(Data, Int32)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.Int64
                    Dim Temp As Int64 = CType(Data, Int64)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.SByte
                    Dim Temp(0) As Byte

                    Temp(0) = CByte(CInt(CType(Data, SByte)) And &HFF)

                    Return Temp

                Case System.TypeCode.Single
                    Dim Temp As Single = CType(Data, Single)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.String
                    Dim Temp As String = CType(Data, String)

                    Return New System.Text.UnicodeEncoding().GetBytes(Temp)

                Case System.TypeCode.UInt16
                    Dim Temp As UInt16 = CType(Data, UInt16)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.UInt32
                    Dim Temp As UInt32 = CType(Data, UInt32)

                    Return BitConverter.GetBytes(Temp)

                Case System.TypeCode.UInt64
                    Dim Temp As UInt64 = CType(Data, UInt64)

                    Return BitConverter.GetBytes(Temp)

                Case Else
                    'Alles andere via "Deserialisierung" ausführen
                    Try
                        ' A byte array is returned as it stands, with no serializer header, so raw
                        ' buffers pass through. Arrays of any other element type are serialized
                        ' like other objects.
                        If Data.GetType.IsArray Then
                            'Array
                            If System.Type.GetTypeCode(Data.GetType.GetElementType) = TypeCode.Byte Then
                                'Bytearray
                                Return CType(Data, Byte())
                            End If
                        End If

                        Dim MemS As New MemoryStream()
                        Dim BinF As New BinaryFormatter()

                        Try
                            ' A serialization failure, for example for a type without the
                            ' Serializable attribute, is caught and turned into a Nothing result,
                            ' and the Finally still closes the stream.
                            BinF.Serialize(MemS, Data)

                            MemS.Position = 0

                            Return MemS.ToArray()
                        Catch ex As Exception
                            Return Nothing
                        Finally
                            If Not MemS Is Nothing Then
                                MemS.Close()
                                MemS.Dispose()
                            End If
                        End Try

                    Catch ex As Exception
                        ' The outer handler turns any failure in the array checks into Nothing as
                        ' well, so callers of this fallback see Nothing rather than an exception.
                        Return Nothing
                    End Try
            End Select

        End Function


        <TmxCodeInfo("Jan Beispiel", "2009-11-12", "1.0.1")>
        Public Shared Function BytesToObject(Of T)(ByVal Data As Byte()) As T
            Dim Index As Integer
            ' The declared type T selects the decoding, mirroring ObjectToBytes. Every primitive
            ' case reads from offset 0, so Data must hold at least the type's size (for example 8
            ' bytes for Int64), or an exception is thrown.
            Select Case System.Type.GetTypeCode(GetType(T))
                Case System.TypeCode.Boolean
                    ' Passing the decoded value through Convert.ChangeType, which returns Object,
                    ' lets the compiler accept the cast to the generic T.
                    Return CType(Convert.ChangeType(BitConverter.ToBoolean(Data, 0), GetType(T)), T)

                Case System.TypeCode.Byte
                    Return CType(Convert.ChangeType(Data(0), GetType(T)), T)

                Case System.TypeCode.DateTime
                    Return CType(Convert.ChangeType(DateTime.FromBinary(BitConverter.ToInt64(Data, 0)), GetType(T)), T)

                Case System.TypeCode.Decimal
                    Dim Bits() As Integer = New Integer(3) {}
                    Dim i As Integer = 0

                    ' Index starts at 0 because VB initialises local variables, and it advances by
                    ' 4. The four Int32 values therefore come from offsets 0, 4, 8 and 12,
                    ' matching the layout written by ObjectToBytes.
                    For i = 0 To 3
                        Bits(i) = BitConverter.ToInt32(Data, Index)
                        Index += 4
                    Next

                    ' The Decimal constructor rebuilds the value from lo, mid, hi and flags, and
                    ' throws ArgumentException if the flags word holds an invalid scale or stray
                    ' bits.
                    Dim Temp As New Decimal(Bits)
                    Return CType(Convert.ChangeType(Temp, GetType(T)), T)

                Case System.TypeCode.Double
                    Return CType(Convert.ChangeType(BitConverter.ToDouble(Data, 0), GetType(T)), T)

                Case System.TypeCode.Int16
                    Return CType(Convert.ChangeType(BitConverter.ToInt16(Data, 0), GetType(T)), T)

                Case System.TypeCode.Int32
                    Return CType(Convert.ChangeType(BitConverter.ToInt32(Data, 0), GetType(T)), T)

                Case System.TypeCode.Int64
                    Return CType(Convert.ChangeType(BitConverter.ToInt64(Data, 0), GetType(T)), T)

                Case System.TypeCode.SByte
                    ' Xor &H80 followed by subtracting &H80 maps the unsigned byte back to its
                    ' signed value. For example, 255 gives 127 - 128 = -1, and 5 gives 133 - 128 =
                    ' 5.
                    Return CType(Convert.ChangeType(CSByte((CInt(Data(0)) Xor &H80) - &H80), GetType(T)), T)

                Case System.TypeCode.Single
                    Return CType(Convert.ChangeType(BitConverter.ToSingle(Data, 0), GetType(T)), T)

                Case System.TypeCode.String
                    ' The whole array is decoded as UTF-16 little-endian, so the string has half
                    ' as many characters as there are bytes.
                    Return CType(Convert.ChangeType(New System.Text.UnicodeEncoding().GetString(Data), GetType(T)), T)

                Case System.TypeCode.UInt16
                    Return CType(Convert.ChangeType(BitConverter.ToUInt16(Data, 0), GetType(T)), T)

                Case System.TypeCode.UInt32
                    Return CType(Convert.ChangeType(BitConverter.ToUInt32(Data, 0), GetType(T)), T)

                Case System.TypeCode.UInt64
                    Return CType(Convert.ChangeType(BitConverter.ToUInt64(Data, 0), GetType(T)), T)

                ' The fallback delegates to Deserialize(Of T), which throws if the bytes are not a
                ' serialized object castable to T.
                Case Else
                    'Alles andere via "Deserialisierung" ausführen
                    Return Deserialize(Of T)(Data)
            End Select
        End Function

        <TmxCodeInfo("Jan Beispiel", "2009-11-12", "1.0.1")>
        Public Shared Function BytesToObjectEx(ByRef Data As Byte(), ByRef Target As Object) As Boolean
            Dim Index As Integer
            Try
                ' The runtime type of the value already in Target selects the decoding, so the
                ' caller must preset Target with a value of the wanted type, for example 0I to
                ' read an Int32. A Target of Nothing throws inside the Try, and the method returns
                ' False.
                Select Case System.Type.GetTypeCode(Target.GetType)
                    Case System.TypeCode.Boolean
                        Target = BitConverter.ToBoolean(Data, 0)

                    Case System.TypeCode.Byte
                        Target = Data(0)

                    Case System.TypeCode.DateTime
                        Target = DateTime.FromBinary(BitConverter.ToInt64(Data, 0))

                    Case System.TypeCode.Decimal
                        Dim Bits() As Integer = New Integer(3) {}
                        Dim i As Integer

                        ' Decimal decoding follows the same 0, 4, 8, 12 layout as BytesToObject,
                        ' and Index again starts at 0 by default.
                        For i = 0 To 3
                            Bits(i) = BitConverter.ToInt32(Data, Index)
                            Index += 4
                        Next

                        Target = New Decimal(Bits)

                    Case System.TypeCode.Double
                        Target = BitConverter.ToDouble(Data, 0)

                    Case System.TypeCode.Int16
                        Target = BitConverter.ToInt16(Data, 0)

                    Case System.TypeCode.Int32
                        Target = BitConverter.ToInt32(Data, 0)

                    Case System.TypeCode.Int64
                        Target = BitConverter.ToInt64(Data, 0)

                    Case System.TypeCode.SByte
                        Target = CSByte((CInt(Data(0)) Xor &H80) - &H80)

                    Case System.TypeCode.Single
                        Target = BitConverter.ToSingle(Data, 0)

                    Case System.TypeCode.String
                        Target = New System.Text.UnicodeEncoding().GetString(Data)

                    Case System.TypeCode.UInt16
                        Target = BitConverter.ToUInt16(Data, 0)

                    Case System.TypeCode.UInt32
                        Target = BitConverter.ToUInt32(Data, 0)

                    Case System.TypeCode.UInt64
                        Target = BitConverter.ToUInt64(Data, 0)

                    Case Else
                        'Alles andere via "Deserialisierung" ausführen
                        Dim MemS As New MemoryStream(Data)
                        Dim BinF As New BinaryFormatter()
                        ' Here Target is replaced by whatever object the bytes hold, which may be
                        ' of a different type from the preset value.
                        Target = BinF.Deserialize(MemS)
                End Select

                Return True
            Catch ex As Exception
                ' Every failure, such as too few bytes, invalid Decimal flags or a bad serialized
                ' stream, is reported as False. Target is assigned only after its value is
                ' decoded, so on False it still holds its old value.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Makes a deep copy by serializing the object graph into memory and deserializing it
        ''' again, so every reachable object must be serializable; otherwise Nothing is returned.
        ''' </summary>
        Public Shared Function CloneObject(ByVal ObjToClone As Object) As Object
            Try
                Dim Binary As New BinaryFormatter()
                Dim Mystr As New MemoryStream()

                Binary.Serialize(Mystr, ObjToClone)
                ' Rewinding is required because Serialize leaves the stream at its end, where
                ' Deserialize would find no data.
                Mystr.Position = 0
                Return Binary.Deserialize(Mystr)

            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Gives the same bytes as SerializeToBytes, but takes the value as Object and reports
        ''' failures as Nothing instead of throwing.
        ''' </summary>
        Public Shared Function SerializeObj(ByVal ObjToSerialize As Object) As Byte()
            Try
                Dim Binary As New BinaryFormatter()
                Dim Mystr As New MemoryStream()

                Binary.Serialize(Mystr, ObjToSerialize)

                Return Mystr.ToArray

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function DeserializeObj(ByVal Base64String As String) As Object
            Try
                ' Invalid Base64 throws inside this Try and is reported as Nothing, the same way
                ' as failures in the MemoryStream overload.
                Return DeserializeObj(New MemoryStream(Convert.FromBase64String(Base64String)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function DeserializeObj(ByVal Data As Byte()) As Object
            Try
                Return DeserializeObj(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function DeserializeObj(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Length As Integer) As Object
            Try
                Dim MemS As New MemoryStream()

                ' Only the bytes from Offset to Offset + Length - 1 are copied into a fresh
                ' stream; for example, Offset 4 and Length 10 take Data(4) to Data(13). Write
                ' leaves the position at the end, and the MemoryStream overload rewinds it.
                MemS.Write(Data, Offset, Length)
                ' Assigning to the function name instead of returning lets the Dispose call run
                ' before the method exits.
                DeserializeObj = DeserializeObj(MemS)
                MemS.Dispose()
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function DeserializeObj(ByVal Data As MemoryStream) As Object
            Try
                Dim pBinary As New BinaryFormatter()

                ' Reading always starts at the beginning of the stream, whatever position the
                ' caller left, and the slice overload relies on this.
                Data.Position = 0

                Return pBinary.Deserialize(Data)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
