' Builds and holds an HTTP/1.1 response on top of KsHttpMessageBase. For sending, GenerateRawData
' writes the status line, the headers and the payload into the raw byte stream, and GetData then
' reads that stream out, either in offset-addressed chunks or as one whole copy. GetHeaderData
' builds the same header but returns it as bytes. For receiving, AddData passes network bytes to
' the base parser and copies the base completion flag into _RspDataComplete, which DataComplete
' exposes. The data methods catch exceptions, record them in _LastErr and report failure through
' their return value.
Imports System.Text
Imports System.Threading
Imports ObleZa.Net.Tcp.Ip
Imports ObleZa.Net.Trns.Sockets

Namespace Data.Http
  ''' -----------------------------------------------------------------------------
  ''' Class	 : KsHttpResponse
  ''' 
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' This class implements a data object for a HTTP response message.
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Class KsHttpResponse
    Inherits KsHttpMessageBase
    Implements IKsTcpDataObj

#Region " private members "
    ''' <summary>
    ''' Completion flag that DataComplete returns. AddData fills it from the base _DataComplete, and
    ''' GenerateRawData clears it after building a response.
    ''' </summary>
    Private _RspDataComplete As Boolean
    ''' <summary>
    ''' Only stored and returned through CtrlHeaderSent; nothing else in this class reads or writes
    ''' it.
    ''' </summary>
    Private _HeaderSent As Boolean
#End Region ' private members

    Public Sub New()
      MyBase.New()
      ' Each constructor runs the base constructor first and then sets _IsRequest to False, which
      ' marks the shared base message as a response.
      _IsRequest = False
    End Sub

    Public Sub New(ByVal xTmpPath As String)
      MyBase.New(xTmpPath)
      _IsRequest = False
    End Sub

    Public Sub New(ByVal xTmpPath As String, ByVal TraceRaw As Boolean)
      MyBase.New(xTmpPath, TraceRaw)
      _IsRequest = False
    End Sub

#Region " KsHttpMessageBase Angestuerungen "

    Public Property StatusCode() As Integer
      Get
        Return _StatusCode
      End Get
      Set(ByVal value As Integer)
        _StatusCode = value
      End Set
    End Property

    Public Property StatusMsg() As String
      Get
        Return _StatusMsg
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so the
        ' setter does not throw on null; for example " OK " is stored as "OK".
        _StatusMsg = (String.Empty & value).Trim
      End Set
    End Property

    Public Property CtrlReceiveOnlyHeader() As Boolean
      Get
        Return _CtrlReceiveOnlyHeader
      End Get
      Set(ByVal value As Boolean)
        _CtrlReceiveOnlyHeader = value
      End Set
    End Property

    Public Property CtrlHeaderSent() As Boolean
      Get
        Return _HeaderSent
      End Get
      Set(ByVal value As Boolean)
        _HeaderSent = value
      End Set
    End Property

    Public Property HdrServer() As String
      Get
        Return HeaderValue(KsHttpHeaderFields.Server)
      End Get
      Set(ByVal value As String)
        ' Same null-tolerant trimming as StatusMsg, but the value is stored in the base header
        ' table under the Server field.
        HeaderValue(KsHttpHeaderFields.Server) = (String.Empty & value).Trim
      End Set
    End Property

    Public Property RequestMethod() As KsHttpMethods
      Get
        Return _Method
      End Get
      Set(ByVal value As KsHttpMethods)
        ' Stored in the base _Method field; no logic in this class reads it.
        _Method = value
      End Set
    End Property

    Public ReadOnly Property CtrlHeaderReceived() As Boolean
      Get
        ' Reports the base class _HeaderComplete flag; this class never sets it itself.
        Return _HeaderComplete
      End Get
    End Property

    ''' <summary>
    ''' Returns False as soon as any step fails. With OnlyHeader the raw stream holds just the
    ''' header; otherwise the payload from GetPayLoad follows it.
    ''' </summary>
    Public Function GenerateRawData(ByVal OnlyHeader As Boolean) As Boolean
      Dim res As Boolean = True
      Try
        Dim NetDta() As Byte
        Dim HdrValue As String = String.Empty
        Dim HdrBfr As New StringBuilder
        Dim HdrFld As KsHttpHeaderFields

        ' Raw tracing is forced on here whatever the constructor was given, and ResetRawDataStream
        ' runs before any new bytes are added.
        CtrlTraceRaw = True
        _LastErr = Nothing
        Me.ResetRawDataStream()
        '
        HdrBfr.AppendLine("HTTP/1.1 " & _StatusCode.ToString & " " & _StatusMsg)
        ' Handle required length indication
        If _CtrlIsChunked = False Then          ' if not chunked or cripple mode... 
          ' Content-Length reconciliation for unchunked output. With ContentLenI64 = 500 and a
          ' 320-byte payload stream, the header becomes 320. With an empty payload the preset 500
          ' stays. When no length is set, the stream length is taken, which may be 0.
          If ContentLenI64 > 0 Then      ' if Length maybe set...
            If _DtaStream.Length > 0 And _DtaStream.Length <> ContentLenI64 Then
              ContentLenI64 = _DtaStream.Length
            End If
          Else                                ' if Length not set...
            ContentLenI64 = _DtaStream.Length
          End If
          ' Rmv Tx-En-Seg From Connection if chunked or cripple mode ( only chunked allowed ! )
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.TransferEncoding)) = False Then
            ' With length framing, an existing Transfer-Encoding value causes
            ' TranferEncodingToConnection(False) to run. The chunked branch below calls it
            ' unconditionally.
            TranferEncodingToConnection(False)
          End If
        Else
          ' Rmv Tx-En-Seg From Connection if chunked or cripple mode ( only chunked allowed ! )
          TranferEncodingToConnection(False)
        End If
        '
        If ConnectionKeepAlive() = True Then
          ' This step exists only in GenerateRawData: if Connection already signals keep-alive but
          ' no Keep-Alive header value exists, the token is removed from Connection before the
          ' next block is evaluated.
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) = True Then
            RemoveKeepAliveFromConnection()
          End If
        End If
        If HeaderContainsKeepAlive() = True Then
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) = True Then
            If (_KeepAliveMax > 0) Or (_KeepAliveTimeout > 0) Then
              Dim newHdrValue As String = String.Empty
              ' The Keep-Alive value is assembled from the two limits. max=100 and timeout=0 give
              ' "max=100". max=0 and timeout=15 give ", timeout=15", which the trim turns into
              ' "timeout=15". Both set give "max=100, timeout=15".
              If _KeepAliveMax > 0 Then newHdrValue = String.Concat("max=", _KeepAliveMax.ToString)
              If _KeepAliveTimeout > 0 Then newHdrValue = String.Concat(newHdrValue, _
                                                                        ", timeout=", _KeepAliveTimeout.ToString)
              newHdrValue = newHdrValue.Trim(", ".ToCharArray)
              HeaderValue(KsHttpHeaderFields.KeepAlive) = newHdrValue
              SetConnectHeaderKeepAlive()
            Else
              ' Connection names keep-alive but no limits are configured, so the token is taken
              ' out of Connection instead of emitting an empty Keep-Alive header.
              RemoveKeepAliveFromConnection()
            End If
          End If
        Else ' If HeaderContainsKeepAlive = False
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) = False Then
            ' If KeepAlive in Hdr, missing in Connection
            HdrValue = HeaderValue(KsHttpHeaderFields.Connection)
            ' A Keep-Alive header is present but Connection lacks the token, so ", Keep-Alive" is
            ' appended. If Connection was empty, the trim leaves just "Keep-Alive".
            HdrValue &= ", Keep-Alive"
            HeaderValue(KsHttpHeaderFields.Connection) = HdrValue.Trim(", ".ToCharArray)
          Else
            ' Neither the header nor Connection mention keep-alive, but a limit is configured, so
            ' both the Keep-Alive header and the Connection token are created.
            If (_KeepAliveMax > 0) Or (_KeepAliveTimeout > 0) Then  ' Remove CloseConn if keep-alive params set
              Dim newHdrValue As String = String.Empty
              If _KeepAliveMax > 0 Then newHdrValue = String.Concat("max=", _KeepAliveMax.ToString)
              If _KeepAliveTimeout > 0 Then newHdrValue = String.Concat(newHdrValue, _
                                                                        ", timeout=", _KeepAliveTimeout.ToString)
              newHdrValue = newHdrValue.Trim(", ".ToCharArray)
              HeaderValue(KsHttpHeaderFields.KeepAlive) = newHdrValue
              SetConnectHeaderKeepAlive()
            End If
          End If
        End If
        '
        HeaderValue(KsHttpHeaderFields.Date) = DateTime.UtcNow.ToString("R")
        '
        For Each HdrFld In [Enum].GetValues(GetType(KsHttpHeaderFields))
          ' Headers are emitted in the order of the enum's values, named through sHdrNames. A
          ' field whose lookup throws counts as empty, and empty fields are skipped.
          Try
            HdrValue = HeaderValue(HdrFld)
          Catch ex As Exception
            HdrValue = String.Empty
          End Try
          If String.IsNullOrEmpty(HdrValue) = False Then
            HdrBfr.AppendLine(sHdrNames(HdrFld) & ": " & HdrValue)
          End If
        Next
        '
        HdrBfr.AppendLine("")     ' terminate header with blank line
        ' ASCIIEncoding turns every non-ASCII character into '?', so header values must be plain
        ' ASCII.
        ' AppendLine ends lines with Environment.NewLine, which is a bare LF under Mono; HTTP needs
        ' CrLf.
        NetDta = (New ASCIIEncoding).GetBytes(HdrBfr.ToString().Replace(Environment.NewLine, vbCrLf))
        If OnlyHeader = True Then ' Ready if onlyHeader
          ' In header-only mode the raw stream ends after the blank line, and the result of that
          ' single append is returned.
          res = AddToRawStream(NetDta, NetDta.Count)
          Return res
        End If
        If AddToRawStream(NetDta, NetDta.Count) = False Then
          res = False
          Return res
        End If
        '
        ' so gehts für innerlich bereits vorbefüllten Data (Arrays) Stream
        ' nicht für offengelassene Daten aus Stream oder Channel (File, Netz, shared mem...)
        Const CpyBfrLen As Integer = 10 * 1024
        ' CpyInstLen is the number of bytes the last GetPayLoad call delivered, and CpyDataBgn is
        ' the payload offset for the next call.
        Dim CpyInstLen As Integer = 0
        Dim CpyDataBgn As Long = 0
        NetDta = New Byte(CpyBfrLen - 1) {}
        ' The loop stops after the first short block. A 25,000-byte payload is copied as 10,240,
        ' 10,240 and 4,520 bytes. An exact 20,480-byte payload needs a third call that returns 0
        ' bytes.
        Do
          If GetPayLoad(NetDta, CpyDataBgn, NetDta.Length, CpyInstLen) = False Then
            res = False
            Return res
          End If
          CpyDataBgn += CpyInstLen
          If AddToRawStream(NetDta, CpyInstLen) = False Then
            res = False
            Return res
          End If
        Loop Until CpyInstLen < NetDta.Length
        ' Leaves the raw stream positioned at its first byte, so reading starts with the status
        ' line.
        _RawStream.Position = 0   ' reset read pointer -> start send raw data
        ' A freshly built response reports DataComplete False until receive-side AddData sets the
        ' flag again.
        _RspDataComplete = False
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.GenerateRawData")
        res = False
      End Try
      '
      Return res
    End Function

    ''' <summary>
    ''' Builds the same header as GenerateRawData, except for the Connection keep-alive pre-check,
    ''' and returns the ASCII bytes directly. It still resets the raw stream but never writes the
    ''' header into it.
    ''' </summary>
    Public Function GetHeaderData() As Byte()
      Dim HdrValue As String = String.Empty
      Dim HdrBfr As New StringBuilder
      Dim HdrFld As KsHttpHeaderFields
      '
      Try
        CtrlTraceRaw = True
        _LastErr = Nothing
        Me.ResetRawDataStream()
        '
        HdrBfr.AppendLine("HTTP/1.1 " & _StatusCode.ToString & " " & _StatusMsg)
        ' Handle required length indication
        If _CtrlIsChunked = False Then          ' if not chunked or cripple mode... 
          If ContentLenI64 > 0 Then      ' if Length maybe set...
            If _DtaStream.Length > 0 And _DtaStream.Length <> ContentLenI64 Then
              ContentLenI64 = _DtaStream.Length
            End If
          Else                                ' if Length not set...
            ContentLenI64 = _DtaStream.Length
          End If
          ' Rmv Tx-En-Seg From Connection if chunked or cripple mode ( only chunked allowed ! )
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.TransferEncoding)) = False Then
            TranferEncodingToConnection(False)
          End If
        Else
          ' Rmv Tx-En-Seg From Connection if chunked or cripple mode ( only chunked allowed ! )
          TranferEncodingToConnection(False)
        End If
        '
        If HeaderContainsKeepAlive() = True Then
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) = True Then
            If (_KeepAliveMax > 0) Or (_KeepAliveTimeout > 0) Then
              Dim newHdrValue As String = String.Empty
              If _KeepAliveMax > 0 Then newHdrValue = String.Concat("max=", _KeepAliveMax.ToString)
              If _KeepAliveTimeout > 0 Then newHdrValue = String.Concat(newHdrValue, _
                                                                        ", timeout=", _KeepAliveTimeout.ToString)
              newHdrValue = newHdrValue.Trim(", ".ToCharArray)
              HeaderValue(KsHttpHeaderFields.KeepAlive) = newHdrValue
              SetConnectHeaderKeepAlive()
            Else
              RemoveKeepAliveFromConnection()
            End If
          End If
        Else ' If HeaderContainsKeepAlive = False
          If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) = False Then
            ' If KeepAlive in Hdr, missing in Connection
            HdrValue = HeaderValue(KsHttpHeaderFields.Connection)
            HdrValue &= ", Keep-Alive"
            HeaderValue(KsHttpHeaderFields.Connection) = HdrValue.Trim(", ".ToCharArray)
          Else
            If (_KeepAliveMax > 0) Or (_KeepAliveTimeout > 0) Then  ' Remove CloseConn if keep-alive params set
              Dim newHdrValue As String = String.Empty
              If _KeepAliveMax > 0 Then newHdrValue = String.Concat("max=", _KeepAliveMax.ToString)
              If _KeepAliveTimeout > 0 Then newHdrValue = String.Concat(newHdrValue, _
                                                                        ", timeout=", _KeepAliveTimeout.ToString)
              newHdrValue = newHdrValue.Trim(", ".ToCharArray)
              HeaderValue(KsHttpHeaderFields.KeepAlive) = newHdrValue
              SetConnectHeaderKeepAlive()
            End If
          End If
        End If
        '
        HeaderValue(KsHttpHeaderFields.Date) = DateTime.UtcNow.ToString("R")
        '
        For Each HdrFld In [Enum].GetValues(GetType(KsHttpHeaderFields))
          Try
            HdrValue = HeaderValue(HdrFld)
          Catch ex As Exception
            HdrValue = String.Empty
          End Try
          If String.IsNullOrEmpty(HdrValue) = False Then
            HdrBfr.AppendLine(sHdrNames(HdrFld) & ": " & HdrValue)
          End If
        Next
        '
        HdrBfr.AppendLine("")     ' terminate header with blank line
        Return (New ASCIIEncoding).GetBytes(HdrBfr.ToString().Replace(Environment.NewLine, vbCrLf))
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.GetHeaderData")
        ' On failure the caller gets a zero-length array, and the exception is kept in _LastErr.
        Return New Byte(-1) {}
      End Try
    End Function

    ''' <summary>
    ''' Sets the Retry-After Datafields in the Http Header.
    ''' </summary>
    ''' <param name="RetryDate">The Date after wich the Client can retry the Request.</param>
    ''' <returns>True if Date is a valid http Date, eles False.</returns>
    ''' <remarks>At this point the HttpResponse Object is not transparent.</remarks>
    Public Function SetRetryAfterData(ByVal RetryDate As Date) As Boolean
      ' The date is normalized to UTC before validation. Local times are converted, while
      ' Unspecified times keep their clock value and are simply relabelled as UTC.
      Try
        ' Assigning the function name sets the default result, so reaching the end without a
        ' Return yields True.
        SetRetryAfterData = True
        Select Case RetryDate.Kind
          Case DateTimeKind.Local          '2 = Lokalzeit
            RetryDate = RetryDate.ToUniversalTime
          Case DateTimeKind.Unspecified
            RetryDate = New Date(RetryDate.Ticks, DateTimeKind.Utc)
        End Select
        ' Years outside 2010–2099 are rejected, and the Retry-After header is left unchanged in
        ' that case.
        If RetryDate.Year < 2010 Or RetryDate.Year > 2099 Then
          Return False
        Else
          Me.HeaderValue(KsHttpHeaderFields.RetryAfter) = RetryDate.ToString("R")
        End If
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Sets the Retry-After Datafields in the Http Header.
    ''' </summary>
    ''' <param name="RetrySeconds">The number of seconds after wich the Client can retry the Request.</param>
    ''' <returns>True if the parameter is a positive Number, else False.</returns>
    ''' <remarks>At this point the HttpResponse Object is not transparent.</remarks>
    Public Function SetRetryAfterData(ByVal RetrySeconds As Integer) As Boolean
      Try
        SetRetryAfterData = True
        If RetrySeconds < 1 Then
          Return False
        End If
        ' The header gets the plain number, for example 120 becomes "120". Zero or negative values
        ' returned False above without touching the header.
        Me.HeaderValue(KsHttpHeaderFields.RetryAfter) = RetrySeconds.ToString
      Catch ex As Exception
        Return False
      End Try
    End Function

#End Region ' KsHttpMessageBase Angestuerungen

#Region " IKsTcpDataObj Implementierung "

    ''' <summary>
    ''' Delegates to the three-argument overload and discards the surplus count. After success it
    ''' copies the base _DataComplete flag, so this path can also reset _RspDataComplete to False.
    ''' </summary>
    Public Function AddData(ByVal Data() As Byte, ByVal DataCount As Integer) As Boolean Implements IKsTcpDataObj.AddData
      Try
        AddData = True
        Dim SurplusCount As Integer = 0
        If AddData(Data, DataCount, SurplusCount) Then
          _RspDataComplete = _DataComplete
          Return True
        End If
        Return False
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.AddData(1)")
        Return False
      End Try
    End Function

    Public Function AddData(ByVal Data() As Byte, ByVal DataCount As Integer, _
                            ByRef SurplusCount As Integer) As Boolean Implements IKsTcpDataObj.AddData
      Try
        AddData = True
        ' SurplusCount receives whatever prctAddDataFromNet writes to it, and a False from the
        ' parser is passed straight back to the caller.
        If prctAddDataFromNet(Data, DataCount, SurplusCount) = True Then
          ' This overload only ever raises _RspDataComplete to True; it never clears it.
          If _DataComplete = True Then _RspDataComplete = True
        Else
          Return False
        End If
        _LastErr = Nothing
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.AddData(2)")
        Return False
      End Try
    End Function

    Public ReadOnly Property DataComplete() As Boolean Implements IKsTcpDataObj.DataComplete
      Get
        Return _RspDataComplete
      End Get
    End Property

    ''' <summary>
    ''' Once the base _DataComplete is set, each call returns True with Read = 0. Otherwise it seeks
    ''' to Offset, reads up to min(Count, Data.Length) bytes, and marks completion when fewer bytes
    ''' come back than requested. For example, a 1,000-byte stream read at offset 0 with Count 4,096
    ''' gives Read = 1,000 and sets completion.
    ''' </summary>
    Public Function GetData(ByVal Data() As Byte, ByVal Offset As Long, _
                            ByVal Count As Integer, ByRef Read As Integer) As Boolean Implements IKsTcpDataObj.GetData
      Try
        GetData = True
        _LastErr = Nothing
        If _DataComplete = True Then
          Read = 0
          Return True
        End If
        _RawStream.Position = Offset
        If Data.Length < Count Then Count = Data.Length
        Read = _RawStream.Read(Data, 0, Count)
        _DataComplete = (Read < Count)
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.GetData(1)")
        Return False
      End Try
    End Function

    Public Function GetData(ByRef Result As String) As Boolean Implements IKsTcpDataObj.GetData
      ' Die bytes werden als Base64String codiert
      Dim Pos As Long = -1
      Dim ByteDta() As Byte
      Try
        GetData = True
        _LastErr = Nothing
        Result = String.Empty
        ByteDta = Nothing
        If _RawStream IsNot Nothing Then
          ' The whole raw stream is copied under a lock on the stream object, and the previous
          ' position is restored afterwards, so an in-progress chunked read keeps its place.
          SyncLock _RawStream
            Pos = _RawStream.Position
            ' For an empty stream the upper bound is -1, which gives a zero-length array and an
            ' empty Base64 string.
            ReDim ByteDta(_RawStream.Length - 1)
            _RawStream.Position = 0
            _RawStream.Read(ByteDta, 0, ByteDta.Length)
            _RawStream.Position = Pos
          End SyncLock
          ' If no raw stream exists, Result stays an empty string and the call still returns True.
          Result = Convert.ToBase64String(ByteDta)
        End If
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.GetData(2)")
        Return False
      End Try
    End Function

    Public Function GetData(ByRef Result() As Byte) As Boolean Implements IKsTcpDataObj.GetData
      Dim Pos As Long = -1
      Dim ByteDta() As Byte
      Dim read As Integer
      Try
        GetData = True
        _LastErr = Nothing
        Result = New Byte() {}
        ByteDta = Nothing
        read = 0
        If _RawStream Is Nothing = False Then
          SyncLock _RawStream
            Pos = _RawStream.Position
            ReDim ByteDta(_RawStream.Length - 1)
            _RawStream.Position = 0
            read = _RawStream.Read(ByteDta, 0, ByteDta.Length)
            _RawStream.Position = Pos
          End SyncLock
          Result = ByteDta
          ' A null copy or a read of zero bytes is normalized to an empty array, so callers never
          ' receive Nothing.
          If Result Is Nothing Or read = 0 Then Result = New Byte() {}
        End If
      Catch ex As Exception
        _LastErr = New KsDataClassError(ex, "KsHttpResponse.GetData(3)")
        Result = New Byte() {}
        Return False
      End Try
    End Function

#End Region ' IKsTcpDataObj Implementierung

  End Class

End Namespace
