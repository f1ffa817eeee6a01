' Holds a list of handler info items plus a 32-bit flag word and serialises them as one
' length-prefixed block. The block holds the length, the same type value the items use, the flags,
' then each item's own record back to back. Reading clears the list and reads item records until
' the stream position reaches the end given by the length prefix.
Imports ObleZa.Common20.BinData
Imports System.IO
Namespace Transport


  Public Class KsTrnspContainerHandlerInfoItems
    Inherits List(Of KsTrnspContainerHandlerInfoItem)
    Implements IKsBinSerial

#Region " V Der offene Teil "

    Private Const cBinSerType As Int32 = &H80000600

    Private _Flags As Int32 = 0

    Private _HdlFlg As New KsStdInstHelper

#End Region
#Region " Standard caller "

    Default Public Property MyFlags(Index As Integer) As Boolean
      Get
        ' Indexes outside 0 to 31 read as False and writes to them are ignored. AndAlso is
        ' evaluated after the And of both range tests, so the helper is called only for an index
        ' in range.
        Return (Index > -1) And (Index < 32) AndAlso _HdlFlg.FlgState(_Flags, Index)
      End Get
      Set(value As Boolean)
        If (Index > -1) And (Index < 32) Then _HdlFlg.FlgHandle(_Flags, Index, value)
      End Set
    End Property

#End Region
#Region " IKsBinSerial "

    Public Function FromBytes(ByRef Buffer() As Byte, Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
      Try
        FromBytes = True
        Dim xLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
        Dim xms As New MemoryStream(Buffer, Offset, xLen) With {.Position = 0}
        FromBytes = FromBytes(xms)
      Catch ex As Exception
        FromBytes = False
      End Try
    End Function

    Public Function FromBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
      Try
        FromBytes = True
        Dim xbr As New BinaryReader(Stream)
        Dim xlen As Int64 = xbr.ReadInt32
        Dim xbsp As Int64 = Stream.Position
        Dim xtyp As Int32 = xbr.ReadInt32
        If xtyp <> cBinSerType Then FromBytes = False : Exit Function
        Dim xpad As Int32 = 0
        With xbr
          _Flags = .ReadInt32
          ' The list is cleared only after the type check, so a rejected block leaves the current
          ' items in place.
          MyBase.Clear()
          Dim xitm As KsTrnspContainerHandlerInfoItem = Nothing
          ' Items are read until the position reaches the block end, measured from just after the
          ' prefix; a prefix of 300 read at position 0 ends the loop at 304.
          While .BaseStream.Position < (xbsp + xlen)
            xitm = New KsTrnspContainerHandlerInfoItem
            If xitm.FromBytes(.BaseStream) Then
              MyBase.Add(xitm)
            Else
              ' When an item fails, the stream is moved to the block end so any following data
              ' stays aligned, and the items read so far remain in the list.
              xbr.BaseStream.Position = xbsp + xlen
              FromBytes = False : Exit Function
            End If
          End While
        End With
      Catch ex As Exception
        FromBytes = False
      End Try
    End Function

    Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
      Try
        Dim xms As New MemoryStream
        If GetBytes(xms) Then GetBytes = xms.ToArray Else GetBytes = {}
        xms.Dispose()
      Catch ex As Exception
        GetBytes = {}
      End Try
    End Function

    Public Function GetBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
      Try
        GetBytes = True
        Dim xbw As New BinaryWriter(Stream)
        Dim xlen As Int32 = GetTotalLen()
        With xbw
          .Write(xlen)                                                '// Len
          .Write(cBinSerType)                                         '// Type
          .Write(_Flags)                                              '// Flags
          Dim xitmbytes() As Byte = Nothing
          For Each xitm As KsTrnspContainerHandlerInfoItem In Me
            xitmbytes = xitm.GetBytes
            ' An item that yields an empty array aborts with False, and bytes already written to
            ' the stream stay there.
            If xitmbytes IsNot Nothing AndAlso xitmbytes.Length = 0 Then GetBytes = False : Exit Function
            .Write(xitmbytes)
          Next
        End With
      Catch ex As Exception
        GetBytes = False
      End Try
    End Function


#End Region

#Region " Overrides "

    Public Overloads Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen

      Dim xl As Integer = 0
      xl += 4                                               '// Typ / Len / flag / pad
      For Each xitm As KsTrnspContainerHandlerInfoItem In Me
        ' Each item adds its total length plus 4; two items of total 134 give 4 + 138 + 138 = 280,
        ' and GetTotalLen then adds 4 for 284.
        xl += xitm.GetTotalLen + 4
      Next

      Return xl

    End Function

    Public Overloads Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
      Return GetPayLoadLen() + 4
    End Function

#End Region
#Region " Standard caller für string "

#End Region

  End Class

End Namespace
