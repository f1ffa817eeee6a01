' Converts strings to and from a length-prefixed binary form: an Int32 byte count followed by the
' text's bytes in ASCII, UTF-8, code page 1252 or a caller-supplied encoding, with Nothing falling
' back to UTF-8. Every writing path ends in ToStream and every stream-reading path in FromStream,
' which use BinaryWriter and BinaryReader, so the prefix is little-endian. The GetString methods
' parse the same layout out of a byte array instead. GetSize methods report the whole record size,
' prefix included, so a caller walking a buffer can advance by that amount. Exceptions are
' swallowed and turned into 0, an empty string, an empty array or False.
Option Strict On
Option Explicit On

Imports System.text

Namespace BinData

    Public Class KsBinConvertHelper

#Region " Member "

        ''' <summary>
        ''' The encoders are created once per helper object and reused by every call; the ASCII one
        ''' writes characters above 127 as '?', one byte each.
        ''' </summary>
        Private _AscEnc As New ASCIIEncoding
        Private _Utf8Enc As New UTF8Encoding
        Private _WinEnc As Encoding = Encoding.GetEncoding(1252)

#End Region

#Region " Methods "

        ''' <summary>
        ''' For "AB" this returns 6: GetByteCount gives 2 and GetTxtSize adds 4 for the prefix.
        ''' </summary>
        Public Function GetSizeAsc(ByVal Text As String) As Integer
            Try
                Return GetTxtSize(Text, _AscEnc)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' The size depends on the content, not just the length: "é" takes 2 bytes in UTF-8, so the
        ''' result is 6.
        ''' </summary>
        Public Function GetSizeUTF8(ByVal Text As String) As Integer
            Try
                Return GetTxtSize(Text, _Utf8Enc)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Public Function GetSizeWIN(ByVal Text As String) As Integer
            Try
                Return GetTxtSize(Text, _WinEnc)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' A Nothing encoding is measured as UTF-8 by GetTxtSize, matching what GetBytes and
        ''' WriteString would write.
        ''' </summary>
        Public Function GetSize(ByVal Text As String, ByVal Enc As Encoding) As Integer
            Try
                Return GetTxtSize(Text, Enc)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Builds the record by writing into a fresh MemoryStream through ToStream, so the array is
        ''' byte for byte what WriteStringAsc puts on a stream; a Nothing text gives four zero
        ''' bytes.
        ''' </summary>
        Public Function GetBytesAsc(ByVal Text As String) As Byte()
            Try
                Dim MS As New System.IO.MemoryStream
                Dim IO As System.IO.Stream = MS

                If ToStream(IO, Text, _AscEnc) Then
                    Return MS.ToArray
                Else
                    Return New Byte() {}
                End If
            Catch ex As Exception
                Return New Byte() {}
            End Try

        End Function

        Public Function GetBytesUTF8(ByVal Text As String) As Byte()
            Try
                Dim MS As New System.IO.MemoryStream
                Dim IO As System.IO.Stream = MS

                If ToStream(IO, Text, _Utf8Enc) Then
                    Return MS.ToArray
                Else
                    Return New Byte() {}
                End If
            Catch ex As Exception
                Return New Byte() {}
            End Try

        End Function

        Public Function GetBytesWin(ByVal Text As String) As Byte()
            Try
                Dim MS As New System.IO.MemoryStream
                Dim IO As System.IO.Stream = MS

                If ToStream(IO, Text, _WinEnc) Then
                    Return MS.ToArray
                Else
                    Return New Byte() {}
                End If
            Catch ex As Exception
                Return New Byte() {}
            End Try

        End Function

        ''' <summary>
        ''' An empty array means ToStream failed or threw, because even an empty string yields the 4
        ''' prefix bytes.
        ''' </summary>
        Public Function GetBytes(ByVal Text As String, ByVal Enc As Encoding) As Byte()
            Try
                Dim MS As New System.IO.MemoryStream
                Dim IO As System.IO.Stream = MS

                If Enc Is Nothing Then Enc = _Utf8Enc

                If ToStream(IO, Text, Enc) Then
                    Return MS.ToArray
                Else
                    Return New Byte() {}
                End If
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' The count at Offset is read with BitConverter, which uses the machine's byte order and
        ''' so matches ToStream's little-endian prefix on little-endian machines. The text starts at
        ''' Offset + 4, and the caller must advance by len + 4 itself, the same value GetSizeAsc
        ''' returns.
        ''' </summary>
        Public Function GetStringAsc(ByVal Buffer() As Byte, ByVal Offset As Integer) As String
            Dim len As Integer
            Try
                len = BitConverter.ToInt32(Buffer, Offset)

                ' With a 10-byte buffer, Offset 2 and len 4, the sum is 10 and bytes 6 to 9 are
                ' decoded; len 5 gives 11 and an empty string. A negative count, an overflowing
                ' sum or fewer than 4 bytes at Offset make a call throw, which also ends in an
                ' empty string.
                If (len + Offset + 4) > (Buffer.GetUpperBound(0) + 1) Then
                    Return String.Empty
                End If

                Return _AscEnc.GetString(Buffer, Offset + 4, CInt(len))

            Catch exc2 As Exception
                Return String.Empty
            End Try
        End Function

        Public Function GetStringUTF8(ByVal Buffer() As Byte, ByVal Offset As Integer) As String
            Dim len As Integer
            Try
                len = BitConverter.ToInt32(Buffer, Offset)

                If (len + Offset + 4) > (Buffer.GetUpperBound(0) + 1) Then
                    Return String.Empty
                End If

                Return _Utf8Enc.GetString(Buffer, Offset + 4, CInt(len))

            Catch exc2 As Exception
                Return String.Empty
            End Try
        End Function

        Public Function GetStringWin(ByVal Buffer() As Byte, ByVal Offset As Integer) As String
            Dim len As Integer
            Try
                len = BitConverter.ToInt32(Buffer, Offset)

                If (len + Offset + 4) > (Buffer.GetUpperBound(0) + 1) Then
                    Return String.Empty
                End If

                Return _WinEnc.GetString(Buffer, Offset + 4, CInt(len))

            Catch exc2 As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' An empty string comes back both for a zero-length record and for any failure, so the two
        ''' cannot be told apart here.
        ''' </summary>
        Public Function GetString(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Enc As Encoding) As String
            Dim len As Integer
            Try
                If Enc Is Nothing Then Enc = _Utf8Enc
                len = BitConverter.ToInt32(Buffer, Offset)

                If (len + Offset + 4) > (Buffer.GetUpperBound(0) + 1) Then
                    Return String.Empty
                End If

                Return Enc.GetString(Buffer, Offset + 4, CInt(len))

            Catch exc2 As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Appends one record at the stream's current position and leaves the position after it;
        ''' False means the stream was Nothing, not writable, or the write threw.
        ''' </summary>
        Public Function WriteStringAsc(ByRef Stream As System.IO.Stream, ByVal Text As String) As Boolean
            Return ToStream(Stream, Text, _AscEnc)
        End Function

        Public Function WriteStringUTF8(ByRef Stream As System.IO.Stream, ByVal Text As String) As Boolean
            Return ToStream(Stream, Text, _Utf8Enc)
        End Function

        Public Function WriteStringWIN(ByRef Stream As System.IO.Stream, ByVal Text As String) As Boolean
            Return ToStream(Stream, Text, _WinEnc)
        End Function

        Public Function WriteString(ByRef Stream As System.IO.Stream, ByVal Text As String, ByVal Enc As Encoding) As Boolean
            If Enc Is Nothing Then Enc = _Utf8Enc
            Return ToStream(Stream, Text, Enc)
        End Function

        ''' <summary>
        ''' The literal False passed to the ByRef OK parameter is a temporary, so the success flag
        ''' is lost and a failed read looks like an empty string.
        ''' </summary>
        Public Function ReadStringAsc(ByRef Stream As System.IO.Stream) As String
            Return ReadStringAsc(Stream, False)
        End Function

        ''' <summary>
        ''' OK tells whether FromStream read a complete record; after a failure the stream may
        ''' already have moved past the prefix.
        ''' </summary>
        Public Function ReadStringAsc(ByRef Stream As System.IO.Stream, ByRef OK As Boolean) As String
            Try
                Dim res As String = String.Empty

                OK = FromStream(Stream, res, _AscEnc)

                Return res

            Catch ex As Exception
                OK = False
                Return String.Empty
            End Try
        End Function

        Public Function ReadStringUTF8(ByRef Stream As System.IO.Stream) As String
            Return ReadStringUTF8(Stream, False)
        End Function

        Public Function ReadStringUTF8(ByRef Stream As System.IO.Stream, ByRef OK As Boolean) As String
            Try
                Dim res As String = String.Empty

                OK = FromStream(Stream, res, _Utf8Enc)

                Return res

            Catch ex As Exception
                OK = False
                Return String.Empty
            End Try
        End Function

        Public Function ReadStringWIN(ByRef Stream As System.IO.Stream) As String
            Return ReadStringWIN(Stream, False)
        End Function

        Public Function ReadStringWIN(ByRef Stream As System.IO.Stream, ByRef OK As Boolean) As String
            Try
                Dim res As String = String.Empty

                OK = FromStream(Stream, res, _WinEnc)

                Return res

            Catch ex As Exception
                OK = False
                Return String.Empty
            End Try
        End Function

        Public Function ReadString(ByRef Stream As System.IO.Stream, ByVal Enc As Encoding) As String
            Return ReadString(Stream, False, Enc)
        End Function

        ''' <summary>
        ''' A Nothing encoding reads UTF-8, the same default WriteString uses, so both sides stay
        ''' symmetric.
        ''' </summary>
        Public Function ReadString(ByRef Stream As System.IO.Stream, ByRef OK As Boolean, ByVal Enc As Encoding) As String
            Try
                Dim res As String = String.Empty

                If Enc Is Nothing Then Enc = _Utf8Enc

                OK = FromStream(Stream, res, Enc)

                Return res

            Catch ex As Exception
                OK = False
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' After checking the arguments and that the stream is writable, the result is whatever the
        ''' object's own GetBytes reports; exceptions from it become False.
        ''' </summary>
        Public Function WriteKsData(ByRef Stream As System.IO.Stream, ByVal Obj As IKsBinSerial) As Boolean
            Try
                WriteKsData = True
                If Stream Is Nothing Or Obj Is Nothing Then WriteKsData = False : Exit Function
                If Not Stream.CanWrite Then WriteKsData = False : Exit Function
                Return Obj.GetBytes(Stream)

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Obj is never reassigned here: the existing instance fills itself from the stream through
        ''' FromBytes.
        ''' </summary>
        Public Function ReadKsData(ByRef Stream As System.IO.Stream, ByRef Obj As IKsBinSerial) As Boolean
            Try
                ReadKsData = True
                If Stream Is Nothing Or Obj Is Nothing Then ReadKsData = False : Exit Function
                If Not Stream.CanRead Then ReadKsData = False : Exit Function
                Return Obj.FromBytes(Stream)

            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region " Helper Methods "

        Private Function ToStream(ByRef Stream As System.IO.Stream, ByVal Text As String, ByVal Enc As Encoding) As Boolean
            Try
                ToStream = True

                If Stream Is Nothing Then ToStream = False : Exit Function
                If Not Stream.CanWrite Then ToStream = False : Exit Function
                ' Concatenating with an empty string turns Nothing into an empty string, so a
                ' Nothing text is written as a zero count with no data.
                Text = String.Empty & Text
                If Enc Is Nothing Then Enc = _Utf8Enc

                Dim ibytes As Integer = Enc.GetByteCount(Text)

                ' The writer is flushed rather than disposed, because disposing a BinaryWriter
                ' closes the stream it wraps, which still belongs to the caller.
                Dim w As New System.IO.BinaryWriter(Stream)

                ' The count comes from GetByteCount with the same encoding, so it equals the
                ' length of the array written next.
                w.Write(ibytes)
                w.Write(Enc.GetBytes(Text))
                w.Flush()

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Consumes one record from the current position; Text is cleared first so that every False
        ''' return leaves it empty.
        ''' </summary>
        Private Function FromStream(ByRef Stream As System.IO.Stream, ByRef Text As String, ByVal Enc As Encoding) As Boolean
            Try
                FromStream = True
                Text = String.Empty

                If Stream Is Nothing Then FromStream = False : Exit Function
                If Not Stream.CanRead Then FromStream = False : Exit Function
                If Enc Is Nothing Then Enc = _Utf8Enc

                Dim w As New System.IO.BinaryReader(Stream)

                ' ReadInt32 throws at end of stream and ReadBytes throws on a negative count; both
                ' end in False.
                Dim ibytes As Integer = w.ReadInt32

                ' ReadBytes returns fewer bytes when the stream ends early, so a truncated record
                ' is rejected instead of decoded in part; the position is not rewound.
                Dim data() As Byte = w.ReadBytes(ibytes)
                If data.Length < ibytes Then FromStream = False : Exit Function

                Text = Enc.GetString(data)
                If Text Is Nothing Then Text = String.Empty

            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function GetTxtSize(ByVal Text As String, ByVal Enc As Encoding) As Integer
            Try
                If Enc Is Nothing Then Enc = _Utf8Enc
                Text = String.Empty & Text
                ' The 4 covers the Int32 prefix that ToStream writes before the text.
                Return Enc.GetByteCount(Text) + 4

            Catch ex As Exception
                Return 0
            End Try
        End Function

#End Region

    End Class

End Namespace
