' Holds one HTTP message, either received from the network or built locally. Incoming bytes enter
' through prctAddDataFromNet, which copies them to an optional raw trace stream and fills the
' header buffer until ParseHeader sets _HeaderComplete. After that it routes bytes to the chunk
' buffer decoded by prctParseChunked, or straight to the payload stream bounded by Content-Length.
' Payload and raw streams start in memory and move to random temporary .BLOB files once they grow
' past CtrlDataSwitchSize; the reset methods and Dispose close those streams and delete the files.
' Header values live in a dictionary keyed by sHdrNames and are reached through HeaderValue with a
' KsHttpHeaderFields index. The file, payload and stream methods clear LastError, catch exceptions
' into a KsDataClassError and return False, so callers test the result and then read LastError.
#Region "Imports"
Imports System.Text
Imports System.IO
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
#End Region

Namespace Data.Http
Partial Public Class KsHttpMessageBase
    Implements IDisposable


#Region "Membervariablen"

    Protected Const cProtocol As String = "HTTP/1.1"
    ''' <summary>
    ''' Header names in KsHttpHeaderFields order: HeaderValue uses the enum value as an index into
    ''' this array, so inserting, removing or reordering a name changes which header every enum
    ''' member reaches. InitHeaders adds each name as a dictionary key, so the names must be unique.
    ''' </summary>
    Protected Shared sHdrNames() As String = {"Cache-Control", _
                                              "Connection", _
                                              "Date", _
                                              "Pragma", _
                                              "Trailer", _
                                              "Transfer-Encoding", _
                                              "Upgrade", _
                                              "Via", _
                                              "Warning", _
                                              "Accept", _
                                              "Accept-Charset", _
                                              "Accept-Encoding", _
                                              "Accept-Language", _
                                              "Authorization", _
                                              "Expect", _
                                              "From", _
                                              "Host", _
                                              "If-Match", _
                                              "If-Modified-Since", _
                                              "If-None-Match", _
                                              "If-Range", _
                                              "If-Unmodified-Since", _
                                              "Max-Forwards", _
                                              "Proxy-Authorization", _
                                              "Range", _
                                              "Referer", _
                                              "TE", _
                                              "User-Agent", _
                                              "Accept-Ranges", _
                                              "Age", _
                                              "ETag", _
                                              "Location", _
                                              "Proxy-Authenticate", _
                                              "Retry-After", _
                                              "Server", _
                                              "Vary", _
                                              "WWW-Authenticate", _
                                              "Allow", _
                                              "Content-Encoding", _
                                              "Content-Language", _
                                              "Content-Length", _
                                              "Content-Location", _
                                              "Content-MD5", _
                                              "Content-Range", _
                                              "Content-Type", _
                                              "Expires", _
                                              "Last-Modified", _
                                              "HTTP2-Settings", _
                                              "DNT", _
                                              "Keep-Alive", _
                                              "Alternates", _
                                              "Content-Version", _
                                              "Derivided-From", _
                                              "Access-Control-Allow-Origin", _
                                              "Access-Control-Allow-Methods", _
                                              "Access-Control-Allow-Headers", _
                                              "Access-Control-Max-Age", _
                                              "Access-Control-Request-Origin", _
                                              "Access-Control-Request-Methods", _
                                              "Access-Control-Request-Headers"}
    ''' <summary>
    ''' Method names indexed by KsHttpMethods value, with the placeholder at index 0 that
    ''' HandleStatusLine keeps for unrecognized methods. GetMethodName and CtrlHttpMethodName return
    ''' "ERROR" for a value outside this array.
    ''' </summary>
    Protected Shared sMethodNames As String() = {"UNKNOWN", _
                                                 "CONNECT", _
                                                 "DELETE", _
                                                 "GET", _
                                                 "HEAD", _
                                                 "OPTIONS", _
                                                 "POST", _
                                                 "PUT", _
                                                 "TRACE", _
                                                 "PATCH", _
                                                 "LINK", _
                                                 "UNLINK"}

    ''' <summary>
    ''' Decoder for header text, chunk size lines and ASCII payloads; ASCIIEncoding turns each byte
    ''' into exactly one character, which keeps string offsets equal to byte offsets in
    ''' prctParseChunked.
    ''' </summary>
    Private _AscEnc As ASCIIEncoding
    Private _UtfEnc As UTF8Encoding
    ''' <summary>
    ''' Collects the header bytes while _HeaderComplete is False; CtrlHeaderText decodes it once the
    ''' header is complete.
    ''' </summary>
    Protected _HdrStream As MemoryStream
    ''' <summary>
    ''' One entry per name in sHdrNames, seeded with empty strings by InitHeaders, so HeaderValue
    ''' finds a key for every enum member once InitHeaders has run.
    ''' </summary>
    Private _Headers As Dictionary(Of String, String)
    ''' <summary>
    ''' Decoded payload: a MemoryStream until AddToDataStream moves it past _SwitchSize into a
    ''' FileStream on _TmpFile; the reset methods swap in a new stream, so callers must not hold on
    ''' to this reference.
    ''' </summary>
    Protected _DtaStream As Stream
    Protected _DtaStreamLength As Long
    ''' <summary>
    ''' Bytes of a chunked body that are not decoded yet; prctParseChunked removes complete chunks
    ''' from its front and replaces it with a new stream holding the remainder.
    ''' </summary>
    Protected _ChunkStream As MemoryStream
    ''' <summary>
    ''' Directory for spill files, ending in a directory separator; the system temp path is filled
    ''' in on the first spill when it is empty.
    ''' </summary>
    Protected _TmpFilePath As String
    ''' <summary>
    ''' Spill file backing _DtaStream; ResetDataStream and Dispose delete it.
    ''' </summary>
    Protected _TmpFile As FileInfo
    ''' <summary>
    ''' Spill file backing _RawStream; ResetRawDataStream and Dispose delete it.
    ''' </summary>
    Protected _TmpRawDataFile As FileInfo
    ''' <summary>
    ''' Exact copy of every block given to prctAddDataFromNet, header and chunk framing included,
    ''' when CtrlTraceRaw is on; created on first use by AddToRawStream and spilled like the
    ''' payload.
    ''' </summary>
    Protected _RawStream As Stream
    ''' <summary>
    ''' Byte threshold at which memory streams move to disk; the spill test needs a positive value,
    ''' so 0 turns spilling off.
    ''' </summary>
    Private _SwitchSize As Integer
    Protected _HeaderComplete As Boolean
    ''' <summary>
    ''' Set by prctAddDataFromNet when Content-Length is reached and by prctParseChunked on the
    ''' terminating chunk; WriteToFile refuses to run while it is False.
    ''' </summary>
    Protected _DataComplete As Boolean
    ''' <summary>
    ''' Selects chunk decoding in prctAddDataFromNet; CtrlContSize reports -1 while it is set.
    ''' </summary>
    Protected _CtrlIsChunked As Boolean
    Protected _CtrlTraceRaw As Boolean
    ''' <summary>
    ''' Abort request shared by all handlers: events and delegates in this class only OR their abort
    ''' flags into it, so once set it stays set until the CtrlAbortRequest setter writes False.
    ''' </summary>
    Protected _CtrlAbortReqst As Boolean
    Protected _CtrlReceiveOnlyHeader As Boolean
    ''' <summary>
    ''' Set by HandleStatusLine: False for a status line starting with HTTP, True otherwise; the
    ''' Retry-After checks apply only when it is False.
    ''' </summary>
    Protected _IsRequest As Boolean
    Protected _LastErr As KsDataClassError = Nothing
    Private _EpRem As String
    Private _EpLoc As String

    ''' <summary>
    ''' Request target as received and trimmed; ParseComplURI splits it into _Server, _ServerPort,
    ''' _URI and _UriParams.
    ''' </summary>
    Protected _complURI As String
    Protected _URI As String
    ''' <summary>
    ''' Query text after the first "?" without the "?" itself, or empty when the target has none.
    ''' </summary>
    Protected _UriParams As String
    Protected _Server As String
    Protected _ServerPort As Integer
    Private _StartLine As String

    'Header
    Protected _Method As KsHttpMethods
    Protected _StatusCode As Integer
    Protected _StatusMsg As String
    Protected _ReceivedProtocol As String
    Protected _UsedProgramm As String
    Protected _UseSSL As Boolean
    Protected _HandlingID As String
    ''' <summary>
    ''' When set, AddToRawStream records nothing and AddToDataStream drops chunked payload bytes;
    ''' non-chunked payload is still stored.
    ''' </summary>
    Protected _dontSaveData As Boolean

    'Events
    '------
    Protected _FireChnkPrgrEvent As Boolean
    Protected _FireCrntChnkEvent As Boolean
    ''' <summary>
    ''' Last KsMSG process message decoded from a chunk; prctParseChunked sets it back to Nothing
    ''' when a KsMSG chunk fails to parse.
    ''' </summary>
    Private _ChnkMsg As KsHttpProcessMessage

    'Delegates
    '---------
    Protected _DelegateCurrent As KsHttpCrntDataHandler
    ''' <summary>
    ''' Progress delegate with 32-bit values; RaiseChunkProgress also gates the 64-bit delegate on
    ''' this one or on the event flag.
    ''' </summary>
    Protected _DelegateProgress As KsHttpCrntPrgrHandler
    Protected _DelegateProgress2 As KsHttpCrntPrgrHandler64

    'HeaderZeiten
    '---------------------
    Protected _KeepAliveTimeout As Integer
    Protected _KeepAliveMax As Integer
    ''' <summary>
    ''' Considered valid by the RetryAfter properties only when its year lies from 2010 to 2099.
    ''' </summary>
    Protected _RetryAfterDate As DateTime
    Protected _RetryAfterSecs As Integer
    Protected _DataDate As DateTime

    'Parameterdictionary
    '-------------------
    Protected _DictParams As KsHttpParamDict

    'Zeitstempel während der Übertragung
    '-----------------------------------
    Protected _trcInitDate As DateTime
    ''' <summary>
    ''' Trace stamps are held in UTC; prctAddDataFromNet treats a year below 2000, such as the
    ''' default DateTime in year 1, as not yet stamped.
    ''' </summary>
    Protected _trcTrnsmStart As DateTime
    Protected _trcTrnsmEnd As DateTime
    Protected _trcProcStart As DateTime
    Protected _trcProcEnd As DateTime

#End Region

#Region "Events"
    Public Event ChunkProgress As KsHttpChnkPrgsEventHandler
    Public Event ChunkDataCurrent As KsHttpChnkCnrtDataEventHandler
#End Region

#Region "Properties"

    ''' <summary>
    ''' True only when an error object is recorded and it carries an exception; an error object
    ''' without an exception counts as no error.
    ''' </summary>
    Public ReadOnly Property HasError As Boolean
        Get
            If _LastErr Is Nothing Then Return False
            Return Not (_LastErr.Exception Is Nothing)
        End Get
    End Property

    Public ReadOnly Property LastError As KsDataClassError
        Get
            Return _LastErr
        End Get
    End Property

    ''' <summary>
    ''' Same lookup and store as HeaderValue; being the Default property, it is what Me(field)
    ''' reaches on this class.
    ''' </summary>
    <Obsolete("Veraltet wegen falscher Schreibweise!")>
    Default Public Property HaederValue(ByVal Header As KsHttpHeaderFields) As String
        Get
            Return _Headers(sHdrNames(Header))
        End Get
        Set(ByVal value As String)
            ' String.Empty + value turns Nothing into an empty string before Trim, so assigning
            ' Nothing clears the header instead of throwing.
            _Headers(sHdrNames(Header)) = (String.Empty + value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes the dictionary entry whose key is sHdrNames at the enum value, storing the
    ''' value trimmed. An enum value past the array end throws IndexOutOfRangeException, and a
    ''' getter call before InitHeaders has seeded the dictionary throws KeyNotFoundException.
    ''' </summary>
    Public Property HeaderValue(ByVal Header As KsHttpHeaderFields) As String
        Get
            Return _Headers(sHdrNames(Header))
        End Get
        Set(ByVal value As String)
            _Headers(sHdrNames(Header)) = (String.Empty + value).Trim
        End Set
    End Property

    Public Property EndpointLocal As String
        Get
            Return _EpLoc
        End Get
        Set(value As String)
            ' Trimmed the same way as header values, so Nothing is stored as an empty string.
            _EpLoc = (String.Empty + value).Trim
        End Set
    End Property

    Public Property EndpointRemote As String
        Get
            Return _EpRem
        End Get
        Set(value As String)
            _EpRem = (String.Empty + value).Trim
        End Set
    End Property

    Public Property ContentType As String
        Get
            Return Me.HeaderValue(KsHttpHeaderFields.ContentType)
        End Get
        Set(ByVal value As String)
            Me.HeaderValue(KsHttpHeaderFields.ContentType) = value
        End Set
    End Property

    ''' <summary>
    ''' Clamps the 64-bit length from GetContentLen to Int32: a Content-Length of 3000000000 reads
    ''' as 2147483647, and a missing, unparsable or negative value reads as 0.
    ''' </summary>
    Public Property ContentLenI32 As Int32
        Get
            Dim tmp As Int64 = Me.GetContentLen()
            If tmp <= Integer.MaxValue Then
                Return CInt(tmp)
            Else
                Return Integer.MaxValue
            End If
        End Get
        Set(value As Int32)
            ' Stored as decimal text, which GetContentLen parses back with Long.TryParse.
            Me.HeaderValue(KsHttpHeaderFields.ContentLength) = value.ToString
        End Set
    End Property

    Public Property ContentLenI64 As Int64
        Get
            Return Me.GetContentLen()
        End Get
        Set(value As Int64)
            Me.HeaderValue(KsHttpHeaderFields.ContentLength) = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Reading goes through ConnectionKeepAlive, which returns True when the Connection header has
    ''' neither keep-alive nor close. Setting True therefore empties the Connection header, and
    ''' setting False writes "close"; both replace any other tokens already there.
    ''' </summary>
    Public Property KeepAlive As Boolean
        Get
            Return Me.ConnectionKeepAlive()
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.HeaderValue(KsHttpHeaderFields.Connection) = ""
            Else
                Me.HeaderValue(KsHttpHeaderFields.Connection) = "close"
            End If
        End Set
    End Property

    Public Property KeepAliveTimeout As Integer
        Get
            Return _KeepAliveTimeout
        End Get
        Set(value As Integer)
            ' Negative values are stored as 0.
            If value < 0 Then value = 0
            _KeepAliveTimeout = value
        End Set
    End Property

    Public Property KeepAliveMaxRequests As Integer
        Get
            Return _KeepAliveMax
        End Get
        Set(value As Integer)
            ' Negative values are stored as 0.
            If value < 0 Then value = 0
            _KeepAliveMax = value
        End Set
    End Property

    Public Property Host As String
        Get
            Return Me.HeaderValue(KsHttpHeaderFields.Host)
        End Get
        Set(ByVal value As String)
            ' String.Concat with an empty string maps Nothing to empty before Trim, like the other
            ' setters.
            Me.HeaderValue(KsHttpHeaderFields.Host) = String.Concat("", value).Trim
        End Set
    End Property

    Public Property CtrlChunked As Boolean
        Get
            Return Me._CtrlIsChunked
        End Get
        Set(ByVal value As Boolean)
            Me._CtrlIsChunked = value
        End Set
    End Property

    Public Property CtrlTraceRaw As Boolean
        Get
            Return Me._CtrlTraceRaw
        End Get
        Set(ByVal value As Boolean)
            Me._CtrlTraceRaw = value
        End Set
    End Property

    Public Property CtrlAbortRequest As Boolean
        Get
            Return Me._CtrlAbortReqst
        End Get
        Set(ByVal value As Boolean)
            Me._CtrlAbortReqst = value
        End Set
    End Property

    Public Property CtrlUsedProgram As String
        Get
            Return Me._UsedProgramm
        End Get
        Set(ByVal value As String)
            Me._UsedProgramm = (String.Empty + value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string until the header is complete. ToArray copies the whole buffer
    ''' regardless of Position, and the saved position is put back if it changed; any failure yields
    ''' a fixed error marker text instead of an exception.
    ''' </summary>
    Public ReadOnly Property CtrlHeaderText As String
        Get
            Dim HdrText As String
            Dim pos As Long
            Dim ex As Exception

            If Me._HeaderComplete = True Then
                Try
                    pos = Me._HdrStream.Position
                    HdrText = Me._AscEnc.GetString(Me._HdrStream.ToArray)
                    If pos <> Me._HdrStream.Position Then
                        Me._HdrStream.Position = pos
                    End If
                Catch ex
                    HdrText = "!!!PROERTY-ERROR!!!"
                End Try
            Else
                HdrText = String.Empty
            End If
            Return HdrText
        End Get
    End Property

    ''' <summary>
    ''' Gives -1 for chunked messages, or when the payload stream is missing or cannot report its
    ''' length; otherwise the bytes stored so far, which can be less than Content-Length while data
    ''' is still arriving.
    ''' </summary>
    Public ReadOnly Property CtrlContSize As Int64
        Get
            If Me._CtrlIsChunked Then
                Return -1
            Else
                Try
                    Return Me._DtaStream.Length
                Catch ex As Exception
                    Return -1
                End Try

            End If

        End Get
    End Property

    ''' <summary>
    ''' Maps the parsed method through sMethodNames; an enum value outside the array gives "ERROR".
    ''' </summary>
    Public ReadOnly Property CtrlHttpMethodName As String
        Get
            Try
                Return sMethodNames(Me._Method)
            Catch ex As Exception
                Return "ERROR"
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Negative values are stored as 0, which turns spilling to disk off.
    ''' </summary>
    Public Property CtrlDataSwitchSize As Integer
        Get
            Return Me._SwitchSize
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 0
            Me._SwitchSize = value
        End Set
    End Property

    Public Property HandlingID As String
        Get
            Return Me._HandlingID
        End Get
        Set(ByVal value As String)
            Me._HandlingID = (String.Empty + value).Trim
        End Set
    End Property

    Public Property DontSaveData As Boolean
        Get
            Return _dontSaveData
        End Get
        Set(ByVal value As Boolean)
            _dontSaveData = value
        End Set
    End Property

    Public Property FireChunkPrgrEvents As Boolean
        Get

            Return Me._FireChnkPrgrEvent

        End Get
        Set(ByVal value As Boolean)

            Me._FireChnkPrgrEvent = value

        End Set
    End Property

    Public Property FireCrntChunkEvents As Boolean
        Get

            Return Me._FireCrntChnkEvent

        End Get
        Set(ByVal value As Boolean)

            Me._FireCrntChnkEvent = value

        End Set
    End Property

    ''' <summary>
    ''' The handler receives the bytes of each decoded data chunk from prctParseChunked; its abort
    ''' flag is ORed into the shared abort request.
    ''' </summary>
    Public WriteOnly Property DelegateCurrentData As KsHttpCrntDataHandler
        Set(ByVal value As KsHttpCrntDataHandler)

            Me._DelegateCurrent = value

        End Set
    End Property

    Public WriteOnly Property DelegateProgressData As KsHttpCrntPrgrHandler
        Set(ByVal value As KsHttpCrntPrgrHandler)

            Me._DelegateProgress = value

        End Set
    End Property

    Public WriteOnly Property DelegateProgressData64 As KsHttpCrntPrgrHandler64
        Set(ByVal value As KsHttpCrntPrgrHandler64)

            Me._DelegateProgress2 = value

        End Set
    End Property

    ''' <summary>
    ''' True after a KsMSG chunk has been decoded, until a later KsMSG chunk fails to parse.
    ''' </summary>
    Public ReadOnly Property HasChnkMsg As Boolean
        Get
            Return Not (Me._ChnkMsg Is Nothing)
        End Get
    End Property

    Public ReadOnly Property ChunkMsg As KsHttpProcessMessage
        Get
            Return Me._ChnkMsg
        End Get
    End Property

    ''' <summary>
    ''' Gives -1 when raw tracing never created the stream or its length cannot be read.
    ''' </summary>
    Public ReadOnly Property CtrlRawLength As Long
        Get
            Try
                If Not (Me._RawStream Is Nothing) Then
                    Return Me._RawStream.Length
                Else
                    Return -1
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only for responses whose header is complete: valid when the retry date's year lies from 2010
    ''' to 2099 or the seconds value is positive. The And and Or operators do not short-circuit, so
    ''' every operand is evaluated; for example, an unset date in year 1 with 0 seconds gives False.
    ''' </summary>
    Public ReadOnly Property RetryAfterValuesValid As Boolean
        Get
            Return Not Me._IsRequest And Me._HeaderComplete And (((Me._RetryAfterDate.Year >= 2010) And _
                                                                  (Me._RetryAfterDate.Year < 2100)) Or Me._RetryAfterSecs > 0)
        End Get
    End Property

    ''' <summary>
    ''' Same response and header checks as RetryAfterValuesValid, restricted to the date range test.
    ''' </summary>
    Public ReadOnly Property RetryAfterDateValid As Boolean
        Get
            Return Not Me._IsRequest And Me._HeaderComplete And (((Me._RetryAfterDate.Year >= 2010) And _
                                                                  (Me._RetryAfterDate.Year < 2100)))
        End Get
    End Property

    ''' <summary>
    ''' Same response and header checks, restricted to a positive seconds value.
    ''' </summary>
    Public ReadOnly Property RetryAfterSecsValid As Boolean
        Get
            Return Not Me._IsRequest And Me._HeaderComplete And Me._RetryAfterSecs > 0
        End Get
    End Property

    Public ReadOnly Property RetryAfterDate As DateTime
        Get
            Return Me._RetryAfterDate
        End Get
    End Property

    Public ReadOnly Property RetryAfterSecs As Integer
        Get
            Return Me._RetryAfterSecs
        End Get
    End Property

    Public ReadOnly Property DataDate As DateTime
        Get
            Return Me._DataDate
        End Get
    End Property

    Public ReadOnly Property TraceDateInit As DateTime
        Get
            Return Me._trcInitDate
        End Get
    End Property

    ''' <summary>
    ''' Normalizes to UTC. An Unspecified value is relabelled as UTC with its ticks unchanged, so
    ''' 10:00 unspecified is stored as 10:00 UTC, while a Local value is converted through the
    ''' system time zone.
    ''' </summary>
    Public Property TraceTransmStart As DateTime
        Get
            Return Me._trcTrnsmStart
        End Get
        Set(value As DateTime)
            Select Case value.Kind
                Case DateTimeKind.Unspecified
                    value = New DateTime(value.Ticks, DateTimeKind.Utc)
                Case DateTimeKind.Local
                    value = value.ToUniversalTime
            End Select
            Me._trcTrnsmStart = value
        End Set
    End Property

    ''' <summary>
    ''' Same UTC normalization as TraceTransmStart.
    ''' </summary>
    Public Property TraceTransmEnd As DateTime
        Get
            Return Me._trcTrnsmEnd
        End Get
        Set(value As DateTime)
            Select Case value.Kind
                Case DateTimeKind.Unspecified
                    value = New DateTime(value.Ticks, DateTimeKind.Utc)
                Case DateTimeKind.Local
                    value = value.ToUniversalTime
            End Select
            Me._trcTrnsmEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Same UTC normalization as TraceTransmStart.
    ''' </summary>
    Public Property TraceProcessingStart As DateTime
        Get
            Return Me._trcProcStart
        End Get
        Set(value As DateTime)
            Select Case value.Kind
                Case DateTimeKind.Unspecified
                    value = New DateTime(value.Ticks, DateTimeKind.Utc)
                Case DateTimeKind.Local
                    value = value.ToUniversalTime
            End Select
            Me._trcProcStart = value
        End Set
    End Property

    ''' <summary>
    ''' Same UTC normalization as TraceTransmStart.
    ''' </summary>
    Public Property TraceProcessingEnd As DateTime
        Get
            Return Me._trcProcEnd
        End Get
        Set(value As DateTime)
            Select Case value.Kind
                Case DateTimeKind.Unspecified
                    value = New DateTime(value.Ticks, DateTimeKind.Utc)
                Case DateTimeKind.Local
                    value = value.ToUniversalTime
            End Select
            Me._trcProcEnd = value
        End Set
    End Property

#End Region

#Region "Header Methods"

    ''' <summary>
    ''' Same token search as HeaderHasChunked.
    ''' </summary>
    <Obsolete("Veraltet wegen falscher Schreibweise!")>
    Public Function HaederHasChunked() As Boolean
        Dim tmp As String
        Dim splt() As String
        Try
            tmp = Me.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower
            splt = tmp.Split(CChar(","))
            For Each cur As String In splt
                If cur.Trim = "chunked" Then Return True
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitive search of the comma-separated Transfer-Encoding tokens, so "gzip, Chunked"
    ''' gives True. The result is False when no token matches, and also when the lookup throws.
    ''' </summary>
    Public Function HeaderHasChunked() As Boolean
        Dim tmp As String
        Dim splt() As String
        Try
            tmp = Me.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower
            splt = tmp.Split(CChar(","))
            For Each cur As String In splt
                If cur.Trim = "chunked" Then Return True
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Income Processing Methods"

    ''' <summary>
    ''' Copies the whole payload from offset 0 into File. It creates the directory if needed or
    ''' truncates an existing file when OverwriteExisting is set, and the stream position is restored afterwards. Fails while the
    ''' data is incomplete.
    ''' </summary>
    Public Function WriteToFile(ByVal File As FileInfo, ByVal PayloadOnly As Boolean, ByVal OverwriteExisting As Boolean) As Boolean
        Dim fs As FileStream = Nothing
        Dim orgPos As Long = -1
        Try
            WriteToFile = True
            Me._LastErr = Nothing
            'check payload state
            If Not Me._DataComplete Then Throw New ApplicationException("Data not complete")
            'Prepare destination file
            If Not File.Exists Then
                If Not File.Directory.Exists Then File.Directory.Create()
                fs = File.Create
            Else
                If Not OverwriteExisting Then Throw New ApplicationException("File """ & File.FullName & """ already exists")
                'open and truncate file
                fs = File.Open(FileMode.Truncate)
            End If
            'do blockcopy from raw to file
            Dim buffer(32767) As Byte
            Dim count As Integer = 0
            ' The caller's read position is saved before rewinding, and the Finally block restores
            ' it even when the copy fails part way.
            orgPos = Me._DtaStream.Position
            Me._DtaStream.Position = 0
            ' Copies in 32768-byte blocks, and the loop ends after the first read that returns
            ' less than a full block; a 70000-byte payload is read as 32768, 32768 and 4464 bytes.
            Do
                count = Me._DtaStream.Read(buffer, 0, buffer.Length)
                fs.Write(buffer, 0, count)
            Loop While count >= buffer.Length
        Catch ex As Exception
            WriteToFile = False
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.WriteToFile")
        Finally
            ' Each closing step has its own Try, so a failing Flush still lets Close and Dispose
            ' run and the file handle is released.
            If Not (fs Is Nothing) Then
                Try
                    fs.Flush()
                Catch ex As Exception

                End Try
                Try
                    fs.Close()
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
                fs = Nothing
            End If
            If orgPos > -1 Then
                Try
                    Me._DtaStream.Position = orgPos
                Catch ex As Exception

                End Try
            End If
        End Try

    End Function

    ''' <summary>
    ''' The FileInfo constructor rejects an empty or malformed path, and that exception is caught
    ''' here with its own error label.
    ''' </summary>
    Public Function WriteToFile(ByVal File As String, ByVal PayloadOnly As Boolean, ByVal OverwriteExisting As Boolean) As Boolean
        Try
            WriteToFile = True
            Me._LastErr = Nothing
            WriteToFile = Me.WriteToFile(New FileInfo(File), PayloadOnly, OverwriteExisting)
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.WriteToFile(2)")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the raw trace from offset 0 to File, with the same directory and overwrite rules as
    ''' WriteToFile. IgnoreComplete allows saving a message that is still being received. Without
    ''' raw tracing _RawStream is Nothing, so the rewind throws and the method returns False with
    ''' LastError set.
    ''' </summary>
    Public Function WriteRawDataToFile(ByVal File As FileInfo, ByVal OverwriteExisting As Boolean, ByVal IgnoreComplete As Boolean) As Boolean
        Dim fs As FileStream = Nothing
        Dim orgPos As Long = -1
        Try
            WriteRawDataToFile = True
            Me._LastErr = Nothing
            'check payload state
            If Not (Me._DataComplete Or IgnoreComplete) Then Throw New ApplicationException("Data not complete")
            'Prepare destination file
            If Not File.Exists Then
                If Not File.Directory.Exists Then File.Directory.Create()
                fs = File.Create
            Else
                If Not OverwriteExisting Then Throw New ApplicationException("File """ & File.FullName & """ already exists")
                'open and truncate file
                fs = File.Open(FileMode.Truncate)
            End If
            'do blockcopy from raw to file
            Dim buffer(32767) As Byte
            Dim count As Integer = 0
            orgPos = Me._DtaStream.Position
            Me._RawStream.Position = 0
            Do
                count = Me._RawStream.Read(buffer, 0, buffer.Length)
                fs.Write(buffer, 0, count)
            Loop While count >= buffer.Length
        Catch ex As Exception
            WriteRawDataToFile = False
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.WriteRawDataToFile")
        Finally
            If Not (fs Is Nothing) Then
                Try
                    fs.Flush()
                Catch ex As Exception

                End Try
                Try
                    fs.Close()
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
                fs = Nothing
            End If
            If orgPos > -1 Then
                Try
                    Me._DtaStream.Position = orgPos
                Catch ex As Exception

                End Try
            End If
        End Try

    End Function

    Public Function WriteRawDataToFile(ByVal File As String, ByVal OverwriteExisting As Boolean, ByVal IgnoreComplete As Boolean) As Boolean
        Try
            WriteRawDataToFile = True
            Me._LastErr = Nothing
            WriteRawDataToFile = Me.WriteRawDataToFile(New FileInfo(File), OverwriteExisting, IgnoreComplete)
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.WriteRawDataToFile(2)")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the message by replaying a raw capture through prctAddDataFromNet as if the bytes
    ''' came from the network. Headers are reseeded empty, both completion flags are cleared, and
    ''' the payload and raw streams are emptied first; with CtrlTraceRaw on, the replayed bytes are
    ''' traced again.
    ''' </summary>
    Public Function ReadFromRawDataFile(ByVal File As FileInfo) As Boolean
        Dim fs As FileStream = Nothing
        Dim orgPos As Long = -1
        Try
            ReadFromRawDataFile = True
            Me._LastErr = Nothing
            If Not File.Exists Then Throw New ApplicationException("File """ & File.FullName & """ not found")
            fs = File.Open(FileMode.Open)
            Dim buffer(32767) As Byte
            Dim count As Integer = 0

            'Remove alte header
            If Not (Me._HdrStream Is Nothing) Then
                Try
                    Me._HdrStream.Close()
                Catch ex As Exception

                End Try
                Try
                    Me._HdrStream.Dispose()
                Catch ex As Exception

                End Try
                ' A new buffer replaces the disposed one, so header parsing starts from an empty
                ' buffer; this step happens only when a header buffer already existed.
                Me._HdrStream = New MemoryStream
            End If
            ' Header values from the previous message would otherwise survive, since ParseHeader
            ' fills the same dictionary.
            Me.InitHeaders()
            Me._HeaderComplete = False
            Me._DataComplete = False

            'Remove empfangene daten
            If Not Me.ResetDataStream Then
                ReadFromRawDataFile = False
                Exit Function
            End If

            'Remove empfangene rohdaten
            If Not Me.ResetRawDataStream Then
                ReadFromRawDataFile = False
                Exit Function
            End If

            'arbeiten
            Dim tmp As Integer = 0
            ' Feeds the file in 32768-byte blocks and stops after the first short read; the
            ' SurPlus each call reports is written to tmp and not used here.
            Do
                count = fs.Read(buffer, 0, buffer.Length)
                Me.prctAddDataFromNet(buffer, count, tmp)
            Loop While count >= buffer.Length

        Catch ex As Exception
            ReadFromRawDataFile = False
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.ReadFromRawDataFile")
        Finally
            If Not (fs Is Nothing) Then
                Try
                    fs.Close()
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
                fs = Nothing
            End If
            If orgPos > -1 Then
                Try
                    Me._DtaStream.Position = orgPos
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Path wrapper; a path the FileInfo constructor rejects is caught here with its own error
    ''' label.
    ''' </summary>
    Public Function ReadFromRawDataFile(ByVal File As String) As Boolean
        Try
            ReadFromRawDataFile = True
            Me._LastErr = Nothing
            ReadFromRawDataFile = Me.ReadFromRawDataFile(New FileInfo(File))
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.ReadFromRawDataFile(2)")
            Return False
        End Try
    End Function

#End Region

#Region "Data/Payload Methods"

    ''' <summary>
    ''' Returns a copy of the whole payload. The Synchronized attribute locks the instance, and the
    ''' SyncLock on the stream also serializes with AddPayLoad, which locks only the stream. A
    ''' payload longer than Integer.MaxValue bytes returns False without setting LastError.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetPayLoad(ByRef Data() As Byte) As Boolean
        Try
            GetPayLoad = True
            Me._LastErr = Nothing
            If Not Me._DtaStream Is Nothing Then
                SyncLock Me._DtaStream
                    Dim orgPos As Long = Me._DtaStream.Position
                    Try
                        Dim length As Long = Me._DtaStream.Length
                        If length > Integer.MaxValue Then Return False
                        ' An empty payload gives ReDim Data(0 To -1), which is a valid empty
                        ' array, so an empty body returns True with zero bytes.
                        ReDim Data(0 To length - 1)
                        Me._DtaStream.Position = 0
                        Me._DtaStream.Read(Data, 0, Data.Length)
                    Catch ex As Exception
                        ' A read failure is recorded in LastError, the position is still restored,
                        ' and the method goes on to return True.
                        Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.GetPayLoad(1).[Read]")
                    End Try
                    Me._DtaStream.Position = orgPos
                End SyncLock
            Else
                Throw New ApplicationException("No valid data available")
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.GetPayLoad(1)")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads up to Count bytes from Start into the front of Data, growing Data only when it is
    ''' shorter than Count. ReadCount gets the number actually read: Start 100 and Count 50 on a
    ''' 120-byte payload give ReadCount 20. The current stream position is restored afterwards.
    ''' </summary>
    Public Function GetPayLoad(ByRef Data() As Byte, ByVal Start As Int64, ByVal Count As Int32, ByRef ReadCount As Int32) As Boolean
        Try
            GetPayLoad = True
            Me._LastErr = Nothing
            If Not Me._DtaStream Is Nothing Then
                SyncLock Me._DtaStream
                    Dim orgPos As Long = Me._DtaStream.Position
                    Try
                        If Data.Length < Count Then ReDim Data(0 To Count - 1)
                        Me._DtaStream.Position = Start
                        ReadCount = Me._DtaStream.Read(Data, 0, Count)
                    Catch ex As Exception
                        Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.GetPayLoad(2).[Read]")
                    End Try
                    Me._DtaStream.Position = orgPos
                End SyncLock
            Else
                Throw New ApplicationException("No valid data available")
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.GetPayLoad(2)")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes the full payload copy as ASCII, where bytes above 127 become "?". When GetPayLoad
    ''' fails, Data is left unchanged and GetPayLoad's LastError remains.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetPayloadAsAscii(ByRef Data As String) As Boolean
        Try
            GetPayloadAsAscii = True
            Me._LastErr = Nothing
            Dim buffer() As Byte = Nothing
            If Me.GetPayLoad(buffer) Then
                Data = Me._AscEnc.GetString(buffer)
            Else
                Return False
            End If


        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.GetPayloadAsAscii")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as GetPayloadAsAscii with UTF-8 decoding, where invalid byte sequences become
    ''' replacement characters.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetPayloadAsUTF8(ByRef Data As String) As Boolean
        Try
            GetPayloadAsUTF8 = True
            Me._LastErr = Nothing
            Dim buffer() As Byte = Nothing
            If Me.GetPayLoad(buffer) Then
                Data = Me._UtfEnc.GetString(buffer)
            Else
                Return False
            End If

        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.GetPayloadAsUTF8")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends Data at the end of the payload; with ResetPayload the payload and any spill file are
    ''' discarded first. The write goes straight to the stream, without the spill check of
    ''' AddToDataStream, and Content-Length is not updated.
    ''' </summary>
    Public Function AddPayLoad(ByVal Data() As Byte, ByVal ResetPayload As Boolean) As Boolean
        Try
            AddPayLoad = True
            Me._LastErr = Nothing
            If Not Me._DtaStream Is Nothing Then
                SyncLock Me._DtaStream
                    If ResetPayload Then
                        If Not Me.ResetDataStream Then Return False
                    End If

                    'schreiben
                    Try
                        Me._DtaStream.Position = Me._DtaStream.Length
                        Me._DtaStream.Write(Data, 0, Data.Count)
                    Catch ex As Exception
                        Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoad(1).[write]")
                    End Try
                End SyncLock
            Else
                Throw New ApplicationException("No valid data available")
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoad(1)")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes at the absolute position Start and overwrites bytes already there. Count is capped at
    ''' Data.Length, so Count 100 with a 40-byte array writes 40 bytes. A Start past the end of a
    ''' MemoryStream leaves a gap filled with zero bytes.
    ''' </summary>
    Public Function AddPayLoad(ByVal Data() As Byte, ByVal Start As Int64, ByVal Count As Int32, ByVal ResetPayload As Boolean) As Boolean
        Try
            AddPayLoad = True
            Me._LastErr = Nothing
            If Not Me._DtaStream Is Nothing Then
                SyncLock Me._DtaStream
                    If ResetPayload Then
                        If Not Me.ResetDataStream Then Return False
                    End If
                    If Data.Length < Count Then Count = Data.Length
                    'schreiben
                    Try
                        Me._DtaStream.Position = Start
                        Me._DtaStream.Write(Data, 0, Count)
                    Catch ex As Exception
                        Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoad(2).[write]")
                    End Try
                End SyncLock
            Else
                Throw New ApplicationException("No valid data available")
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoad(2)")
            Return False
        End Try
    End Function

    Public Function AddPayLoadAsAscii(ByVal Data As String, ByVal ResetPayLoad As Boolean) As Boolean
        Try
            AddPayLoadAsAscii = True
            Me._LastErr = Nothing

            ' ASCIIEncoding writes "?" for every character outside 0 to 127, so the stored bytes
            ' can differ from the input text.
            Dim buffer() As Byte = Me._AscEnc.GetBytes(Data)
            If Me.AddPayLoad(buffer, ResetPayLoad) Then
                ' Set only after a successful append, and it replaces any Content-Type given
                ' earlier.
                Me.ContentType = "Text/Plain; charset=ascii"
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoadAsAscii")
            Return False
        End Try
    End Function

    Public Function AddPayLoadAsUTF8(ByVal Data As String, ByVal ResetPayLoad As Boolean) As Boolean
        Try
            AddPayLoadAsUTF8 = True
            Me._LastErr = Nothing

            Dim utf8 As New UTF8Encoding
            Dim buffer() As Byte = utf8.GetBytes(Data)
            If Me.AddPayLoad(buffer, ResetPayLoad) Then
                ' Set only after a successful append, and it replaces any Content-Type given
                ' earlier.
                Me.ContentType = "Text/Plain; charset=utf-8"
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoadAsUTF8")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads from the raw trace at Start without disturbing its current position; a negative Length
    ''' means fill the whole of Buffer, which the caller must allocate. Without a raw stream it
    ''' reports 0 bytes read and returns True. posi is set back to -1 after the normal restore, so
    ''' the Finally block restores only when an exception skipped that step.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ctrlReadRawStream(ByRef Buffer() As Byte, ByVal Start As Long, ByVal Length As Integer, ByRef Read As Integer) As Boolean
        Dim posi As Long = -1
        Try
            ctrlReadRawStream = True
            If Me._RawStream Is Nothing Then
                Read = 0
                Return True
            End If

            SyncLock Me._RawStream
                posi = Me._RawStream.Position
                Me._RawStream.Position = Start
                If Length < 0 Then Length = Buffer.Length
                Read = Me._RawStream.Read(buffer:=Buffer, offset:=0, count:=Length)
                Me._RawStream.Position = posi
                posi = -1
            End SyncLock
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddPayLoadAsUTF8")
            Return False
        Finally
            If posi > -1 Then Me._RawStream.Position = posi
        End Try
    End Function

    ''' <summary>
    ''' Adds or removes the transfer-encoding token in the Connection header. Removing keeps the
    ''' other tokens joined with ", ": "keep-alive, Transfer-Encoding" becomes "keep-alive". Adding
    ''' appends only when the text is not already contained, and Trim drops the leading ", " left
    ''' when the header was empty, giving "Transfer-Encoding".
    ''' </summary>
    Public Function TranferEncodingToConnection(ByVal RemoveEntry As Boolean) As Boolean
        Dim Header As String
        Dim splt() As String
        Dim clean As String
        Try
            TranferEncodingToConnection = True
            Header = Me.HeaderValue(KsHttpHeaderFields.Connection)
            If RemoveEntry Then
                splt = Header.Split(CChar(","))
                For intRun As Integer = 0 To splt.Length - 1
                    If splt(intRun).Trim.ToLower = "transfer-encoding" Then
                        splt(intRun) = String.Empty
                    End If
                Next
                clean = String.Empty
                For intRun As Integer = 0 To splt.Length - 1
                    If Not String.IsNullOrEmpty(splt(intRun)) Then
                        clean &= String.Concat(splt(intRun), ", ")
                    End If
                Next
                clean = clean.Trim(", ".ToCharArray)
                Me.HeaderValue(KsHttpHeaderFields.Connection) = clean
            Else
                If Not (Header.ToLower.Contains("transfer-encoding")) Then Header &= ", Transfer-Encoding"
                Header = Header.Trim(", ".ToCharArray)
                Me.HeaderValue(KsHttpHeaderFields.Connection) = Header
            End If
        Catch ex As Exception
            Return (False)
        End Try
    End Function

#End Region

#Region "Access/Data Methods"

    ''' <summary>
    ''' Entry point for each block read from the connection. Order matters: the raw copy is taken
    ''' first so the trace holds the exact wire bytes, then header bytes are buffered until
    ''' ParseHeader sets _HeaderComplete, and after that chunked bodies go through _ChunkStream
    ''' while plain bodies are cut at Content-Length. SurPlus reports how many trailing bytes of
    ''' this block lie past the end of this message.
    ''' </summary>
    Protected Overridable Function prctAddDataFromNet(ByVal Data() As Byte, ByVal Count As Integer, ByRef SurPlus As Integer) As Boolean
        Dim contentLen As Long
        Try
            Me._LastErr = Nothing
            prctAddDataFromNet = True
            ' Stamps the first block only; the default DateTime has year 1, below the 2000 test.
            If Me._trcTrnsmStart.Year < 2000 Then Me._trcTrnsmStart = DateTime.UtcNow
            'Raw vor anderen Datenverarbeitungsmechanismen in RAW-Stream mitschreiben
            Me.AddToRawStream(Data, Count)

            'Header ausfiltern und verarbeiten
            If Not Me._HeaderComplete Then

                ' While the header is incomplete, the whole block goes to the header buffer and
                ' ParseHeader; no payload handling happens in this call.
                Me._HdrStream.Write(Data, 0, Count)
                Me.ParseHeader()
                Exit Function

            End If

            'Chunk-Men Behandlung
            If Me._CtrlIsChunked Then

                ' Appends after any partial chunk left from earlier blocks, so a chunk split
                ' across reads is decoded once its last bytes arrive.
                Me._ChunkStream.Position = Me._ChunkStream.Length
                Me._ChunkStream.Write(Data, 0, Count)
                Return Me.prctParseChunked(SurPlus)

            End If

            'Nun Payload beachten
            contentLen = Me.GetContentLen
            ' Example: 900 bytes stored, Content-Length 1000, and a 250-byte block give SurPlus
            ' 1150 - 1000 = 150, so only the first 100 bytes are stored and the message is
            ' complete. With Content-Length missing, contentLen is 0 and every body byte counts as
            ' SurPlus.
            If (Me._DtaStream.Length + Count) > contentLen Then
                SurPlus = CInt((Me._DtaStream.Length + Count) - contentLen)
                Count = Count - SurPlus
                If Not Me.AddToDataStream(Data, Count) Then Return False
                Me._DataComplete = True
                Return True
            Else
                If Me.AddToDataStream(Data, Count) Then
                    ' Complete when the stored length equals Content-Length, or for a HEAD method
                    ' once the header is done, since such a message gets no body.
                    Me._DataComplete = (Me._DtaStream.Length = contentLen) Or (Me._HeaderComplete And Me._Method = KsHttpMethods.Head)
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.prctAddDataFromNet")
            Return False
        Finally
            ' Runs on every exit path but stamps the end time only once, the first time the
            ' message is seen complete.
            If (Me._DataComplete = True) And (Me._trcTrnsmEnd.Year < 2000) Then Me._trcTrnsmEnd = DateTime.UtcNow
        End Try
    End Function

    ''' <summary>
    ''' Shared lookup into sMethodNames; a value outside the array gives "ERROR" instead of an
    ''' exception.
    ''' </summary>
    Public Shared Function GetMethodName(ByVal Method As KsHttpMethods) As String
        Try
            Return sMethodNames(Method)
        Catch ex As Exception
            Return "ERROR"
        End Try

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Reseeds the dictionary with an empty value for every known name. Dictionary.Add throws on a
    ''' repeated key, so a duplicate in sHdrNames would stop seeding part way and set LastError,
    ''' leaving later names missing.
    ''' </summary>
    Private Sub InitHeaders()
        Try
            Me._LastErr = Nothing
            Me._Headers.Clear()
            For Each cur As String In sHdrNames
                Me._Headers.Add(cur, "")
            Next
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.InitHeaders")
        End Try
    End Sub

    ''' <summary>
    ''' Parses the first line of a message. A line starting with HTTP in any case is a response
    ''' status line giving protocol, numeric code and reason text. Any other line is a request line
    ''' giving method, target and protocol; the target goes to ParseComplURI, whose result becomes
    ''' the return value.
    ''' </summary>
    Private Function HandleStatusLine(ByVal Line As String) As Boolean
        Dim splt() As String
        Dim cpos As Integer
        Dim Blanks As Char()
        Try
            HandleStatusLine = True
            Me._LastErr = Nothing
            Blanks = (" " & vbTab).ToCharArray
            ' Split keeps empty entries, so fields are taken to be one separator apart; "GET  /a
            ' HTTP/1.1" with two spaces would put an empty string in splt(1).
            splt = Line.Split(Blanks)
            If Line.ToUpper.StartsWith("HTTP") Then
                Me._IsRequest = False
                Me._ReceivedProtocol = splt(0)
                ' Integer.Parse throws on a non-numeric code, which the Catch turns into False
                ' with LastError set.
                Me._StatusCode = Integer.Parse(splt(1))
                ' The reason text starts one character after the first occurrence of the code
                ' text. In "HTTP/1.1 404 Not Found" the code is at index 9, so cpos is 13 and the
                ' message is "Not Found"; "HTTP/1.1 200" with nothing after the code gives an
                ' empty message.
                cpos = Line.IndexOf(splt(1)) + splt(1).Length + 1
                If Line.Length - 1 > cpos Then
                    Me._StatusMsg = Line.Substring(cpos).Trim(Blanks)
                Else
                    Me._StatusMsg = String.Empty
                End If
            Else
                Me._IsRequest = True
                splt(0) = splt(0).ToUpper.Trim(Blanks)
                Me._Method = KsHttpMethods.Unknown
                ' All entries after UNKNOWN are compared; a name not in the table stays Unknown.
                ' The index is stored as the enum value, so sMethodNames must follow the order of
                ' KsHttpMethods.
                For intRun As Integer = 1 To sMethodNames.Length - 1
                    If sMethodNames(intRun) = splt(0) Then
                        Me._Method = intRun
                        Exit For
                    End If
                Next
                ' A request line with fewer than three fields throws IndexOutOfRangeException
                ' here, which ends in False with LastError set.
                Me._ReceivedProtocol = splt(2).Trim(Blanks)
                HandleStatusLine = Me.ParseComplURI(splt(1))
                Exit Function
            End If

            Return True
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.HandleStatusLine")
            Return False
        End Try
    End Function

    Protected Function ParseComplURI(ByVal Data As String) As Boolean
        Try
            ParseComplURI = True
            Me._LastErr = Nothing
            Dim Blanks As Char() = (" " & vbTab).ToCharArray
            Me._complURI = Data.Trim(Blanks)
            Dim tmp As String = String.Empty
            Dim ipos As Integer = -1
            If Me._complURI.ToLower.StartsWith("http://") Then

                Me._UseSSL = False
                tmp = Me._complURI.Substring(7)
                ipos = tmp.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
                If ipos > -1 Then
                    Me._Server = tmp.Substring(0, ipos)
                    ' When the authority is followed directly by "?" or "#", a slash is inserted,
                    ' so the path in this branch begins with "/".
                    Me._URI = If(tmp(ipos) = "/"c, "", "/") & tmp.Substring(ipos)
                Else
                    Me._Server = tmp
                    Me._URI = "/"
                End If
                ipos = Me._Server.IndexOf(":")
                If ipos > -1 Then
                    ' A non-numeric port makes Integer.Parse throw, and the method returns False
                    ' with LastError set.
                    Me._ServerPort = Integer.Parse(Me._Server.Substring(ipos + 1))
                    Me._Server = Me._Server.Substring(0, ipos)
                Else
                    Me._ServerPort = 80
                End If

            ElseIf Me._complURI.ToLower.StartsWith("https://") Then
                Me._UseSSL = True
                tmp = Me._complURI.Substring(8)
                ipos = tmp.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
                If ipos > -1 Then
                    Me._Server = tmp.Substring(0, ipos)
                    Me._URI = If(tmp(ipos) = "/"c, "", "/") & tmp.Substring(ipos)
                Else
                    Me._Server = tmp
                    Me._URI = "/"
                End If
                ipos = Me._Server.IndexOf(":")
                If ipos > -1 Then
                    Me._ServerPort = Integer.Parse(Me._Server.Substring(ipos + 1))
                    Me._Server = Me._Server.Substring(0, ipos)
                Else
                    Me._ServerPort = 443
                End If
            Else
                Me._URI = Me._complURI
            End If

            'mögliche Endung "#" abschneiden, Anker innerhalb der Seite...
            ipos = Me._URI.IndexOf("#")
            ' The fragment is cut before the query split, so "/p?a=1#x" ends with path "/p" and
            ' query "a=1".
            If ipos > -1 Then Me._URI = Me._URI.Substring(0, ipos)

            'Parameteranhang
            ipos = Me._URI.IndexOf("?")
            If ipos > -1 Then
                Try
                    Me._UriParams = Me._URI.Substring(ipos + 1)
                Catch ex As Exception

                End Try
                Me._URI = Me._URI.Substring(0, ipos)
            Else
                Me._UriParams = String.Empty
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.ParseComplURI")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Missing, unparsable or negative Content-Length values give 0, because TryParse leaves l at 0
    ''' on failure; callers therefore cannot tell an absent header from an explicit zero.
    ''' </summary>
    Private Function GetContentLen() As Long
        Dim l As Long
        Dim content As String = Me.HeaderValue(KsHttpHeaderFields.ContentLength)
        l = 0

        Long.TryParse(content, l)
        If l < 0 Then l = 0
        Return l

    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Overridable Function AddToDataStream(ByVal Bff() As Byte, ByVal Count As Integer) As Boolean
        Return AddToDataStream(Bff, 0, Count)

    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Overridable Function AddToDataStream(ByVal Bff() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
        Dim already As Boolean
        Try
            AddToDataStream = True
            Me._LastErr = Nothing

            ' Chunked payload is dropped here when DontSaveData is set, while prctParseChunked
            ' still passes the chunk bytes to events and delegates.
            If (Me._dontSaveData = True) And (Me._CtrlIsChunked = True) Then Return True

            If TypeOf Me._DtaStream Is MemoryStream Then

                Me._DtaStream.Write(Bff, Offset, Count)
                ' The threshold is strictly greater than, so a stream of exactly _SwitchSize bytes
                ' stays in memory.
                If (Me._DtaStream.Length > Me._SwitchSize) And (Me._SwitchSize > 0) Then
                    'Datei anlegen, Daten vom Speicherstream umkopieren, Speicherstream ersetzen durch Filestream
                    If String.IsNullOrEmpty(Me._TmpFilePath) Then
                        Me._TmpFilePath = Path.GetTempPath
                        If Not (Me._TmpFilePath.EndsWith(Path.DirectorySeparatorChar)) Then Me._TmpFilePath &= Path.DirectorySeparatorChar
                    End If
                    already = False
                    Do
                        Me._TmpFile = New FileInfo(Me._TmpFilePath & Path.GetRandomFileName & ".BLOB")
                        already = Me._TmpFile.Exists
                    Loop While already = True
                    Dim fstr As FileStream = Me._TmpFile.Create()

                    ' The copy buffer holds the entire memory payload at once, so its size equals
                    ' the stream length at the time of the move.
                    Dim cpBuffer(0 To Me._DtaStream.Length - 1) As Byte
                    Me._DtaStream.Position = 0
                    Me._DtaStream.Read(cpBuffer, 0, cpBuffer.Length)
                    fstr.Write(cpBuffer, 0, cpBuffer.Length)
                    ' The memory stream is released only after its bytes are in the file, and
                    ' _TmpFile is kept so ResetDataStream and Dispose can delete the file.
                    Me._DtaStream.Close()
                    Me._DtaStream.Dispose()
                    Me._DtaStream = Nothing
                    Me._DtaStream = fstr

                End If
            Else
                'WriteFileStream
                Me._DtaStream.Write(Bff, Offset, Count)
                Me._DtaStream.Flush()
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddToDataStream")
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Overridable Function AddToRawStream(ByVal Bff() As Byte, ByVal Count As Integer) As Boolean
        Dim already As Boolean
        Try
            AddToRawStream = True
            Me._LastErr = Nothing

            If Not (Me._CtrlTraceRaw = True) Then Return True
            If (Me._dontSaveData = True) Then Return True

            ' Created on the first traced block, so CtrlRawLength and ctrlReadRawStream see
            ' Nothing until tracing has recorded something.
            If Me._RawStream Is Nothing Then Me._RawStream = New MemoryStream

            If TypeOf Me._RawStream Is MemoryStream Then

                Me._RawStream.Write(Bff, 0, Count)
                If (Me._RawStream.Length > Me._SwitchSize) And (Me._SwitchSize > 0) Then
                    'Datei anlegen, Daten vom Speicherstream umkopieren, Speicherstream ersetzen durch Filestream
                    If String.IsNullOrEmpty(Me._TmpFilePath) Then
                        Me._TmpFilePath = Path.GetTempPath
                        If Not (Me._TmpFilePath.EndsWith(Path.DirectorySeparatorChar)) Then Me._TmpFilePath &= Path.DirectorySeparatorChar
                    End If
                    already = False
                    Do
                        Me._TmpRawDataFile = New FileInfo(Me._TmpFilePath & Path.GetRandomFileName & ".BLOB")
                        already = Me._TmpRawDataFile.Exists
                    Loop While already = True
                    Dim fstr As FileStream = Me._TmpRawDataFile.Create()

                    Dim cpBuffer(0 To Me._RawStream.Length - 1) As Byte
                    Me._RawStream.Position = 0
                    Me._RawStream.Read(cpBuffer, 0, cpBuffer.Length)
                    fstr.Write(cpBuffer, 0, cpBuffer.Length)
                    Me._RawStream.Close()
                    Me._RawStream.Dispose()
                    Me._RawStream = Nothing
                    Me._RawStream = fstr

                End If
            Else
                'WriteFileStream
                Me._RawStream.Write(Bff, 0, Count)
                Me._RawStream.Flush()
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.AddToRawStream")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports up to three progress slots (keys 0 to 2) of a KsPROGR chunk extension to the
    ''' ChunkProgress event and the progress delegates. The 64-bit delegate is only reached inside
    ''' this block, so it runs only when the ChunkProgress event or the 32-bit delegate is also
    ''' enabled.
    ''' </summary>
    Private Sub RaiseChunkProgress(ByVal prgChnk As KsHttpPrgrChnk)
        If Me._FireChnkPrgrEvent Or (Not Me._DelegateProgress Is Nothing) Then
            Dim DoAbort As Boolean = False
            Dim args As KsHttpChnkPrgsEventArgs
            Dim slot As KsHttpChnkPrgr
            ' Keys 0 to 2 are passed to handlers as the slot number, and empty slots are skipped.
            For mappingkey As Integer = 0 To 2
                slot = prgChnk(mappingkey)
                If Not slot.IsEmpty Then
                    If Me._FireChnkPrgrEvent Then
                        args = New KsHttpChnkPrgsEventArgs(mappingkey, slot)
                        RaiseEvent ChunkProgress(Me, args)
                        Me._CtrlAbortReqst = Me._CtrlAbortReqst Or args.Abort
                    End If
                    If Not Me._DelegateProgress Is Nothing Then
                        ' DoAbort is shared by both delegates and across slots without being
                        ' reset, so once a delegate sets it, every later OR keeps the abort
                        ' request set.
                        Me._DelegateProgress(Me, mappingkey, slot.MinI32, slot.MaxI32, slot.ValI32, slot.Message, DoAbort)
                        Me._CtrlAbortReqst = Me._CtrlAbortReqst Or DoAbort
                    End If
                    If Not Me._DelegateProgress2 Is Nothing Then
                        Me._DelegateProgress2(Me, mappingkey, slot.MinI64, slot.MaxI64, slot.ValI64, slot.Message, DoAbort)
                        Me._CtrlAbortReqst = Me._CtrlAbortReqst Or DoAbort
                    End If
                End If
            Next
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Overridable Function prctParseChunked(ByRef SurPlus As Integer) As Boolean
        Try
            Me._LastErr = Nothing
            prctParseChunked = True

            SurPlus = 0
            Dim chnkBytes() As Byte = Nothing
            Dim chnkLen As Integer = -1
            Dim chnkStrng As String
            Dim chnkLine As Integer = -1
            Dim linStrng As String = String.Empty
            Dim hexStrng As String
            Dim semiColPos As Integer = -1
            Dim semiCol As String = String.Empty
            Dim prgChnk As KsHttpPrgrChnk = Nothing
            Dim crntChnk As KsHttpProcessMessage = Nothing

            'Alle kompletten Chunks aus dem Stream extrahieren
            Do

                'Kopiere die Daten aus dem Stream zum Anlysieren kopieren....
                chnkLen = -1
                ' The whole buffer is copied and decoded on every pass; string positions can be
                ' used as byte positions only because ASCII decoding gives one character per byte.
                chnkBytes = Me._ChunkStream.ToArray
                chnkStrng = Me._AscEnc.GetString(chnkBytes)
                ''Nach Chunklinie suchen, ist die Linie noch nicht komplett dann fertig = exit function
                chnkLine = chnkStrng.IndexOf(ControlChars.CrLf)
                ' Without a CRLF the size line is still partial; chnkLen stays -1, so the loop
                ' exits and waits for more bytes.
                If chnkLine > -1 Then

                    'Chunklinie herausschneiden, parsen, um hex-Gre und evtl. ; danach
                    linStrng = chnkStrng.Substring(0, chnkLine)
                    semiColPos = linStrng.IndexOf(";")
                    hexStrng = String.Empty
                    semiCol = String.Empty
                    If semiColPos > -1 Then
                        Try
                            ' Text after the first ";" is the chunk extension; it is empty when
                            ' the size line ends in ";".
                            semiCol = linStrng.Substring(semiColPos + 1)
                        Catch ex As Exception
                            semiCol = String.Empty
                        End Try

                        hexStrng = linStrng.Substring(0, semiColPos)
                    Else
                        hexStrng = linStrng
                    End If

                    'Chunklinie parsen
                    If Not Int32.TryParse(hexStrng, Globalization.NumberStyles.AllowHexSpecifier, _
                                          System.Globalization.CultureInfo.InvariantCulture, chnkLen) OrElse chnkLen < 0 Then Throw New ApplicationException("Can not parse chunk hexdata!")
                    'jetzt wissen wir welche länge die daten haben, wenn größer null, prüfen ob alle auszulesenden daten verfügbar sind
                    Dim startPos As Integer = linStrng.Length + 2 'Start der Datenbytes nach der headerline
                    ' Example: size line "1a" (26 bytes) puts the data at offset 4, after two
                    ' characters and CRLF, and the chunk is complete once the buffer holds 2 + 4 +
                    ' 26 = 32 bytes. The 4 counts the CRLF after the size line and the CRLF after
                    ' the data.
                    If chnkLen > 0 Then
                        If CLng(chnkBytes.Length) >= CLng(linStrng.Length) + 4 + CLng(chnkLen) Then

                            'chunk auslesen und in hauptstream schreiben
                            If Not AddToDataStream(chnkBytes, startPos, chnkLen) Then Return False

                            'handle Semicolon-Data
                            If Not String.IsNullOrEmpty(semiCol) Then

                                'incoming process-prgr- und -msg-chunks parsen und auswerten
                                If semiCol.StartsWith("KsPROGR=") Then
                                    ' A KsPROGR extension marks the chunk data either as a KsMSG
                                    ' process message, which is parsed from the chunk bytes and
                                    ' kept as ChunkMsg, or as progress values, which go to
                                    ' RaiseChunkProgress.
                                    prgChnk = New KsHttpPrgrChnk
                                    If prgChnk.FromData(semiCol) Then
                                        If prgChnk.DataType.Equals("KsMSG") Then
                                            crntChnk = New KsHttpProcessMessage
                                            If crntChnk.FromData(chnkBytes, startPos, chnkLen) Then
                                                Me._ChnkMsg = crntChnk
                                            Else
                                                Me._ChnkMsg = Nothing
                                            End If
                                        Else
                                            Me.RaiseChunkProgress(prgChnk)
                                        End If

                                    End If
                                End If

                            End If

                            ' The current-data event and delegate get each data chunk with a type
                            ' text: the DataType of a parsed KsPROGR extension, or otherwise the
                            ' raw extension text.
                            If Me._FireCrntChnkEvent Or (Not (Me._DelegateCurrent Is Nothing)) Then
                                Dim tp As String
                                ' Starts False for every chunk, so only this chunk's delegate call
                                ' decides what is ORed into the abort request.
                                Dim Abortrequest As Boolean
                                Dim lpChnk As New KsHttpPrgrChnk
                                tp = String.Empty
                                If lpChnk.FromData(semiCol) Then
                                    tp = lpChnk.DataType
                                Else
                                    tp = semiCol
                                End If

                                If Me._FireCrntChnkEvent Then
                                    Dim args As New KsHttpChnkCrntDataEventArgs(chnkBytes, startPos, chnkLen, tp)
                                    RaiseEvent ChunkDataCurrent(Me, args)
                                    Me._CtrlAbortReqst = Me._CtrlAbortReqst Or args.Abort
                                End If

                                If Not (Me._DelegateCurrent Is Nothing) Then
                                    Me._DelegateCurrent(Me, chnkBytes, startPos, chnkLen, tp, Abortrequest)
                                    Me._CtrlAbortReqst = Me._CtrlAbortReqst Or Abortrequest
                                End If
                            End If


                            'chunkline incl nachfolgendem CrLf aus Chunkstreaam entfernen
                            If startPos + chnkLen + 2 < chnkBytes.Length Then
                                'es sind noch mehr daten im stream
                                Me._ChunkStream.Dispose()
                                ' Bytes after the chunk's trailing CRLF become the new buffer;
                                ' chnkLen stays positive, so the loop parses them on the next
                                ' pass.
                                Me._ChunkStream = New MemoryStream
                                Me._ChunkStream.Write(chnkBytes, startPos + chnkLen + 2, chnkBytes.Length - (startPos + chnkLen + 2))
                            ElseIf startPos + chnkLen + 2 = chnkBytes.Length Then
                                'der stream ist leer
                                chnkBytes = Me._ChunkStream.ToArray
                                ' The chunk filled the buffer exactly; the buffer is emptied and
                                ' chnkLen is set to -1, so the loop ends and waits for more data.
                                Me._ChunkStream = New MemoryStream
                                chnkLen = -1
                            End If

                        Else
                            'not enought bytes yet
                            chnkLen = -1
                        End If
                    Else
                        'handle Semicolon-Data
                        If semiCol.StartsWith("KsPROGR=") Then

                            'incoming process-prgr- und -msg-chunks parsen und auswerten
                            ' A zero-size chunk with a KsPROGR extension carries only progress
                            ' and has no data block.
                            prgChnk = New KsHttpPrgrChnk
                            If prgChnk.FromData(semiCol) Then Me.RaiseChunkProgress(prgChnk)

                            ' Drop the size line and its CRLF (chnkLine + 2 bytes), and the empty
                            ' line that closes the zero-size chunk when it follows, and keep
                            ' the rest. When bytes remain, chnkLen is set to their count so
                            ' the loop parses them in the next pass.
                            If chnkStrng.Substring(chnkLine + 2).StartsWith(ControlChars.CrLf) Then chnkLine += 2
                            If (Me._ChunkStream.Length - (chnkLine + 2)) > 0 Then
                                Dim rest(0 To Me._ChunkStream.Length - (chnkLine + 2) - 1) As Byte
                                Dim red As Integer
                                Me._ChunkStream.Position = chnkLine + 2
                                red = Me._ChunkStream.Read(rest, 0, rest.Length)
                                Me._ChunkStream.Close()
                                Me._ChunkStream.Dispose()
                                Me._ChunkStream = New MemoryStream
                                Me._ChunkStream.Write(rest, 0, red)
                                chnkLen = red
                            Else
                                ' Nothing follows the progress chunk, so the buffer is emptied and
                                ' chnkLen stays 0, which ends the loop.
                                Me._ChunkStream.Close()
                                Me._ChunkStream.Dispose()
                                Me._ChunkStream = New MemoryStream
                                'end of all chunks, auf 0-Chunk prüfen, leerzeile folgt noch... CrLf\r\nCR LF
                            End If

                        Else
                            ' This is the terminating zero-size chunk without a KsPROGR extension. strg
                            ' taken from chnkLine begins with the CRLF after "0"; a second CRLF
                            ' (empty trailer) marks the body complete.
                            If chnkLen = 0 Then
                                'Last Chunk recognized, end of chunks and remaining up to max - 0-chunk spaces is left..
                                'hier prüfen ob chunklinie komplett, oder höchstens noch 4 zeichen fehlen, ansonst exakt verarbeiten
                                'satz1: \r\n---\r\n, satz2: \r\n---\r\nX|X\r\n (satz1 + mehr)
                                '1.Got data until End
                                '2.Got some data plus new message
                                Dim strg As String = Me._AscEnc.GetString(chnkBytes)
                                If strg = ControlChars.CrLf & ControlChars.CrLf Then

                                    SurPlus = 0
                                    Me._DataComplete = True
                                Else
                                    ' Keeps the text from the CRLF that ends the "0" size line, so
                                    ' a complete terminator reads as two CRLFs at its start.
                                    strg = strg.Substring(chnkLine)
                                    If strg.StartsWith(ControlChars.CrLf & ControlChars.CrLf) Then
                                        Me._DataComplete = True
                                    Else
                                        'zuviel empfangen..., surplus errechnen
                                    End If
                                    ' SurPlus counts what follows the two CRLFs. For
                                    ' "0\r\n\r\nHTTP/1.1 200", the text after the size line is 16
                                    ' characters, giving SurPlus 12, the start of the next
                                    ' message.
                                    SurPlus = strg.Length - 4
                                    ' A buffer that stops before the second CRLF, such as "0\r\n",
                                    ' gives 2 - 4 = -2, which is clamped to 0 while the message
                                    ' stays incomplete.
                                    If SurPlus < 0 Then SurPlus = 0
                                End If
                            End If
                        End If
                    End If
                End If

            Loop While chnkLen > 0


        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.prctParseChunked")
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function ResetDataStream() As Boolean
        Try
            ResetDataStream = True
            Me._LastErr = Nothing

            If Not Me._DtaStream Is Nothing Then

                With Me._DtaStream
                    Try
                        If .CanWrite Then .Flush()
                    Catch ex As Exception

                    End Try
                    Try
                        .Close()
                    Catch ex As Exception

                    End Try
                    Try
                        .Dispose()
                    Catch ex As Exception

                    End Try
                End With
                Me._DtaStream = Nothing
                Me._DtaStream = New MemoryStream
                If Not (Me._TmpFile Is Nothing) Then
                    Try
                        ' Refresh makes Exists reflect the disk now rather than the state FileInfo
                        ' cached when it was created.
                        Me._TmpFile.Refresh()
                        If Me._TmpFile.Exists Then Me._TmpFile.Delete()
                    Catch ex As Exception

                    End Try
                    Me._TmpFile = Nothing
                End If
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.ResetDataStream")
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function ResetRawDataStream() As Boolean
        Try
            ResetRawDataStream = True
            Me._LastErr = Nothing

            If Not Me._RawStream Is Nothing Then

                With Me._RawStream
                    Try
                        If .CanWrite Then .Flush()
                    Catch ex As Exception

                    End Try
                    Try
                        .Close()
                    Catch ex As Exception

                    End Try
                    Try
                        .Dispose()
                    Catch ex As Exception

                    End Try
                End With
                If Not Me._TmpRawDataFile Is Nothing Then
                    Try
                        Me._TmpRawDataFile.Refresh()
                        If Me._TmpRawDataFile.Exists Then Me._TmpRawDataFile.Delete()
                    Catch ex As Exception

                    End Try
                    Me._TmpRawDataFile = Nothing
                End If
                Me._RawStream = Nothing
                ' An empty memory stream replaces the closed one, so tracing restarts at offset 0
                ' and spills again only after passing the threshold.
                Me._RawStream = New MemoryStream
            End If
        Catch ex As Exception
            Me._LastErr = New KsDataClassError(ex, "KsHttpMessageBase.ResetRawDataStream")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The first keep-alive or close token decides: "close, keep-alive" gives False. With neither
    ''' token, including an empty header, the result is True; a failing lookup gives False.
    ''' </summary>
    Protected Function ConnectionKeepAlive() As Boolean
        Try
            ConnectionKeepAlive = True
            Dim dta As String = Me.HeaderValue(KsHttpHeaderFields.Connection).ToLower
            Dim splt() As String = dta.Split(CChar(","))

            For Each cur As String In splt
                If cur.Trim = "keep-alive" Then
                    Return True
                ElseIf cur.Trim = "close" Then
                    Return False
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike ConnectionKeepAlive, this gives True only when an explicit keep-alive token is
    ''' present, so an empty header gives False.
    ''' </summary>
    Protected Function HeaderContainsKeepAlive() As Boolean
        Try
            HeaderContainsKeepAlive = False
            Dim dta As String = Me.HeaderValue(KsHttpHeaderFields.Connection).ToLower
            Dim splt() As String = dta.Split(","c)
            For Each cur As String In splt
                If cur.Trim = "keep-alive" Then Return True
            Next

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a Keep-Alive token to Connection only when the Keep-Alive header has a value and
    ''' Connection lacks the token. Trim drops the leading ", " when Connection was empty, leaving
    ''' "Keep-Alive".
    ''' </summary>
    Protected Function SetConnectHeaderKeepAlive() As Boolean
        Try
            SetConnectHeaderKeepAlive = True

            If Not String.IsNullOrEmpty(Me.HeaderValue(KsHttpHeaderFields.KeepAlive)) Then
                If Not Me.HeaderContainsKeepAlive Then
                    Dim dta As String = Me.HeaderValue(KsHttpHeaderFields.Connection)
                    dta &= ", Keep-Alive"
                    dta = dta.Trim(", ".ToCharArray)
                    Me.HeaderValue(KsHttpHeaderFields.Connection) = dta
                End If
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds Connection without keep-alive tokens, putting " ," in front of each kept piece and
    ''' trimming the outer commas and spaces: "close, keep-alive" becomes " ,close" and then
    ''' "close".
    ''' </summary>
    Protected Function RemoveKeepAliveFromConnection() As Boolean
        Try
            RemoveKeepAliveFromConnection = True

            Dim src As String = Me.HeaderValue(KsHttpHeaderFields.Connection)
            Dim splt() As String = src.Split(","c)
            Dim neu As String = String.Empty
            For Each cur As String In splt
                If Not (cur.ToLower.Trim.Equals("keep-alive")) Then
                    neu &= " ," & cur
                End If
            Next
            neu = neu.Trim(", ".ToCharArray)
            Me.HeaderValue(KsHttpHeaderFields.Connection) = neu

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Set at the end of Dispose(Boolean) and read by IsDisposed; a second Dispose call skips the
    ''' cleanup.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls
    Private _Disposing As Boolean

    ''' <summary>
    ''' Closes the header, payload and raw streams and deletes both spill files. Each step is
    ''' wrapped separately, so one failing close does not stop the rest. _Disposing is set before
    ''' the guard and stays True afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Me._Disposing = True
        If Not Me.disposedValue Then
            If disposing Then
            End If

            'Streams auffrumen
            If Not Me._HdrStream Is Nothing Then
                Try
                    Me._HdrStream.Close()
                Catch ex As Exception

                End Try
                Try
                    Me._HdrStream.Dispose()
                Catch ex As Exception

                End Try
                Me._HdrStream = Nothing
            End If

            If Not Me._DtaStream Is Nothing Then
                Try
                    If Me._DtaStream.CanWrite Then Me._DtaStream.Flush()
                Catch ex As Exception

                End Try
                Try
                    Me._DtaStream.Close()
                Catch ex As Exception

                End Try
                Try
                    Me._DtaStream.Dispose()
                Catch ex As Exception

                End Try
                Me._DtaStream = Nothing
            End If

            If Not (Me._RawStream Is Nothing) Then
                Try
                    If Me._RawStream.CanWrite Then Me._RawStream.Flush()
                Catch ex As Exception

                End Try
                Try
                    Me._RawStream.Close()
                Catch ex As Exception

                End Try
                Try
                    Me._RawStream.Dispose()
                Catch ex As Exception

                End Try
                Me._RawStream = Nothing
            End If

            ' Each spill file is deleted after its stream is closed, because the delete targets
            ' the same file that stream had open.
            Try
                If Not (Me._TmpFile Is Nothing) Then
                    Me._TmpFile.Refresh()
                    If Me._TmpFile.Exists Then Me._TmpFile.Delete()
                    Me._TmpFile = Nothing
                End If
            Catch ex As Exception

            End Try

            Try
                If Not (Me._TmpRawDataFile Is Nothing) Then
                    Me._TmpRawDataFile.Refresh()
                    If Me._TmpRawDataFile.Exists Then Me._TmpRawDataFile.Delete()
                    Me._TmpRawDataFile = Nothing
                End If
            Catch ex As Exception

            End Try

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' GC.SuppressFinalize tells the runtime not to run a finalizer for this instance once
        ' cleanup has happened.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property

    Public ReadOnly Property IsDisposing As Boolean
        Get
            Return Me._Disposing
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
