' Holds the status and counters of one transport container handler and converts them to and from a
' length-prefixed binary record. Every numeric setter clamps negatives to 0 and every date setter
' normalises to UTC. FromBytes assigns through these setters, so values read from a record are
' cleaned the same way. The boolean options share the single _Flags integer as separate bit masks.
' GetBytes writes the fields in a fixed order and FromBytes reads them back in that same order, so
' both must change together; the byte-array overloads wrap the stream overloads.
Imports ObleZa.Common20.BinData
Imports System.IO
Namespace Transport


  Public Class KsTrnspContainerHandlerInfoItem
    Implements IKsBinSerial

#Region " V Der offene Teil "

    ''' <summary>
    ''' Written after the length prefix and checked when reading; a record carrying any other value
    ''' is rejected. The container class uses the same value.
    ''' </summary>
    Private Const cBinSerType As Int32 = &H80000600

    ''' <summary>
    ''' Bit masks within _Flags: 1 and 2 for the named options, and &amp;H1000 to &amp;H8000 for the
    ''' four auxiliary flags.
    ''' </summary>
    Private Const cFlgIsMpxItem As Int32 = 1
    Private Const cFlgHasTrgtCnn As Int32 = 2
    Private Const cFlgMisc1 As Integer = &H1000
    Private Const cFlgMisc2 As Integer = &H2000
    Private Const cFlgMisc3 As Integer = &H4000
    Private Const cFlgMisc4 As Integer = &H8000

    Private _HandlerName As String

    ''' <summary>
    ''' Serialised and read back as one raw Int32, so bits that no property exposes still pass
    ''' through unchanged.
    ''' </summary>
    Private _Flags As Int32
    Private _ItemsHandler As Int32
    Private _ItemsError As Int32
    Private _ItemsTimeOut As Int32
    Private _ItemsMisc As Int32
    Private _ItemsUnknown As Int32
    Private _CntrOk As Int64
    Private _CntrOkByte As Int64
    Private _CntrRetry As Int64
    Private _CntrError As Int64
    Private _CntrTimeOut As Int64
    Private _CntrMisc As Int64
    Private _CntrUnknwn As Int64
    Private _MaxQueueItems As Int32
    Private _MaxActnOkTmeOut As Int32
    Private _MaxActnTmeOut As Int32
    Private _Crnt100thPerc As Int32

    Private _CntrOkDate As Date
    Private _CntrActnDate As Date
    Private _CntrDataDate As Date

    ''' <summary>
    ''' Tests and sets the masked bits in _Flags on behalf of the flag properties.
    ''' </summary>
    Private _FlgHdl As New KsStdInstHelper
    ''' <summary>
    ''' Reads, writes and sizes the UTF-8 handler name for serialisation and for GetPayLoadLen.
    ''' </summary>
    Private _TxtHdl As KsBinConvertHelper


    Public Property HandlerName As String
      Get
        Return _HandlerName
      End Get
      Set(value As String)
        ' Nothing becomes an empty string and surrounding spaces are dropped before storing.
        _HandlerName = (value & String.Empty).Trim
      End Set
    End Property

    Public Property IsMultiplexer As Boolean
      Get
        Return _FlgHdl.FlgState(_Flags, cFlgIsMpxItem)
      End Get
      Set(value As Boolean)
        _FlgHdl.FlgHandle(_Flags, cFlgIsMpxItem, value)
      End Set
    End Property

    Public Property HasTargetConnection As Boolean
      Get
        Return _FlgHdl.FlgState(_Flags, cFlgHasTrgtCnn)
      End Get
      Set(value As Boolean)
        _FlgHdl.FlgHandle(_Flags, cFlgHasTrgtCnn, value)
      End Set
    End Property

    Public Property AuxFlag1 As Boolean
      Get
        Return _FlgHdl.FlgState(_Flags, cFlgMisc1)
      End Get
      Set(value As Boolean)
        _FlgHdl.FlgHandle(_Flags, cFlgMisc1, value)
      End Set
    End Property

    Public Property AuxFlag2 As Boolean
      Get
        Return _FlgHdl.FlgState(_Flags, cFlgMisc2)
      End Get
      Set(value As Boolean)
        _FlgHdl.FlgHandle(_Flags, cFlgMisc2, value)
      End Set
    End Property

    Public Property AuxFlag3 As Boolean
      Get
        Return _FlgHdl.FlgState(_Flags, cFlgMisc3)
      End Get
      Set(value As Boolean)
        _FlgHdl.FlgHandle(_Flags, cFlgMisc3, value)
      End Set
    End Property

    Public Property AuxFlag4 As Boolean
      Get
        Return _FlgHdl.FlgState(_Flags, cFlgMisc4)
      End Get
      Set(value As Boolean)
        _FlgHdl.FlgHandle(_Flags, cFlgMisc4, value)
      End Set
    End Property

    Public Property ItemsHandler As Int32
      Get
        Return _ItemsHandler
      End Get
      Set(value As Int32)
        ' A negative count is stored as 0, so -5 becomes 0; the same applies to values read by
        ' FromBytes.
        If value < 0 Then value = 0
        _ItemsHandler = value
      End Set
    End Property

    Public Property ItemsError As Int32
      Get
        Return _ItemsError
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _ItemsError = value
      End Set
    End Property

    Public Property ItemsTimeOut As Int32
      Get
        Return _ItemsTimeOut
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _ItemsTimeOut = value
      End Set
    End Property

    Public Property ItemsMisc As Int32
      Get
        Return _ItemsMisc
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _ItemsMisc = value
      End Set
    End Property

    Public Property ItemsUnknown As Int32
      Get
        Return _ItemsUnknown
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _ItemsUnknown = value
      End Set
    End Property


    Public Property MaxActionOkTimeout As Int32
      Get
        Return _MaxActnOkTmeOut
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _MaxActnOkTmeOut = value
      End Set
    End Property

    Public Property MaxActionTimeout As Int32
      Get
        Return _MaxActnTmeOut
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _MaxActnTmeOut = value
      End Set
    End Property

    Public Property MaxQueueItems As Int32
      Get
        Return _MaxQueueItems
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _MaxQueueItems = value
      End Set
    End Property

    Public Property Current100thPrc As Int32
      Get
        Return _Crnt100thPerc
      End Get
      Set(value As Int32)
        If value < 0 Then value = 0
        _Crnt100thPerc = value
      End Set
    End Property


    Public Property CounterOK As Int64
      Get
        Return _CntrOk
      End Get
      Set(value As Int64)
        ' Same clamp to 0 as the Int32 counts, applied to the 64-bit counters.
        If value < 0 Then value = 0
        _CntrOk = value
      End Set
    End Property

    Public Property CounterOkBytes As Int64
      Get
        Return _CntrOkByte
      End Get
      Set(value As Int64)
        If value < 0 Then value = 0
        _CntrOkByte = value
      End Set
    End Property

    Public Property CounterRetry As Int64
      Get
        Return _CntrRetry
      End Get
      Set(value As Int64)
        If value < 0 Then value = 0
        _CntrRetry = value
      End Set
    End Property

    Public Property CounterError As Int64
      Get
        Return _CntrError
      End Get
      Set(value As Int64)
        If value < 0 Then value = 0
        _CntrError = value
      End Set
    End Property

    Public Property CounterTimeout As Int64
      Get
        Return _CntrTimeOut
      End Get
      Set(value As Int64)
        If value < 0 Then value = 0
        _CntrTimeOut = value
      End Set
    End Property

    Public Property CounterMisc As Int64
      Get
        Return _CntrMisc
      End Get
      Set(value As Int64)
        If value < 0 Then value = 0
        _CntrMisc = value
      End Set
    End Property

    Public Property CounterUnknown As Int64
      Get
        Return _CntrUnknwn
      End Get
      Set(value As Int64)
        If value < 0 Then value = 0
        _CntrUnknwn = value
      End Set
    End Property


    Public Property LastActnDate As Date
      Get
        Return _CntrActnDate
      End Get
      Set(value As Date)
        ' Local times are converted to UTC, Unspecified ones are relabelled as UTC with the same
        ' ticks (10:00 stays 10:00), and UTC values pass unchanged, so every assigned date is
        ' stored as UTC.
        Select Case value.Kind
          Case DateTimeKind.Local : value = value.ToUniversalTime
          Case DateTimeKind.Unspecified : value = New Date(value.Ticks, DateTimeKind.Utc)
          Case Else
        End Select
        _CntrActnDate = value
      End Set
    End Property

    Public Property LastOkDate As Date
      Get
        Return _CntrOkDate
      End Get
      Set(value As Date)
        Select Case value.Kind
          Case DateTimeKind.Local : value = value.ToUniversalTime
          Case DateTimeKind.Unspecified : value = New Date(value.Ticks, DateTimeKind.Utc)
          Case Else
        End Select
        _CntrOkDate = value
      End Set
    End Property

    Public Property DataDate As Date
      Get
        Return _CntrDataDate
      End Get
      Set(value As Date)
        Select Case value.Kind
          Case DateTimeKind.Local : value = value.ToUniversalTime
          Case DateTimeKind.Unspecified : value = New Date(value.Ticks, DateTimeKind.Utc)
          Case Else
        End Select
        _CntrDataDate = value
      End Set
    End Property

#End Region
#Region " IKsBinSerial "

    ''' <summary>
    ''' Reads the Int32 length prefix at Offset and adds 4 for the prefix itself, then hands that
    ''' slice to the stream overload; a prefix of 134 gives a 138-byte stream starting at Offset. A
    ''' buffer too short for the prefix or the slice throws, which yields False.
    ''' </summary>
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

    ''' <summary>
    ''' Expects the stream to be positioned at a length prefix. After the prefix it checks the type
    ''' value, then reads the fields in exactly the order GetBytes writes them.
    ''' </summary>
    Public Function FromBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
      Try
        FromBytes = True
        Dim xbr As New BinaryReader(Stream)
        Dim xlen As Int64 = xbr.ReadInt32
        Dim xbsp As Int64 = Stream.Position
        Dim xtyp As Int32 = xbr.ReadInt32
        ' On a type mismatch the stream is left just after the type value and no field is changed.
        If xtyp <> cBinSerType Then FromBytes = False : Exit Function
        Dim xpad As Int32 = 0
        With xbr
          ' Flags are taken raw, while the values that follow go through the property setters and
          ' are therefore clamped or converted to UTC.
          _Flags = .ReadInt32
          ItemsHandler = .ReadInt32
          ItemsError = .ReadInt32
          ItemsTimeOut = .ReadInt32
          ItemsMisc = .ReadInt32
          ItemsUnknown = .ReadInt32
          MaxQueueItems = .ReadInt32
          MaxActionOkTimeout = .ReadInt32
          MaxActionTimeout = .ReadInt32
          Current100thPrc = .ReadInt32
          CounterOK = .ReadInt64
          CounterOkBytes = .ReadInt64
          CounterRetry = .ReadInt64
          CounterError = .ReadInt64
          CounterTimeout = .ReadInt64
          CounterMisc = .ReadInt64
          CounterUnknown = .ReadInt64
          ' FromBinary restores the kind stored by ToBinary, and the setter then turns the value
          ' into UTC.
          LastOkDate = Date.FromBinary(.ReadInt64)
          LastActnDate = Date.FromBinary(.ReadInt64)
          DataDate = Date.FromBinary(.ReadInt64)
          ' The name ends the record, so its variable length does not shift the fixed-size fields
          ' before it.
          HandlerName = _TxtHdl.ReadStringUTF8(.BaseStream)
        End With
      Catch ex As Exception
        ' Any read error, such as the stream ending early, returns False; fields already assigned
        ' before the error keep their new values.
        FromBytes = False
      End Try
    End Function

    ''' <summary>
    ''' Serialises into a fresh MemoryStream and returns its contents, or an empty array on failure;
    ''' the container class treats an empty array as failure.
    ''' </summary>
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
        ' The writer is not disposed, which leaves the caller's stream open for further writes.
        Dim xbw As New BinaryWriter(Stream)
        ' The prefix holds GetTotalLen, computed from the current name size before anything is
        ' written.
        Dim xlen As Int32 = GetTotalLen()
        With xbw
          .Write(xlen)                                                '// Len
          .Write(cBinSerType)                                         '// Type
          .Write(_Flags)                                              '// Flags
          .Write(_ItemsHandler)                                       '// ItmHdlr
          .Write(_ItemsError)                                         '// Itmerr
          .Write(_ItemsTimeOut)                                       '// ItmTmeOut
          .Write(_ItemsMisc)                                          '// ItmMisc
          .Write(_ItemsUnknown)                                       '// ItmUnkn
          .Write(_MaxQueueItems)                                      '// MaxQueueItems
          .Write(_MaxActnOkTmeOut)                                    '// MaxActnOkTmeOut
          .Write(_MaxActnTmeOut)                                      '// MaxActnTmeOut
          .Write(_Crnt100thPerc)                                      '// Crnt100thPrc
          .Write(_CntrOk)                                             '// Ok
          .Write(_CntrOkByte)                                         '// OkBytes
          .Write(_CntrRetry)                                          '// Retries
          .Write(_CntrError)                                          '// ActnErr
          .Write(_CntrTimeOut)                                        '// ActnTmeOut
          .Write(_CntrMisc)                                           '// ActnMisc
          .Write(_CntrUnknwn)                                         '// ActnUnkn
          ' Dates are written through ToBinary, which keeps their kind; any date assigned through
          ' the setters is therefore written as UTC.
          .Write(LastOkDate.ToBinary)                                 '// DateLstAcOk
          .Write(LastActnDate.ToBinary)                               '// DateLstAc
          .Write(DataDate.ToBinary)                                   '// DateItemDta
          ' The name is written as UTF-8 through _TxtHdl, matching ReadStringUTF8 on the reading
          ' side.
          _TxtHdl.WriteStringUTF8(.BaseStream, _HandlerName)          '// Handleraname
        End With
      Catch ex As Exception
        GetBytes = False
      End Try
    End Function


#End Region

#Region " Overrides "

    ''' <summary>
    ''' Sums the fixed field sizes plus the UTF-8 size of the name as reported by _TxtHdl; a name
    ''' sized 10 gives 4 + 20 + 16 + 56 + 24 + 10 = 130.
    ''' </summary>
    Public Overloads Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen

      Dim xl As Integer = 0
      xl += 4                                               '// Typ / Len / flag / pad
      xl += (5 * 4)                                         '// 5x int32
      xl += (4 * 4)                                         '// 4x int32
      xl += (7 * 8)                                         '// 7x int64
      xl += (3 * 8)                                         '// 3x int64
      xl += (_TxtHdl.GetSizeUTF8(_HandlerName))             '// Handlername

      Return xl
    End Function

    Public Overloads Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
      ' Adds 4 for the length prefix, so the example above gives 134.
      Return GetPayLoadLen() + 4
    End Function

#End Region

#Region " Standard caller für string "

#End Region


  End Class

End Namespace
