' Holds the outcome of a DEX3 call (return code, message, optional exception and optional extra
' bytes) and converts it to and from a length-prefixed binary record. ToStream computes the body
' length first, writes it as an Int32 prefix, then writes the fields in a fixed order. FromStream
' reads them back in that same order and reports success only when exactly the announced number of
' bytes was consumed. One string helper instance handles reading, writing and sizing the message.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Data.Dex3
  '''<summary>DEX3-Antwort</summary>
  Public Class KsDx3Answer
    Private _ReturnCode As Integer = 0
    Private _ReturnMsg As String = ""
    Private _Excpt As Exception
    Private _AddData() As Byte = Nothing
    Private _TxtHlp As New ObleZa.Common20.BinData.KsBinConvertHelper
    ''' <summary>Returncode (0=OK)</summary>
    Public Property ReturnCode() As Integer
      Get
        Return _ReturnCode
      End Get
      Set(ByVal value As Integer)
        _ReturnCode = value
      End Set
    End Property
    ''' <summary>Rückmeldung</summary>
    Public Property ReturnMessage() As String
      Get
        Return _ReturnMsg
      End Get
      Set(ByVal value As String)
        ' Null becomes empty and surrounding whitespace is removed; FromStream assigns through
        ' this setter, so received messages are trimmed too.
        _ReturnMsg = ("" & value).Trim
      End Set
    End Property
    ''' <summary>Eine, im Verlauf der ausgelösten Aktionen evtl. aufgetretene, Exception</summary>
    Public Property NetException() As Exception
      Get
        Return _Excpt
      End Get
      Set(ByVal value As Exception)
        _Excpt = value
      End Set
    End Property
    ''' <summary>Beliebige zusätzliche Daten, die gemäß dem verwendeten Protokoll ausgewertet werden.</summary>
    Public Property AddData() As Byte()
      Get
        Return _AddData
      End Get
      Set(ByVal value() As Byte)
        _AddData = value
      End Set
    End Property
    ''' <summary>Aus dem übergebenen Stream, den internen Status der Klasseninstanz befüllen</summary>
    Public Function FromStream(ByVal Stream As IO.Stream, ByVal Len As Integer) As Boolean
      Dim xRd As IO.BinaryReader
      Dim xPSt As Long '' Streamposition zu Beginn
      Dim xSLen As Integer '' Länge kommender Datenblöcke
      Dim xByte() As Byte
      Dim xBinFormat As BinaryFormatter
      Dim xMem As MemoryStream
      Dim xCnt() As Byte

      Try
        FromStream = True
        xRd = New IO.BinaryReader(Stream)
        ' A negative Len means the caller has not yet consumed the Int32 prefix written by
        ' ToStream, so it is read here; the body start is recorded after it.
        If Len < 0 Then Len = xRd.ReadInt32
        xPSt = Stream.Position
        xSLen = 0
        '
        _ReturnCode = xRd.ReadInt32
        ReturnMessage = _TxtHlp.ReadStringUTF8(xRd.BaseStream)
        '
        ' Exception
        xSLen = xRd.ReadInt32
        _Excpt = Nothing
        ' A size of zero or less means no exception was sent, and NetException stays Nothing.
        If xSLen > 0 Then
          ReDim xByte(xSLen - 1)
          xRd.Read(xByte, 0, xByte.Length)
          xMem = New MemoryStream(xByte)
          xMem.Position = 0
          xBinFormat = New BinaryFormatter()
          ' The binder is set before Deserialize, so type resolution during deserialization goes
          ' through it; the bytes are the BinaryFormatter output written by ToStream.
          xBinFormat.Binder = New ObleZa.Common20.Logging.Server.KsSvrLogEntryError.ExceptTypeBinder()
          _Excpt = CType(xBinFormat.Deserialize(xMem), Exception)
        End If
        '
        ' AdditionalData
        _AddData = Nothing
        xSLen = xRd.ReadInt32
        ' Size 0 yields Nothing, so an empty AddData array written by ToStream reads back as
        ' Nothing rather than as an empty array.
        If xSLen > 0 Then
          ReDim xCnt(xSLen - 1)
          xRd.Read(xCnt, 0, xCnt.Length)
          _AddData = xCnt
        End If
        ' Success requires the body to end exactly at start plus Len; for example, Len 30 read
        ' from position 4 must leave the stream at 34, otherwise the result is False even though
        ' every field was read.
        FromStream = (xPSt + Len = Stream.Position)
      Catch ex As Exception
        ' Any read or deserialization error gives False, and fields already assigned keep their
        ' new values.
        FromStream = False
      End Try
      '
    End Function
    ''' <summary>Den internen Status der Klasseninstanz in den Stream serialisieren</summary>
    Public Function ToStream(ByVal Stream As IO.Stream) As Boolean
      Dim xWr As IO.BinaryWriter
      Dim xLen As Integer = 0
      Dim xErS As Integer = 0 '' SerializationLänge
      Dim xErB() As Byte = Nothing '' SerializationBuffer
      Dim xBLen As Integer = 0 '' Länge Zusatzdaten
      Dim xStrLen As Integer
      Dim xBinFormat As BinaryFormatter
      Dim xMem As MemoryStream

      Try
        ToStream = True
        ' Prüfen
        xStrLen = _TxtHlp.GetSizeUTF8(_ReturnMsg)
        '
        If Not _Excpt Is Nothing Then
          xBinFormat = New BinaryFormatter()
          xMem = New MemoryStream
          xBinFormat.Serialize(xMem, _Excpt)
          xErB = xMem.ToArray
          xErS = xErB.Length
        End If
        '
        If _AddData Is Nothing Then
          xBLen = 0
        Else : xBLen = _AddData.Length
        End If
        ' The prefix counts only the body, not its own 4 bytes; with a 10-byte AddData and no
        ' exception it is 4 + message size + 4 + 0 + 4 + 10.
        xLen = 4 '' ReturnCode
        xLen += xStrLen
        xLen += 4 '' xErS
        xLen += xErS
        xLen += 4 '' xBLen
        xLen += xBLen
        '
        xWr = New IO.BinaryWriter(Stream)
        xWr.Write(xLen)
        xWr.Write(_ReturnCode)
        _TxtHlp.WriteStringUTF8(xWr.BaseStream, _ReturnMsg)
        xWr.Write(xErS)
        If xErS > 0 Then
          xWr.Write(xErB)
        End If
        xWr.Write(xBLen)
        If xBLen > 0 Then
          xWr.Write(_AddData)
        End If
      Catch ex As Exception
        ' A failure after writing has begun can leave a partial record in the stream.
        ToStream = False
      End Try
      '
    End Function
  End Class
End Namespace
