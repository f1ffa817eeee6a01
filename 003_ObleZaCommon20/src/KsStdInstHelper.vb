' Provides bit-flag helpers for Int16, Int32 and Int64 values and conversions between raw bytes
' and hexadecimal text. The flag methods either take a ready mask or build a single-bit mask from
' a zero-based bit number, and they refuse bit numbers beyond the type's width. Every byte-to-hex
' overload ends up in the Stream version, which reads the stream from its start in 10240-byte
' blocks and puts the caller's position back afterwards. Every hex-to-byte overload ends up in the
' Stream version, which parses two-digit pairs into a MemoryStream. The array and stream wrappers
' only change how the result and the success flag are handed back.
Imports System.IO
Imports System.Runtime.CompilerServices

Public Class KsStdInstHelper

#Region "Bitwise Flag Handling"

#Region "Int32"

    ''' <summary>
    ''' Synchronized makes calls on the same helper instance run one at a time. A True State sets
    ''' every bit of Mask and False clears them. For example, Flags 5 with Mask 2 and True gives 7,
    ''' and Flags 5 with Mask 4 and False gives 1.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub FlgHandle(ByRef Flags As Int32, ByVal Mask As Int32, ByVal State As Boolean)
        If State Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
    End Sub

    ''' <summary>
    ''' Builds a one-bit mask from a zero-based bit number, then sets or clears that bit. When the
    ''' number is out of range it returns False and leaves Flags untouched.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgHandle(ByRef Flags As Int32, ByVal FlgNbr As Byte, ByVal State As Boolean) As Boolean

        ' Visual Basic masks an Int32 shift count to its low five bits, so without this guard bit
        ' number 32 would silently land on bit 0.
        If FlgNbr > 31 Then Return False

        ' Bit number 31 yields the sign bit, so setting it makes Flags negative.
        Dim Mask As Int32 = 1 << FlgNbr

        If State Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
        Return True
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgState(ByVal Flags As Int32, ByVal Mask As Int32) As Boolean
        ' True only when all bits of Mask are set. For example, Flags 6 and Mask 3 give 6 And 3 =
        ' 2, which differs from 3, so the result is False. A zero Mask always gives True.
        Return (Flags And Mask) = Mask
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgState(ByVal Flags As Int32, ByVal FlgNbr As Byte) As Boolean

        ' An out-of-range bit number reports False, the same answer as a cleared bit, so callers
        ' cannot tell the two cases apart.
        If FlgNbr > 31 Then Return False

        Dim Mask As Int32 = 1 << FlgNbr
        Return (Flags And Mask) = Mask
    End Function

#End Region

#Region "Int16"

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub FlgHandle(ByRef Flags As Int16, ByVal Mask As Int16, ByVal State As Boolean)
        If State Then
            ' Same set-or-clear logic as the Int32 version, applied to a 16-bit value.
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgHandle(ByRef Flags As Int16, ByVal FlgNbr As Byte, ByVal State As Boolean) As Boolean

        ' An Int16 has bits 0 to 15, so larger numbers are refused before shifting.
        If FlgNbr > 15 Then Return False

        ' Shifting CShort(1) keeps the mask 16-bit, and bit number 15 produces -32768.
        Dim Mask As Int16 = CShort(1) << FlgNbr

        If State Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
        Return True
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgState(ByVal Flags As Int16, ByVal Mask As Int16) As Boolean
        Return (Flags And Mask) = Mask
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgState(ByVal Flags As Int16, ByVal FlgNbr As Byte) As Boolean

        If FlgNbr > 15 Then Return False

        Dim Mask As Int16 = CShort(1) << FlgNbr
        Return (Flags And Mask) = Mask
    End Function

#End Region

#Region "Int64"

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub FlgHandle(ByRef Flags As Int64, ByVal Mask As Int64, ByVal State As Boolean)
        If State Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgHandle(ByRef Flags As Int64, ByVal FlgNbr As Byte, ByVal State As Boolean) As Boolean

        ' Bits 0 to 63 are valid for an Int64.
        If FlgNbr > 63 Then Return False

        ' The 1L literal makes the shift 64-bit. A plain 1 would stay Int32, and its shift count
        ' would wrap at 32.
        Dim Mask As Int64 = 1L << FlgNbr

        If State Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
        Return True
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgState(ByVal Flags As Int64, ByVal Mask As Int64) As Boolean
        Return (Flags And Mask) = Mask
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlgState(ByVal Flags As Int64, ByVal FlgNbr As Byte) As Boolean

        If FlgNbr > 63 Then Return False

        Dim Mask As Int64 = 1L << FlgNbr
        Return (Flags And Mask) = Mask
    End Function

#End Region

#End Region

#Region "ByteArray to Hexadecimal-String Conversion"

    ''' <summary>
    ''' Converts a array of bytes to a "Hex-String". WithWhiteSpace adds a whitespace
    ''' between every single converted byte.
    ''' </summary>
    ''' <param name="Stream">The Stream to segregate</param>
    ''' <param name="WithWhiteSpace">Should a whitespace be added?</param>
    ''' <param name="Result">The resulting string</param>
    Public Function DataToHexStr(ByVal Stream As Stream, ByVal WithWhiteSpace As Boolean, ByRef Result As String) As Boolean
        Dim IsOk As Boolean = True
        ' -1 marks a position that was never captured, so the Finally block leaves the stream
        ' alone when the failure happened before the position was read.
        Dim PosBackup As Long = -1

        Try
            If Stream Is Nothing Then
                Result = String.Empty
                Return False
            End If

            ' The starting position is saved for the Finally block, and the stream is rewound to
            ' 0, so the hex text always covers the whole stream rather than only the part after
            ' the current position.
            PosBackup = Stream.Position

            If Stream.Position > 0 And Stream.CanSeek Then Stream.Position = 0
            ' Each byte becomes two uppercase hex digits through the X2 format, so 10 becomes 0A
            ' and 255 becomes FF.
            Dim Buffer(10239) As Byte
            Dim ElemCount As Integer = 0
            Dim sBuff As New System.Text.StringBuilder
            ' Reading continues only while a read fills the whole 10240-byte buffer. The first
            ' shorter read, including a read of 0 bytes at the end of the stream, ends the loop.
            Do
                ElemCount = Stream.Read(Buffer, 0, Buffer.Length)

                If WithWhiteSpace Then
                    For I As Integer = 0 To ElemCount - 1
                        sBuff.Append(Buffer(I).ToString("X2") & " ")
                    Next
                Else
                    For I As Integer = 0 To ElemCount - 1
                        sBuff.Append(Buffer(I).ToString("X2"))
                    Next
                End If
            Loop While ElemCount >= Buffer.Length

            If WithWhiteSpace Then
                Result = sBuff.ToString
                ' In spaced mode every byte was followed by a space, so the last character is cut;
                ' bytes 1 and 255 give "01 FF". An empty stream leaves nothing to cut, so
                ' Substring throws and the call reports False with an empty Result.
                Result = Result.Substring(0, Result.Length - 1)
            Else
                Result = sBuff.ToString
            End If

            Return IsOk

        Catch ex As Exception
            Result = String.Empty
            ' IsOk never changes from True, so this always returns False.
            Return Not IsOk
        Finally
            ' Restores the saved position on seekable streams whether or not the conversion
            ' succeeded.
            If PosBackup > -1 And (Not Stream Is Nothing AndAlso Stream.CanSeek) Then Stream.Position = PosBackup
        End Try

    End Function

    ''' <summary>
    ''' Returns the text directly and passes the success flag out through IsOk.
    ''' </summary>
    Public Function DataToHexStr(ByVal Stream As Stream, ByVal WithWhiteSpace As Boolean, ByRef IsOk As Boolean) As String

        Try

            Dim RetVal As String = String.Empty
            IsOk = DataToHexStr(Stream, WithWhiteSpace, RetVal)
            Return RetVal

        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Fixes WithWhiteSpace to False, giving digits with no separators.
    ''' </summary>
    Public Function DataToHexStr(ByVal Stream As Stream, ByRef IsOk As Boolean) As String

        Try

            Dim RetVal As String = String.Empty
            IsOk = DataToHexStr(Stream, False, RetVal)
            Return RetVal

        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try

    End Function

    Public Function DataToHexStr(ByVal Stream As Stream) As String

        Try

            Dim RetVal As String = String.Empty
            ' Returns an empty string on failure, so a failure looks the same as an empty stream
            ' converted without spaces.
            If DataToHexStr(Stream, False, RetVal) Then Return RetVal
            Return String.Empty

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Converts a array of bytes to a "Hex-String". WithWhiteSpace adds a whitespace
    ''' between every single converted byte.
    ''' </summary>
    ''' <param name="Buffer"></param>
    ''' <param name="WithWhiteSpace"></param>
    ''' <param name="Result"></param>
    Public Function DataToHexStr(ByVal Buffer() As Byte, ByVal WithWhiteSpace As Boolean, ByRef Result As String) As Boolean

        Dim PosBackup As Long = -1

        Try
            ' Wraps the array in a MemoryStream so the Stream overload does all the work. A
            ' Nothing array makes the MemoryStream constructor throw, and the call lands in the
            ' catch.
            Return DataToHexStr(New MemoryStream(Buffer), WithWhiteSpace, Result)
        Catch ex As Exception
            Result = String.Empty
            ' Evaluates to False.
            Return Not True
        End Try

    End Function

    Public Function DataToHexStr(ByVal Buffer() As Byte, ByVal WithWhiteSpace As Boolean, ByRef IsOk As Boolean) As String

        Try

            Dim RetVal As String = String.Empty
            IsOk = DataToHexStr(Buffer, WithWhiteSpace, RetVal)
            Return RetVal

        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try

    End Function

    Public Function DataToHexStr(ByVal Buffer() As Byte, ByRef IsOk As Boolean) As String

        Try

            Dim RetVal As String = String.Empty
            IsOk = DataToHexStr(Buffer, False, RetVal)
            Return RetVal

        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try

    End Function

    Public Function DataToHexStr(ByVal Buffer() As Byte) As String

        Try

            Dim RetVal As String = String.Empty
            ' An empty string here means either failure or an empty array.
            If DataToHexStr(Buffer, False, RetVal) Then Return RetVal
            Return String.Empty

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Converts a "Hex-String" to a Byte-Array
    ''' </summary>
    ''' <param name="DataStr">The string to be converted</param>
    ''' <param name="Result">If the conversion was successful, it returns the converted array</param>
    ''' <returns>Returns True or False representing the success or failure of the conversion</returns>
    Public Function HexStrToData(ByVal DataStr As String, ByRef Result As Stream) As Boolean

        Try

            Dim RetVal As Boolean = True
            ' Spaced mode is chosen only when a space appears after the first character, because
            ' IndexOf returning 0 does not count. A Nothing DataStr throws here, and the call
            ' returns False.
            Dim IsWhiteSpaced As Boolean = DataStr.IndexOf(" ") > 0

            ' Trim drops leading and trailing spaces so that the three-character stride below
            ' starts on the first pair.
            If IsWhiteSpaced Then DataStr = DataStr.Trim

            ' A stream passed in by the caller is appended to at its current position. Otherwise a
            ' new MemoryStream is created, and it stays assigned to Result even if parsing fails
            ' later.
            If Result Is Nothing Then Result = New MemoryStream

            Dim Buffer(10239) As Byte
            Dim ElemCount As Integer = 0
            Dim StrPosCount As Integer = 0
            ' Holds the index of the last filled buffer slot; -1 means the buffer is empty.
            Dim ArrElemCount As Integer = -1

            If IsWhiteSpaced Then
                Do
                    ArrElemCount += 1
                    ' Each pair is parsed as hex in either letter case. A non-hex pair, or a
                    ' string shorter than two characters, throws, and the call returns False.
                    Buffer(ArrElemCount) = Byte.Parse(DataStr.Substring(StrPosCount, 2), System.Globalization.NumberStyles.HexNumber)
                    ' When the buffer is full, all 10240 bytes are written out and filling
                    ' restarts at slot 0.
                    If ArrElemCount + 1 = Buffer.Length Then
                        Result.Write(Buffer, 0, ArrElemCount + 1)
                        ArrElemCount = -1
                    End If
                    ' Pairs sit three characters apart. For example, "AB CD" of length 5 parses at
                    ' 0 and 3; the next start, 6, exceeds 3, so the loop ends. The separator
                    ' character itself is never checked.
                    StrPosCount += 3
                Loop While StrPosCount <= DataStr.Length - 2
            Else
                Do
                    ArrElemCount += 1
                    Buffer(ArrElemCount) = Byte.Parse(DataStr.Substring(StrPosCount, 2), System.Globalization.NumberStyles.HexNumber)
                    If ArrElemCount + 1 = Buffer.Length Then
                        Result.Write(Buffer, 0, ArrElemCount + 1)
                        ArrElemCount = -1
                    End If
                    ' Pairs are adjacent, so "ABCD" parses at 0 and 2. With an odd length such as
                    ' "ABC", the final single digit is ignored.
                    StrPosCount += 2
                Loop While StrPosCount <= DataStr.Length - 2
            End If

            ' Writes the partly filled last block; without this step, any tail shorter than 10240
            ' bytes would be lost.
            If ArrElemCount > -1 Then Result.Write(Buffer, 0, ArrElemCount + 1)

            ' The stream's position is left after the last written byte, so a reader must rewind
            ' before reading.
            Return RetVal

        Catch ex As Exception
            ' Bytes already written in full blocks stay in Result, while bytes still sitting in
            ' the buffer are dropped.
            Return Not True
        End Try

    End Function

    ''' <summary>
    ''' Unlike HexStrToDataStream, this returns the stream even when IsOk is False. That stream
    ''' holds whatever full blocks were written before the failure.
    ''' </summary>
    Public Function HexStrToData(ByRef IsOk As Boolean, ByVal DataStr As String) As Stream

        Try

            Dim RetVal As Stream = Nothing
            IsOk = HexStrToData(DataStr, RetVal)
            Return RetVal

        Catch ex As Exception
            IsOk = False
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Converts a "Hex-String" to a Byte-Array. In difference to the other HexStrToData- 
    ''' Methods, a MemoryStream will be returned.
    ''' </summary>
    ''' <param name="DataStr">The string to be converted</param>
    ''' <returns>Returns a MemoryStream in case of success or Nothing in case of failure</returns>
    Public Function HexStrToDataStream(ByVal DataStr As String) As Stream

        Try

            Dim RetVal As Stream = Nothing
            ' Returns Nothing on any failure, discarding any partial output.
            If Not HexStrToData(DataStr, RetVal) Then Return Nothing
            Return RetVal

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Converts a "Hex-String" to a Byte-Array
    ''' </summary>
    ''' <param name="DataStr">The string to be converted</param>
    ''' <param name="Result">If the conversion was successful, it contains the converted array</param>
    ''' <returns>Returns True or False representing the success or failure of the conversion</returns>
    Public Function HexStrToData(ByVal DataStr As String, ByRef Result() As Byte) As Boolean

        Try
            Dim RetVal As Boolean = True
            Dim DataStream As Stream = Nothing
            ' Result is assigned whenever a stream was created. On failure it still receives the
            ' bytes written before the error, or an empty array for an empty string. With a
            ' Nothing DataStr no stream exists, and Result is left as it was passed in.
            RetVal = HexStrToData(DataStr, DataStream)

            If Not DataStream Is Nothing Then
                ' The cast holds because the local starts as Nothing, so the Stream overload
                ' always creates a MemoryStream.
                Result = CType(DataStream, MemoryStream).ToArray
            End If
            Return RetVal
        Catch ex As Exception
            Return Not True
        End Try
    End Function

    Public Function HexStrToData(ByVal DataStr As String, ByRef IsOk As Boolean) As Byte()

        Try
            Dim DataStream As Stream = Nothing
            IsOk = HexStrToData(DataStr, DataStream)

            If Not DataStream Is Nothing Then
                Return CType(DataStream, MemoryStream).ToArray
            Else
                Return New Byte() {}
            End If
        Catch ex As Exception
            IsOk = False
            Return New Byte() {}
        End Try
    End Function

    Public Function HexStrToData(ByVal DataStr As String) As Byte()

        Try

            Dim DataStream As Stream = Nothing
            ' The success flag is ignored, so bad input yields the bytes parsed before the failure
            ' or an empty array.
            HexStrToData(DataStr, DataStream)

            If Not DataStream Is Nothing Then
                Return CType(DataStream, MemoryStream).ToArray
            Else
                Return New Byte() {}
            End If

        Catch ex As Exception
            Return New Byte() {}
        End Try

    End Function

#End Region

End Class
