' Converts values to and from bytes in two ways: BinaryFormatter serialization to arrays, streams
' or Base64 text, and a compact raw encoding for primitive types chosen by the type code of T.
' ObjectToBytes and BytesToObject mirror each other. Each falls back to the BinaryFormatter pair
' for any type code it does not list, so data written by one must be read by the other with the
' same T. The fixed-size encodings use BitConverter and so follow the machine's byte order.
Imports ObleZa.Common.DAP.DapBinary
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace Global.ObleZa.Common.DAP.Tools

    ''' <summary>
    ''' Serializes to and from binary data
    ''' </summary>
    Public Class DapBinSerializer

        ''' <summary>Deserializs from byte array</summary>
        ''' <typeparam name="T">Data type to serialize from</typeparam>
        ''' <param name="Data">byte array</param>
        ''' <returns>serialized data</returns>
        Public Shared Function Deserialize(Of T)(Data As Byte()) As T
            ' The position is reset to 0 before reading. The deserialized object is converted to T
            ' on return, which throws if the stored object is not a T.
            Dim mem As MemoryStream = New MemoryStream(Data)
            Dim Formatter As BinaryFormatter = New BinaryFormatter
            mem.Position = 0
            Return Formatter.Deserialize(mem)
        End Function

        ''' <summary>Deserializs from stream</summary>
        ''' <typeparam name="T">Data type to serialize from</typeparam>
        ''' <param name="Data">Stream</param>
        ''' <returns>serialized data</returns>
        Public Shared Function Deserialize(Of T)(Data As Stream) As T
            Dim Formatter As BinaryFormatter = New BinaryFormatter
            ' Rewinds the caller's stream, so the stream must be seekable and is read from its
            ' start wherever it was positioned. The stream is not closed here.
            Data.Position = 0
            Return Formatter.Deserialize(Data)
        End Function

        ''' <summary>Deserializs from Base64 data</summary>
        ''' <typeparam name="T">Data type to serialize from</typeparam>
        ''' <param name="DataBase64">base64 data</param>
        ''' <returns>serialized data</returns>
        Public Shared Function Deserialize(Of T)(DataBase64 As String) As T
            ' Invalid Base64 text raises FormatException from Convert.FromBase64String before any
            ' deserialization starts.
            Dim mem As MemoryStream = New MemoryStream(Convert.FromBase64String(DataBase64))
            Dim Formatter As BinaryFormatter = New BinaryFormatter
            mem.Position = 0
            Return Formatter.Deserialize(mem)
        End Function

        ''' <summary>Serializes tov byte array</summary>
        ''' <typeparam name="T">Data type to serialize from</typeparam>
        ''' <param name="Data">data</param>
        ''' <returns>Byte array</returns>
        Public Shared Function SerializeToBytes(Of T)(Data As T) As Byte()
            Dim Formatter As BinaryFormatter = New BinaryFormatter
            Dim mem As MemoryStream = New MemoryStream
            Formatter.Serialize(mem, Data)
            ' ToArray returns only the bytes written, not the buffer's spare capacity.
            Return mem.ToArray
        End Function

        ''' <summary>Serializes to stram data</summary>
        ''' <typeparam name="T">Data type to serialize from</typeparam>
        ''' <param name="Data">data</param>
        ''' <returns>memory stream object</returns>
        Public Shared Function SerializeToStream(Of T)(Data As T) As MemoryStream
            Dim Formatter As BinaryFormatter = New BinaryFormatter
            Dim mem As MemoryStream = New MemoryStream
            Formatter.Serialize(mem, Data)
            ' Returned without rewinding, so Position sits at the end. A caller reading it must
            ' reset Position first; Deserialize(Of T)(Stream) does this itself.
            Return mem
        End Function

        ''' <summary>Serializes to string (base64 format)</summary>
        ''' <typeparam name="T">Data type to serialize from</typeparam>
        ''' <param name="Data">data</param>
        ''' <returns>serialized binary data as string</returns>
        Public Shared Function SerializeToBase64(Of T)(Data As T) As String
            Dim Formatter As BinaryFormatter = New BinaryFormatter
            Dim mem As MemoryStream = New MemoryStream
            Formatter.Serialize(mem, Data)
            Return Convert.ToBase64String(mem.ToArray)
        End Function


        ''' <summary>Convert object to byte array.</summary>
        ''' <typeparam name="T">Object type</typeparam>
        ''' <param name="Data">Data object</param>
        ''' <returns>objekt data as binary array</returns>
        Public Shared Function ObjectToBytes(Of T)(Data As T) As Byte()

            ' Dispatch is on the declared type T, not the runtime type of Data. For T = Object the
            ' type code is Object, so the value goes through BinaryFormatter. Sizes are: Byte,
            ' SByte and Boolean one byte; Int16 and UInt16 two; Int32, UInt32 and Single four;
            ' Int64, UInt64, Double and DateTime eight; Decimal sixteen.
            Select Case Type.GetTypeCode(GetType(T))
                Case TypeCode.Boolean
                    Return BitConverter.GetBytes(Convert.ToBoolean(Data))
                Case TypeCode.Byte
                    Dim bytArry(0) As Byte
                    bytArry(0) = Convert.ToByte(Data)
                    Return bytArry
                Case TypeCode.DateTime
                    ' ToBinary packs the ticks and the Kind into one Int64, which
                    ' DateTime.FromBinary unpacks in BytesToObject.
                    Return BitConverter.GetBytes(Convert.ToDateTime(Data).ToBinary)
                Case TypeCode.Decimal
                    Dim bytData() As Byte
                    ' Decimal.GetBits returns four Int32 words: low, mid, high and flags. Each
                    ' word is written as 4 bytes at offset index*4, so the flags word lands in
                    ' bytes 12 to 15.
                    Dim intArray() As Int32 = Decimal.GetBits(Convert.ToDecimal(Data))
                    bytData = New Byte(16 - 1) {}
                    For lngCntrIntArray As Int32 = 0 To 3 Step 1
                        Array.ConstrainedCopy(BitConverter.GetBytes(intArray(lngCntrIntArray)), 0, bytData, lngCntrIntArray * 4, 4)
                    Next
                    Return bytData
                Case TypeCode.Double
                    Return BitConverter.GetBytes(Convert.ToDouble(Data))
                Case TypeCode.Int16
                    Return BitConverter.GetBytes(Convert.ToInt16(Data))
                Case TypeCode.Int32
                    Return BitConverter.GetBytes(Convert.ToInt32(Data))
                Case TypeCode.Int64
                    Return BitConverter.GetBytes(Convert.ToInt64(Data))
                Case TypeCode.SByte
                    Dim bytArry(0) As Byte
                    ' Masking keeps the two's-complement bit pattern: -1 becomes 255 and -128
                    ' becomes 128.
                    bytArry(0) = CByte(CInt(Convert.ToSByte(Data)) And &HFF)
                    Return bytArry
                Case TypeCode.Single
                    Return BitConverter.GetBytes(Convert.ToSingle(Data))
                Case TypeCode.String
                    ' Encodes as UTF-16 little-endian with no preamble, two bytes per char, so
                    ' "AB" gives 4 bytes.
                    Return New System.Text.UnicodeEncoding().GetBytes(Convert.ToString(Data))
                Case TypeCode.UInt16
                    Return BitConverter.GetBytes(Convert.ToUInt16(Data))
                Case TypeCode.UInt32
                    Return BitConverter.GetBytes(Convert.ToUInt32(Data))
                Case TypeCode.UInt64
                    Return BitConverter.GetBytes(Convert.ToUInt64(Data))
                Case Else
                    Return SerializeToBytes(Data)
            End Select

        End Function


        ''' <summary>Convert byte arry to object.</summary>
        ''' <typeparam name="T">Object type</typeparam>
        ''' <param name="Data">Data object</param>
        ''' <returns>object data</returns>
        Public Shared Function BytesToObject(Of T)(Data As Byte()) As T
            Dim Obj As Object
            Dim intData(3) As Int32
            Dim lngCntrIntArray As Int32

            ' Reads from offset 0 and ignores any trailing bytes. An array shorter than the type's
            ' width throws from BitConverter, and an empty array throws in the one-byte cases.
            Select Case Type.GetTypeCode(GetType(T))
                Case TypeCode.Boolean
                    Obj = BitConverter.ToBoolean(Data, 0)
                Case TypeCode.Byte
                    Obj = Data(0)
                Case TypeCode.DateTime
                    Obj = DateTime.FromBinary(BitConverter.ToInt64(Data, 0))
                Case TypeCode.Decimal
                    lngCntrIntArray = 0
                    For lngCntrIntData As Int32 = 0 To 3 Step 1
                        ' Rebuilds the four Decimal words in the order ObjectToBytes wrote them,
                        ' stepping the offset by 4 through 0, 4, 8 and 12.
                        intData(lngCntrIntData) = BitConverter.ToInt32(Data, lngCntrIntArray)
                        lngCntrIntArray += 4
                    Next
                    Obj = New Decimal(intData)
                Case TypeCode.Double
                    Obj = BitConverter.ToDouble(Data, 0)
                Case TypeCode.Int16
                    Obj = BitConverter.ToInt16(Data, 0)
                Case TypeCode.Int32
                    Obj = BitConverter.ToInt32(Data, 0)
                Case TypeCode.Int64
                    Obj = BitConverter.ToInt64(Data, 0)
                Case TypeCode.SByte
                    Obj = Data(0)
                Case TypeCode.Single
                    Obj = BitConverter.ToSingle(Data, 0)
                Case TypeCode.String
                    ' Decodes all of Data as UTF-16 little-endian, matching the encoding
                    ' ObjectToBytes uses.
                    Obj = New System.Text.UnicodeEncoding().GetString(Data)
                Case TypeCode.UInt16
                    Obj = BitConverter.ToUInt16(Data, 0)
                Case TypeCode.UInt32
                    Obj = BitConverter.ToUInt32(Data, 0)
                Case TypeCode.UInt64
                    Obj = BitConverter.ToUInt64(Data, 0)
                Case Else
                    ' Other types return directly through BinaryFormatter and skip the final
                    ' conversion.
                    Return Deserialize(Of T)(Data)
            End Select

            ' Converts the boxed value held in Obj to T.
            Return CType(Obj, T)

        End Function


    End Class

End Namespace
