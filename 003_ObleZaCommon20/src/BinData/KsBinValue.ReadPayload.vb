Namespace BinData
''' <summary>Lesender Teil zu GetPayloadData: liest die Nutzdaten nach dem Datenwert Typ ein.</summary>
Partial Public Class KsBinValue

    ''' <summary>
    ''' Reads the payload written by GetPayloadData back into the value, according to the value
    ''' type already read from the header. The payload ends at NextPos; the stream is left there.
    ''' </summary>
    ''' <param name="Stream">Stream, positioned at the first payload byte</param>
    ''' <param name="PayloadLen">Length field of the packet</param>
    ''' <param name="NextPos">Position of the first byte after this packet</param>
    ''' <returns>True wenn erfolgreich</returns>
    Protected Function SetPayloadData(ByRef Stream As System.IO.Stream, ByVal PayloadLen As Int32, ByVal NextPos As Int64) As Boolean
        Try
            SetPayloadData = True
            Dim BR As New System.IO.BinaryReader(Stream)
            Dim UTF8Encoder As New System.Text.UTF8Encoding
            Dim DataLen As Int64 = NextPos - Stream.Position
            Dim Values As New ArrayList

            Select Case ValType
                Case KsBinDataValueType.Boolean
                    If Me.IsArray Then
                        _Value = BR.ReadBytes(CInt(DataLen)).Select(Function(b) b <> 0).ToArray
                    Else
                        _Value = BR.ReadBoolean
                    End If
                Case KsBinDataValueType.Byte
                    If Me.IsArray Then
                        _Value = BR.ReadBytes(CInt(DataLen))
                    Else
                        _Value = BR.ReadByte
                    End If
                Case KsBinDataValueType.SByte
                    If Me.IsArray Then
                        _Value = BR.ReadBytes(CInt(DataLen)).Select(Function(b) CSByte(If(b > 127, CInt(b) - 256, CInt(b)))).ToArray
                    Else
                        _Value = BR.ReadSByte
                    End If
                Case KsBinDataValueType.DateTime
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 8) - 1) As DateTime
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = DateTime.FromBinary(BR.ReadInt64)
                        Next
                        _Value = Arr
                    Else
                        _Value = DateTime.FromBinary(BR.ReadInt64)
                    End If
                Case KsBinDataValueType.TimeSpan
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 8) - 1) As TimeSpan
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = New TimeSpan(BR.ReadInt64)
                        Next
                        _Value = Arr
                    Else
                        _Value = New TimeSpan(BR.ReadInt64)
                    End If
                Case KsBinDataValueType.DbNull
                    If Me.IsArray Then
                        _Value = New DBNull() {}
                    Else
                        _Value = DBNull.Value
                    End If
                Case KsBinDataValueType.Decimal
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 16) - 1) As Decimal
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadDecimal
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadDecimal
                    End If
                Case KsBinDataValueType.Double
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 8) - 1) As Double
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadDouble
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadDouble
                    End If
                Case KsBinDataValueType.Single
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 4) - 1) As Single
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadSingle
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadSingle
                    End If
                Case KsBinDataValueType.Int16
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 2) - 1) As Int16
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadInt16
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadInt16
                    End If
                Case KsBinDataValueType.UInt16
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 2) - 1) As UInt16
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadUInt16
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadUInt16
                    End If
                Case KsBinDataValueType.Int32
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 4) - 1) As Int32
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadInt32
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadInt32
                    End If
                Case KsBinDataValueType.UInt32
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 4) - 1) As UInt32
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadUInt32
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadUInt32
                    End If
                Case KsBinDataValueType.Int64
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 8) - 1) As Int64
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadInt64
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadInt64
                    End If
                Case KsBinDataValueType.Uint64
                    If Me.IsArray Then
                        Dim Arr(CInt(DataLen \ 8) - 1) As UInt64
                        For i As Integer = 0 To Arr.Length - 1
                            Arr(i) = BR.ReadUInt64
                        Next
                        _Value = Arr
                    Else
                        _Value = BR.ReadUInt64
                    End If
                Case KsBinDataValueType.String
                    ' Each string is an Int32 UTF-8 byte count followed by the bytes.
                    If Me.IsArray Then
                        While Stream.Position < NextPos
                            Values.Add(UTF8Encoder.GetString(BR.ReadBytes(BR.ReadInt32)))
                        End While
                        _Value = CType(Values.ToArray(GetType(String)), String())
                    Else
                        _Value = UTF8Encoder.GetString(BR.ReadBytes(BR.ReadInt32))
                    End If
                Case KsBinDataValueType.KsBinNamedValue
                    ' Nested values are complete packets of their own.
                    If Me.IsArray Then
                        While Stream.Position < NextPos
                            Dim Val As New KsBinNamedValue
                            If Not Val.FromBytes(Stream) Then Return False
                            Values.Add(Val)
                        End While
                        _Value = CType(Values.ToArray(GetType(KsBinNamedValue)), KsBinNamedValue())
                    Else
                        Dim Val As New KsBinNamedValue
                        If Not Val.FromBytes(Stream) Then Return False
                        _Value = Val
                    End If
                Case KsBinDataValueType.KsBinValue
                    If Me.IsArray Then
                        While Stream.Position < NextPos
                            Dim Val As New KsBinValue
                            If Not Val.FromBytes(Stream) Then Return False
                            Values.Add(Val)
                        End While
                        _Value = CType(Values.ToArray(GetType(KsBinValue)), KsBinValue())
                    Else
                        Dim Val As New KsBinValue
                        If Not Val.FromBytes(Stream) Then Return False
                        _Value = Val
                    End If
                Case Else
                    ' UnknownOrEmpty, and types GetPayloadData writes nothing for.
                    _Value = Nothing
            End Select
            Stream.Position = NextPos
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
