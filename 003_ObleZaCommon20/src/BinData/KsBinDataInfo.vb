' Holds the header of a binary data block, an Int32 length followed by an Int32 type ID whose flag
' bits mark arrays and user-defined types. The ReadData overloads fill these fields from a byte
' array or a seekable stream. The stream versions only peek at the header and put the position
' back, unless asked to skip past the whole block.
Option Strict On
Option Explicit On

Namespace BinData

    Public Class KsBinDataInfo
#Region " Constructor "
        Public Sub New()
        End Sub

#End Region
#Region " Members "
        ''' <summary>
        ''' -1 marks a header that was never read or whose last read failed.
        ''' </summary>
        Private _Len As Integer = -1
        Private _Typ As Integer
#End Region
#Region " Properties "

        Public ReadOnly Property ValueType() As KsBinDataValueType
            Get
                Try
                    Return CType(_Typ, KsBinDataValueType)
                Catch ex As Exception
                    Return KsBinDataValueType.UnknownOrEmpty
                End Try
            End Get
        End Property

        ''' <summary>
        ''' A bit test on the type ID, so array-ness combines with the other type bits kept in
        ''' TypID.
        ''' </summary>
        Public ReadOnly Property IsArray() As Boolean
            Get
                Return (_Typ And KsBinDataValueType.KsArrayFlag) = KsBinDataValueType.KsArrayFlag
            End Get
        End Property

        Public ReadOnly Property IsUserDef() As Boolean
            Get
                ' KsExternDefFlag (&H80000000) is the Integer sign bit, so any negative type ID
                ' counts as user-defined.
                Return (_Typ And KsBinDataValueType.KsExternDefFlag) = KsBinDataValueType.KsExternDefFlag
            End Get
        End Property

        Public ReadOnly Property TypID() As Integer
            Get
                Return _Typ
            End Get
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return _Len
            End Get
        End Property

#End Region
#Region " Methods "

        ''' <summary>
        ''' Reads only the length at Offset, in machine byte order; the type ID keeps whatever value
        ''' it had before.
        ''' </summary>
        Public Function ReadData(ByVal Buffer() As Byte, ByVal Offset As Integer) As Boolean
            Try
                ReadData = True

                Me._Len = BitConverter.ToInt32(Buffer, Offset)

            Catch exc2 As Exception
                Me._Len = -1
                ReadData = False
            End Try
        End Function

        ''' <summary>
        ''' The position is saved first and restored in Finally even on success, so the caller's
        ''' stream stays where it was; this is why CanSeek is required.
        ''' </summary>
        Public Function ReadData(ByVal Stream As System.IO.Stream) As Boolean
            Dim BackPos As Long = -1
            Try
                ReadData = True

                If Stream Is Nothing Then ReadData = False : Exit Function
                If Not (Stream.CanRead And Stream.CanSeek) Then ReadData = False : Exit Function

                BackPos = Stream.Position

                ' The reader is not disposed, since disposing a BinaryReader would close the
                ' caller's stream.
                Dim reader As New System.IO.BinaryReader(Stream)

                Me._Len = reader.ReadInt32
                Me._Typ = reader.ReadInt32

            Catch ex As Exception
                Me._Len = -1
                ReadData = False
            Finally
                If BackPos > -1 Then
                    Try
                        Stream.Position = BackPos
                    Catch ex2 As Exception
                    End Try
                End If
            End Try
        End Function

        Public Function ReadData(ByVal Stream As System.IO.Stream, ByVal GotoNext As Boolean) As Boolean
            Dim BackPos As Long = -1
            Try
                ReadData = True

                If Stream Is Nothing Then ReadData = False : Exit Function
                If Not (Stream.CanRead And Stream.CanSeek) Then ReadData = False : Exit Function

                BackPos = Stream.Position

                Dim reader As New System.IO.BinaryReader(Stream)

                Me._Len = reader.ReadInt32
                Me._Typ = reader.ReadInt32

                ' After the header the position is 8 bytes past the block start, so moving by _Len
                ' - 4 lands at start + 4 + _Len: the length counts everything after the length
                ' field, type ID included. A block at 100 with length 20 is left at 124.
                If GotoNext Then Stream.Position += Me._Len - 4

            Catch ex As Exception
                Me._Len = -1
                ReadData = False
            Finally
                ' The position is restored when GotoNext is false or the read failed.
                If BackPos > -1 And (Not GotoNext Or Not ReadData) Then
                    Try
                        Stream.Position = BackPos
                    Catch ex2 As Exception
                    End Try
                End If
            End Try
        End Function

#End Region

    End Class

End Namespace
