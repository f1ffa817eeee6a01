' Adds a UTF-8 name to a typed value from KsBinValue and serializes the pair as one block: an
' Int32 length, the header id 19, the value type, the name's byte count, the name bytes, and then
' the payload written by the base class. The length written first counts every byte after itself.
' FromBytes uses it to work out how many payload bytes remain once the name has been read.
Imports ObleZa.Common20.BinData

Namespace BinData
Public Class KsBinNamedValue
    Inherits KsBinValue
    Dim _Enc As New System.Text.UTF8Encoding
    Dim _Name As String = String.Empty

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' Concatenation turns Nothing into an empty string, so Name is never Nothing.
            _Name = String.Empty & value
        End Set
    End Property

    ''' <summary>
    ''' The stream covers the prefix plus the bytes it counts. A block that runs past the end of
    ''' Buffer throws, which gives False.
    ''' </summary>
    Public Overrides Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean
        Try
            Dim ReturnValue As Boolean = True
            Const FLDOVERLAP As Integer = 4
            Dim PayloadEnd As Integer = BitConverter.ToInt32(Buffer, Offset) + FLDOVERLAP
            Dim bufStr As New System.IO.MemoryStream(Buffer, Offset, PayloadEnd)
            bufStr.Position = 0
            Dim bufStream As System.IO.Stream = bufStr
            ReturnValue = FromBytes(bufStream)
            Return ReturnValue
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads from the current stream position and fails for any header other than 19. The name is
    ''' set directly from the bytes read.
    ''' </summary>
    Public Overrides Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean
        Try
            Dim ReturnValue As Boolean = True
            Dim bReader As New System.IO.BinaryReader(Stream)
            Dim PayloadLen As Integer
            Dim ValueEnd As Long
            Dim TotalLen As Integer = bReader.ReadInt32
            Dim KeyLen As Integer
            Dim Pos As Long = Stream.Position
            Dim HdrId As Integer = bReader.ReadInt32
            If HdrId <> 19 Then
                ReturnValue = False
                Exit Function
            End If
            Me._ValType = bReader.ReadInt32
            KeyLen = bReader.ReadInt32
            Me._Name = _Enc.GetString(bReader.ReadBytes(KeyLen))
            ' ValueEnd is the end of this block. For TotalLen 20 and the name "Id", the 14 bytes
            ' for header, type, name length and name leave a payload length of 6.
            ValueEnd = Pos + TotalLen
            PayloadLen = ValueEnd - Stream.Position
            ReturnValue = SetPayloadData(Stream, PayloadLen, ValueEnd)
            Return ReturnValue
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function GetBytes() As Byte()
        Try
            Dim bufStr As New System.IO.MemoryStream
            Dim bufStream As System.IO.Stream = bufStr
            Dim ReturnValue As Byte()
            If GetBytes(bufStream) Then
                ReturnValue = bufStr.ToArray
            Else
                ReturnValue = New Byte() {}
            End If
            bufStr.Dispose()
            Return ReturnValue
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Writes the header fields and the name, then lets the base class write the payload. The
    ''' writer is flushed so that all bytes reach Stream before it returns.
    ''' </summary>
    Public Overrides Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean
        Try
            Dim ReturnValue As Boolean = True
            Dim bWriter As New System.IO.BinaryWriter(Stream)
            Dim RecLen As Integer
            Dim KeyLen As Integer = _Enc.GetByteCount(Me._Name)
            Dim Pos As Long = Stream.Position
            RecLen = GetTotalLen()
            bWriter.Write(RecLen)
            bWriter.Write(19)
            bWriter.Write(CInt(Me._ValType))
            bWriter.Write(KeyLen)
            bWriter.Write(_Enc.GetBytes(Me._Name))
            ReturnValue = GetPayloadData(bWriter)
            bWriter.Flush()
            Return ReturnValue
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the name bytes and 4 for the name byte count to the base payload. GetTotalLen then adds
    ''' 8 for the header id and the value type.
    ''' </summary>
    Public Overrides Function GetPayLoadLen() As Integer
        Try
            Dim KeyLen As Integer = _Enc.GetByteCount(Me._Name)
            Return (MyBase.GetPayLoadLen + KeyLen + 4)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Overrides Function GetTotalLen() As Integer
        Try
            Return (GetPayLoadLen() + 8)
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Class
End Namespace
