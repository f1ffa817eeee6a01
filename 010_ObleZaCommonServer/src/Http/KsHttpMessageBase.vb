' Holds an HTTP-style message: a fixed table of known header names with a parallel value array,
' plus a body kept in a MemoryStream or, once it grows large, in a temporary blob file owned by
' the instance. Incoming bytes arrive either all at once through FromTransportData or block by
' block as Base64 strings through AddReceivedData. AddReceivedData detects the line-ending style
' once, finds the header end with GetHdrEnd and passes the header text to the subclass's
' ParseHeader. It then collects the body by Content-Length, or decodes chunked transfer encoding
' with GetNextChunk. Header access goes through the HeaderValue indexers, where indices below 100
' address standard names and 100 and up the X- names. Chunk extensions can carry messages and
' progress values, which surface as ChunkMsg, events and delegates, and Dispose closes the
' external file and deletes the blob file.
Imports ObleZa.Common.Http
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports ObleZa.Helpers

Namespace Http
    ''' <summary>
    ''' Concrete subclasses supply ParseHeader, which turns header text into header values, and
    ''' ToTransportData for the outgoing bytes. The blob file is deleted only in Dispose, so an
    ''' instance that used a blob leaves its temporary file behind unless Dispose runs.
    ''' </summary>
    <Serializable()> Public MustInherit Class KsHttpMessageBase : Implements System.IDisposable
        ''' <summary>
        ''' Code page for _Enc, which decodes header bytes before ParseHeader, and for the
        ''' ContentISO8859_1 getter and setter.
        ''' </summary>
        Private Const CODEPAGE As Integer = 1252
        ''' <summary>
        ''' A new GUID string is generated for every instance at construction.
        ''' </summary>
        Protected _ClsID As String = System.Guid.NewGuid.ToString
        ''' <summary>
        ''' An entry's position here is its header index, shared with HdrVal. GetHeaderName and the
        ''' enum indexer use the KsHttpHeaderFields value directly as that position, so inserting or
        ''' reordering a name shifts every later mapping. The 48 names take indices 0 to 47, for
        ''' example Connection at 1, Transfer-Encoding at 5, Content-Length at 40 and Content-Type
        ''' at 44.
        ''' </summary>
        Private HdrNms() As String = {"Cache-Control", "Connection", "Date", _
                                      "Pragma", "Trailer", "Transfer-Encoding", _
                                      "Upgrade", "Via", "Warning", _
                                       _
                                      "Accept", "Accept-Charset", "Accept-Encoding", _
                                      "Accept-Language", "Authorization", "Expect", _
                                      "From", "Host", "If-Match", _
                                      "If-Modified-Since", "If-None-Match", "If-Range", _
                                      "If-Unmodified-Since", "Max-Forwards", "Proxy-Authorization", _
                                      "Range", "Referer", "TE", _
                                      "User-Agent", _
                                       _
                                      "Accept-Ranges", "Age", "ETag", _
                                      "Location", "Proxy-Authenticate", "Retry-After", _
                                      "Server", "Vary", "WWW-Authenticate", _
                                       _
                                       _
                                      "Allow", "Content-Encoding", "Content-Language", _
                                      "Content-Length", "Content-Location", "Content-MD5", _
                                      "Content-Range", "Content-Type", "Expires", _
                                      "Last-Modified", _
                                       _
                                      "Keep-Alive"}
        ''' <summary>
        ''' One value slot per HdrNms entry: an upper bound of 47 gives 48 slots. Values are stored
        ''' trimmed, and Nothing means the header is not set.
        ''' </summary>
        Private HdrVal(47) As String
        ''' <summary>
        ''' Ten extension header names, addressed by header index 100 plus their position here, so
        ''' X-APIV is 100 and X-TmxSessID is 109. TmxHdrVal holds their values at the same
        ''' positions.
        ''' </summary>
        Private TmxHdrNms() As String = {"X-APIV", "X-TmxTpID", "X-TmxTpNr", _
                                         "X-TmxTxID", "X-TmxTimBID", "X-TmxCtrlResp", _
                                         "X-TmxCtrlFctn", "X-TmxUser", _
                                         "X-TmxClient", "X-TmxSessID"}
        Private TmxHdrVal(9) As String
        ''' <summary>
        ''' Exposed through AdditionalHeaderFields only. Nothing in this class adds to it, and
        ''' SetHeaderLine rejects unknown names rather than storing them here.
        ''' </summary>
        Private AddHeaders As New System.Collections.Specialized.NameValueCollection
        'Content 
        Protected _ContentData As New MemoryStream
        Private _TotalBuffer As String = String.Empty
        ''' <summary>
        ''' Raw received bytes for AddReceivedData: the whole header plus, for a non-chunked
        ''' message, the body received so far. It is created on demand and set to Nothing once the
        ''' body has been copied out, so a later call starts a fresh buffer.
        ''' </summary>
        Private _TmpStm As MemoryStream
        ''' <summary>
        ''' Chunked body bytes not yet parsed. AddReceivedData appends to it, and GetNextChunk
        ''' receives it ByRef and replaces it with a new stream holding only the bytes after the
        ''' chunks it consumed.
        ''' </summary>
        Private _ChnkStrm As MemoryStream
        ''' <summary>
        ''' Progress of AddReceivedData. The header search runs while it is NoData or Receiving and
        ''' body collection runs while it is ReadyHeader; once it is Ready or Exception, neither
        ''' step runs.
        ''' </summary>
        Private _RecState As KsMsgReceiveState
        ''' <summary>
        ''' Index where the header's terminating blank line begins, as returned by GetHdrEnd; this
        ''' equals the header length. The body starts at _HdrPos plus the separator length, which is
        ''' 4 for CR LF and 2 otherwise.
        ''' </summary>
        Private _HdrPos As Integer
        ''' <summary>
        ''' Offset of the body in _TmpStm, set once the header parses. For chunked messages the
        ''' bytes from here on are moved into _ChnkStrm.
        ''' </summary>
        Private _LstChunkPos As Long = 0
        'Meta Data
        Protected _RemoteEP As String = String.Empty
        Private _InternalID As String = String.Empty
        ''' <summary>
        ''' Decoder for the header bytes passed to ParseHeader in both receive paths.
        ''' </summary>
        Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(CODEPAGE)
        ''' <summary>
        ''' Set after the first AddReceivedData call scans its block for CR and LF. The line-ending
        ''' style is therefore decided from the first block only and reused for all later blocks.
        ''' </summary>
        Private _LfCodingChecked As Boolean = False
        ''' <summary>
        ''' Line-ending flags read by GetHdrEnd. When both are False the header must end in CR LF CR
        ''' LF; otherwise it must end in two CRs or two LFs.
        ''' </summary>
        Protected _IsOnlyCR As Boolean = False
        Protected _IsOnlyLF As Boolean = False
        'Große Daten
        Protected _FileBytes() As Byte
        ''' <summary>
        ''' Optional external file opened by OpenExtFile; while it is open, InternalContentBase64
        ''' reads from it instead of _ContentData. It is excluded from serialization and released by
        ''' CloseExtFile.
        ''' </summary>
        <NonSerialized()> Protected _FleStrmData As FileStream
        ''' <summary>
        ''' Path that OpenExtFile opens or creates; set by the WriteData overload that takes a file
        ''' name, or by OpenExtFile(FileName).
        ''' </summary>
        Protected _FileName As String = String.Empty
        ''' <summary>
        ''' Body size in bytes above which content moves from memory into the blob file when
        ''' _BlobAutoUseReceive is set. The default is 1024 * 1024 * 10 = 10,485,760 bytes, and
        ''' BlobSwitchLevel keeps it at 1024 or more.
        ''' </summary>
        Protected _ExtSwtchLevel As Integer = 1024 * 1024 * 10
        ''' <summary>
        ''' Once True, body writes and reads go to the blob file. BlobDataWrite,
        ''' BlobCreateFromSource and TargetCreateFromBlob set it, and nothing in this class resets
        ''' it.
        ''' </summary>
        Protected _BlobIsUsed As Boolean = False
        Protected _BlobDir As String = Path.GetTempPath() & "\KsInetBlobs\"
        ''' <summary>
        ''' Each instance draws its own random file name under the temp folder at construction. The
        ''' file itself appears only on the first blob write or copy.
        ''' </summary>
        Protected _BlobFile As String = _BlobDir & Path.GetRandomFileName & ".BLOB"
        ''' <summary>
        ''' Enables the move from memory to the blob file when received or written content grows
        ''' past _ExtSwtchLevel.
        ''' </summary>
        Protected _BlobAutoUseReceive As Boolean = False
        ''' <summary>
        ''' Write cursor in the blob file. BlobDataWrite advances it through its ByRef FilePos
        ''' parameter, so consecutive writes append.
        ''' </summary>
        Private _BlobFilePos As Long = 0
        'Progress Chunks
        Protected _dontSaveData As Boolean = False
        ''' <summary>
        ''' When set, progress values in chunk extensions raise ChunkProgress; _DelegateProgress is
        ''' called independently of this flag whenever it is assigned.
        ''' </summary>
        Protected _FireChnkPrgrEvent As Boolean = False
        ''' <summary>
        ''' When set, each chunk with data raises ChunkDataCurrent with its bytes; _DelegateCurrent
        ''' receives the same data whenever it is assigned.
        ''' </summary>
        Protected _FireCrntChnkEvent As Boolean = False
        ''' <summary>
        ''' Result of the last chunk whose extension starts with KsMSG. It is Nothing when no such
        ''' chunk arrived or when the latest one failed to parse.
        ''' </summary>
        Private _ChnkMsg As KsHttpChnkMsg = Nothing
        ''' <summary>
        ''' Set through DelegateCurrentData and DelegateProgressData. GetNextChunk calls these
        ''' directly while parsing, so they run inside AddReceivedData before it returns.
        ''' </summary>
        Protected _DelegateCurrent As KsHttpCrntDataHandler
        Protected _DelegateProgress As KsHttpCrntPrgrHandler
        'KeepAlive
        Private _KeepAliveMaxRequests As Integer = 0
        ''' <summary>
        ''' Both keep-alive values store negative input as 0; this class keeps them only and writes
        ''' neither into a header.
        ''' </summary>
        Private _KeepAliveTimeOut As Integer = 0
        'Eventhübe
        Public Event ChunkProgress As KsHttpChnkPrgsEventHandler
        ''' <summary>
        ''' Raised from GetNextChunk, so handlers run inside AddReceivedData before it returns.
        ''' </summary>
        Public Event ChunkDataCurrent As KsHttpChnkCnrtDataEventHandler


        'Base Constructors
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Goes through the InternalID setter, so Nothing becomes an empty string.
        ''' </summary>
        Public Sub New(ByVal InternID As String)
            InternalID = InternID
        End Sub
        ''' <summary>
        ''' With False, InternalID stays empty, as with the parameterless constructor.
        ''' </summary>
        Public Sub New(ByVal GenInternID As Boolean)
            If GenInternID Then
                InternalID = System.Guid.NewGuid.ToString
            End If
        End Sub

        ''' <summary>
        ''' Receives the header text decoded with _Enc, from the start of the message up to the
        ''' terminating blank line but not including it. Returning False sets the receive state to
        ''' Exception in AddReceivedData and makes FromTransportData return False.
        ''' </summary>
        Protected MustOverride Function ParseHeader(ByVal Data As String) As Boolean
        ''' <summary>
        ''' Builds the outgoing byte form of the message; left entirely to subclasses.
        ''' </summary>
        Public MustOverride Function ToTransportData() As Byte()

        ''' <summary>
        ''' Case-insensitive linear search that maps standard names to 0 to 47, extension names to
        ''' 100 to 109 and unknown names to -1. Example: " content-type " is trimmed and lower-cased
        ''' and matches Content-Type at 44.
        ''' </summary>
        Protected Function GetIndexOfHeader(ByVal Header As String) As Integer
            'Gibt den Index des Headers zurück.
            Try
                Dim tmpIndex As Integer = -1
                Dim tmpRet As Integer = -1
                Dim I As Integer
                'Format Konvertieren
                Header = Header.Trim.ToLower
                'HTTP Header Prüfen
                For I = 0 To HdrNms.GetUpperBound(0)
                    If HdrNms(I).ToLower.Equals(Header.ToLower) Then
                        tmpIndex = I
                        Exit For
                    End If
                Next
                ' Consulted only when no standard name matched. The offset of 100 keeps extension
                ' indices apart from standard ones, and HeaderValue relies on it to pick the
                ' array.
                If tmpIndex < 0 Then
                    'Bei kleiner 0 Prüfe KS/TMX Header
                    For I = 100 To 100 + TmxHdrVal.GetUpperBound(0)
                        If TmxHdrNms(I - 100).ToLower.Equals(Header.ToLower) Then
                            tmpIndex = I
                            Exit For
                        End If
                    Next
                End If
                tmpRet = tmpIndex
                Return tmpRet
            Catch ex As Exception
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Parses one raw line of the form "Name: value" and stores the trimmed value under the
        ''' name's index. Returns False for blank lines and for names in neither table; such lines
        ''' are dropped, not kept in AddHeaders.
        ''' </summary>
        Protected Function SetHeaderLine(ByVal HeaderLine As String) As Boolean
            Try
                'Prüfen ob die Zeile leer ist.
                If String.Concat(String.Empty, HeaderLine).Trim.Length < 1 Then Return False
                ' Only the first colon splits, so "Host: a:8080" stores "a:8080" under Host. A
                ' line without a colon is taken whole as the name and stores an empty value.
                Dim Pos As Integer = HeaderLine.IndexOf(":")
                Dim Values(1) As String
                If Pos < 0 Then
                    Values(1) = String.Empty
                    Values(0) = HeaderLine
                Else
                    Values(0) = HeaderLine.Substring(0, Pos)
                    Try
                        Values(1) = HeaderLine.Substring(Pos + 1)
                    Catch ex As Exception
                        Values(1) = String.Empty
                    End Try
                End If
                'Index des Headers bestimmen.
                Dim hIndex As Integer = Me.GetIndexOfHeader(Values(0).Trim)
                If hIndex < 0 Then Return False
                Me.HeaderValue(hIndex) = Values(1).Trim
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Enum overload; the enum value is used unchanged as the index.
        ''' </summary>
        Protected Function GetHeaderLine(ByVal Header As KsHttpHeaderFields, ByVal ReturnEmpty As Boolean) As String
            Return GetHeaderLine(CInt(Header), ReturnEmpty)
        End Function
        ''' <summary>
        ''' Returns "Name: value", or "Name:" when the value is empty and ReturnEmpty is set, and an
        ''' empty string otherwise. Indices of 100 and up lie outside HdrNms, so for an extension
        ''' header with a value the name lookup throws and the result is an empty string.
        ''' </summary>
        Protected Function GetHeaderLine(ByVal Index As Integer, ByVal ReturnEmpty As Boolean) As String
            Try
                If Me.HeaderValue(Index).Trim.Length > 0 Then
                    Return String.Concat(HdrNms(Index), ": ", Me.HeaderValue(Index))
                Else
                    If ReturnEmpty Then
                        Return String.Concat(HdrNms(Index), ":")
                    Else
                        Return String.Empty
                    End If
                End If
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
        ''' <summary>
        ''' Returns an empty string for values outside 0 to 47, which includes the extension
        ''' indices.
        ''' </summary>
        Public Function GetHeaderName(ByVal Header As KsHttpHeaderFields) As String
            Try
                Return HdrNms(CInt(Header))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' An index below 100 addresses HdrVal; 100 and up addresses TmxHdrVal at Index - 100.
        ''' Reads and writes are trimmed, and Nothing reads as empty. An index outside both arrays
        ''' reads as empty, and a write to it is silently dropped.
        ''' </summary>
        Protected Overridable Default Property HeaderValue(ByVal Index As Integer) As String
            Get
                Try
                    If Index < 100 Then
                        Return String.Concat("", HdrVal(Index)).Trim
                    Else
                        Return String.Concat("", TmxHdrVal(Index - 100)).Trim
                    End If
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    If Index < 100 Then
                        HdrVal(Index) = String.Concat("", value).Trim
                    Else
                        TmxHdrVal(Index - 100) = String.Concat("", value).Trim
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property
        ''' <summary>
        ''' Same mapping as the integer indexer, with the enum value cast to its index.
        ''' </summary>
        Protected Default Property HeaderValue(ByVal Header As KsHttpHeaderFields) As String
            Get
                Try
                    Dim tmpIdx As Integer = CInt(Header)
                    If tmpIdx < 100 Then
                        Return String.Concat("", HdrVal(tmpIdx)).Trim
                    Else
                        Return String.Concat("", TmxHdrVal(tmpIdx - 100)).Trim
                    End If
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    Dim tmpIdx As Integer = CInt(Header)
                    If tmpIdx < 100 Then
                        HdrVal(tmpIdx) = String.Concat("", value).Trim
                    Else
                        TmxHdrVal(tmpIdx - 100) = String.Concat("", value).Trim
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property


        Protected ReadOnly Property AdditionalHeaderFields() As System.Collections.Specialized.NameValueCollection
            Get
                Return AddHeaders
            End Get
        End Property
        ''' <summary>
        ''' Returns the whole body as one Base64 string. It reads from the open external file when
        ''' there is one and from _ContentData otherwise. The chosen stream is rewound to 0 first
        ''' and is left at its end afterwards.
        ''' </summary>
        Public ReadOnly Property InternalContentBase64() As String
            Get
                Try
                    Dim SB As New StringBuilder
                    ' The buffer holds 131070 bytes, a multiple of 3 (3 × 43690). Each full block
                    ' therefore encodes without Base64 padding, and the appended pieces form one
                    ' valid Base64 string.
                    Dim FileByte(((1024 * 128) - 1) - 2) As Byte
                    Dim Lesezahl As Integer
                    'Wenn wir in einer Extern Operation sind internen Stream zurücksetzen.
                    If Me._FleStrmData Is Nothing Then
                        Me._ContentData.Position = 0
                    Else
                        Me._FleStrmData.Position = 0
                    End If

                    ' Reading stops after the first block that comes back shorter than the buffer.
                    ' When the body length is an exact multiple of the buffer, one further read
                    ' returns 0 and appends an empty string.
                    Do
                        If Me._FleStrmData Is Nothing Then
                            Lesezahl = Me._ContentData.Read(FileByte, 0, FileByte.Length)
                        Else
                            Lesezahl = Me._FleStrmData.Read(FileByte, 0, FileByte.Length)
                        End If
                        SB.Append(Convert.ToBase64String(FileByte, 0, Lesezahl))
                    Loop While Lesezahl >= FileByte.Length
                    Return SB.ToString
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Nothing is stored as an empty string.
        ''' </summary>
        Public Property InternalID() As String
            Get
                Return _InternalID
            End Get
            Set(ByVal value As String)
                _InternalID = String.Empty & value
            End Set
        End Property
        Public Property [Date]() As DateTime
            Get
                Return New DateTime
            End Get
            Set(ByVal value As DateTime)

            End Set
        End Property
        ''' <summary>
        ''' True unless Connection is exactly "close", ignoring case. Any other value counts as
        ''' keep-alive, including an empty one or a list that contains close.
        ''' </summary>
        Public Property KeepAlive() As Boolean
            Get
                'Mit dem bestimmen der Connection char: close wird der KeepAlive entschieden
                Return Not HasConnCloseHeader()
            End Get
            Set(ByVal value As Boolean)
                ' True clears the whole Connection header, removing any other tokens it held;
                ' False replaces it with "close".
                If value Then
                    Me.HeaderValue(KsHttpHeaderFields.GenConnection) = ""
                Else
                    Me.HeaderValue(KsHttpHeaderFields.GenConnection) = "close"
                End If
            End Set
        End Property
        Public Property KeepAliveMaxRequests() As Integer
            Get
                Return _KeepAliveMaxRequests
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _KeepAliveMaxRequests = value
            End Set
        End Property
        Public Property KeepAliveTimeout() As Integer
            Get
                Return _KeepAliveTimeOut
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _KeepAliveTimeOut = value
            End Set
        End Property
        Public Property ContentEncoding() As String
            Get
                Return Me.HeaderValue(KsHttpHeaderFields.EntContentEncoding)
            End Get
            Set(ByVal value As String)
                Me.HeaderValue(KsHttpHeaderFields.EntContentEncoding) = String.Concat("", value).Trim
            End Set
        End Property
        Public Property ContentType() As String
            Get
                Return Me.HeaderValue(KsHttpHeaderFields.EntContentType)
            End Get
            Set(ByVal value As String)
                Me.HeaderValue(KsHttpHeaderFields.EntContentType) = String.Concat("", value).Trim
            End Set
        End Property
        ''' <summary>
        ''' Parses Content-Length as Integer. A missing or non-numeric value, or one above
        ''' Integer.MaxValue, reads as 0; a negative assignment is stored as "0".
        ''' </summary>
        Public Property ContentLength() As Integer
            Get
                Try
                    Dim tmpCount As String = Me.HeaderValue(KsHttpHeaderFields.EntContentLength)
                    Return Integer.Parse(Me.HeaderValue(KsHttpHeaderFields.EntContentLength))
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then
                    Me.HeaderValue(KsHttpHeaderFields.EntContentLength) = "0"
                Else
                    Me.HeaderValue(KsHttpHeaderFields.EntContentLength) = value.ToString
                End If
            End Set
        End Property
        Public Property ContentLength64() As Long
            Get
                Try
                    Return Long.Parse(Me.HeaderValue(KsHttpHeaderFields.EntContentLength))
                Catch ex As Exception
                    Me.ContentLength = 0
                End Try
            End Get
            Set(ByVal value As Long)
                If value < 0 Then
                    Me.HeaderValue(KsHttpHeaderFields.EntContentLength) = "0"
                Else
                    Me.HeaderValue(KsHttpHeaderFields.EntContentLength) = value.ToString
                End If
            End Set
        End Property
        ''' <summary>
        ''' Get copies only the in-memory stream with ToArray, so blob content is not part of the
        ''' result. Set replaces the stream and updates Content-Length.
        ''' </summary>
        Public Property ContentBinary() As Byte()
            Get
                Try
                    Return _ContentData.ToArray
                Catch ex As Exception
                    Return New Byte() {}
                End Try

            End Get
            Set(ByVal value As Byte())
                Try
                    ' Nothing throws on Length and lands in the Catch, which leaves an empty body
                    ' and Content-Length "0". A MemoryStream built over an array cannot grow
                    ' beyond it.
                    If value.Length > 0 Then
                        _ContentData = New MemoryStream(value)
                        Me.ContentLength64 = value.Length
                    Else
                        _ContentData = New MemoryStream
                        Me.ContentLength64 = 0
                    End If
                Catch ex As Exception
                    _ContentData = New MemoryStream
                    Me.HeaderValue(KsHttpHeaderFields.EntContentLength) = String.Empty
                    Me.ContentLength64 = 0
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Decodes the in-memory body as UTF-8; blob content is not included because ContentBinary
        ''' reads only _ContentData.
        ''' </summary>
        Public Property ContentUTF8() As String
            Get
                Try
                    Return New System.Text.UTF8Encoding().GetString(Me.ContentBinary)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                ' This local encoding hides the _Enc field inside the setter. Content-Length comes
                ' from the byte count, not the character count: "ä" encodes to 2 bytes and gives
                ' Content-Length 2. Content-Type is set to the UTF-8 text type even for an empty
                ' string.
                Dim _Enc As Encoding = System.Text.Encoding.UTF8
                Dim tmpLength As Integer = _Enc.GetByteCount(String.Concat("", value))
                If tmpLength >= 0 Then
                    Me._ContentData = New System.IO.MemoryStream(_Enc.GetBytes(String.Concat(String.Empty, value)))
                    Me.HeaderValue(KsHttpHeaderFields.EntContentType) = "Text/Plain; charset=utf-8"
                    Me.ContentLength64 = tmpLength
                Else
                    Me._ContentData = New System.IO.MemoryStream
                    Me.HeaderValue(KsHttpHeaderFields.EntContentType) = String.Empty
                    Me.ContentLength64 = 0
                End If
            End Set
        End Property
        ''' <summary>
        ''' The getter and setter both use the CODEPAGE encoding.
        ''' </summary>
        Public Property ContentISO8859_1() As String
            Get
                Try
                    Return Encoding.GetEncoding(CODEPAGE).GetString(Me.ContentBinary)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                Dim _Enc As Encoding = Encoding.GetEncoding(CODEPAGE)
                Dim tmpLength As Integer = _Enc.GetByteCount(String.Concat("", value))
                ' Unlike ContentUTF8, an empty or Nothing value clears Content-Type and sets
                ' Content-Length to 0 instead of setting a text type.
                If tmpLength > 0 Then
                    Me._ContentData = New System.IO.MemoryStream(_Enc.GetBytes(String.Concat(String.Empty, value)))
                    Me.HeaderValue(KsHttpHeaderFields.EntContentType) = "Text/Plain; charset=iso-8859-1"
                    Me.ContentLength64 = tmpLength
                Else
                    Me._ContentData = New System.IO.MemoryStream
                    Me.HeaderValue(KsHttpHeaderFields.EntContentType) = String.Empty
                    Me.ContentLength64 = 0
                End If
            End Set
        End Property
        Public Property RemoteEP() As String
            Get
                Return _RemoteEP
            End Get
            Set(ByVal value As String)
                _RemoteEP = (String.Empty & value).Trim
            End Set
        End Property
        Public Property BlobSwitchLevel() As Integer
            Get
                Return _ExtSwtchLevel
            End Get
            Set(ByVal value As Integer)
                ' Values below 1024 are raised to 1024.
                If value < 1024 Then
                    _ExtSwtchLevel = 1024
                Else
                    _ExtSwtchLevel = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' When set, AddReceivedData still parses the header and chunks and fires events and
        ''' delegates, but stores no body in memory or blob. For non-chunked bodies the length check
        ''' that sets Ready is then skipped, so the state stays ReadyHeader.
        ''' </summary>
        Public Property DontSaveData() As Boolean
            Get
                Return _dontSaveData
            End Get
            Set(ByVal value As Boolean)
                _dontSaveData = value
            End Set
        End Property
        Public Property FireChunkPrgrEvents() As Boolean
            Get
                Return _FireChnkPrgrEvent
            End Get
            Set(ByVal value As Boolean)
                _FireChnkPrgrEvent = value
            End Set
        End Property
        Public Property FireCrntChunkEvents() As Boolean
            Get
                Return _FireCrntChnkEvent
            End Get
            Set(ByVal value As Boolean)
                _FireCrntChnkEvent = value
            End Set
        End Property
        Public WriteOnly Property DelegateCurrentData() As KsHttpCrntDataHandler
            Set(ByVal value As KsHttpCrntDataHandler)
                _DelegateCurrent = value
            End Set
        End Property
        Public WriteOnly Property DelegateProgressData() As KsHttpCrntPrgrHandler
            Set(ByVal value As KsHttpCrntPrgrHandler)
                _DelegateProgress = value
            End Set
        End Property
        ''' <summary>
        ''' True after a KsMSG chunk parsed successfully; a later KsMSG chunk that fails to parse
        ''' clears it again.
        ''' </summary>
        Public ReadOnly Property HasChnkMsg() As Boolean
            Get
                Return Not _ChnkMsg Is Nothing
            End Get
        End Property
        Public ReadOnly Property ChunkMsg() As KsHttpChnkMsg
            Get
                Return _ChnkMsg
            End Get
        End Property
        ''' <summary>
        ''' Feeds one received block, given as Base64, into the receive state machine and returns
        ''' the resulting state. Call it with consecutive blocks until it returns Ready or
        ''' Exception. The header is parsed once, on the call that completes it; later calls only
        ''' collect the body. Any exception, such as Base64 text that FromBase64String rejects, sets
        ''' and returns Exception.
        ''' </summary>
        Public Function AddReceivedData(ByVal Data As String) As KsMsgReceiveState
            Try
                'Neue Daten empfangen.
                If _TmpStm Is Nothing Then _TmpStm = New IO.MemoryStream
                'Umwandlung in das Binäre Format.
                Dim Daten() As Byte = Convert.FromBase64String(Data)
                ' Before the header is parsed, Transfer-Encoding is still empty, so the first
                ' blocks go to _TmpStm unless a blob is already in use. After a chunked header,
                ' new blocks go only to _ChnkStrm; after a move to the blob, they bypass _TmpStm.
                If Not Me._BlobIsUsed And Not Me.HeaderValue(KsHttpHeaderFields.GenTransferEncoding).ToLower.StartsWith("chunked") Then
                    'Daten übernehmen
                    _TmpStm.Write(Daten, 0, Daten.Length)
                End If
                'Den Data Strom nur füllen, wenn die Daten gechunked sind.
                If Me.HeaderValue(KsHttpHeaderFields.GenTransferEncoding).ToLower.StartsWith("chunked") Then
                    If _ChnkStrm Is Nothing Then _ChnkStrm = New IO.MemoryStream
                    _ChnkStrm.Write(Daten, 0, Daten.Length)
                End If
                Dim tmpASCII As Boolean = New ASCIIEncoding().GetString(Daten).Trim.StartsWith("HTTP/")
                'Trennmarkierung im Header.
                'Standard ist 4 Zeichen big anpassung wegen spezial fälle:Nur LF oder CR
                Dim tmpHdrSaperatorLen As Integer = 4
                'Position des CR und LF bestimmen.
                Dim tmpCRpos As Integer = -1
                Dim tmpLFpos As Integer = -1
                'Prüfen ob es einen Header gibt
                If Not _LfCodingChecked Then
                    'Suche Position des Senders der ja die Art der Übertragung hinten anstellt.
                    tmpCRpos = Array.FindIndex(Daten, AddressOf ByteIsCR)
                    ' The style is decided from the first block alone. CR and LF both present
                    ' means CR LF with a 4-byte header separator; only LF or only CR means a
                    ' 2-byte separator; a block with neither falls back to the CR LF length.
                    tmpLFpos = Array.FindIndex(Daten, AddressOf ByteIsLF)
                    If tmpLFpos > -1 And tmpCRpos > -1 Then
                        _IsOnlyCR = False
                        _IsOnlyLF = False
                        tmpHdrSaperatorLen = 4
                    ElseIf tmpLFpos > -1 And tmpCRpos < 0 Then
                        _IsOnlyCR = False
                        _IsOnlyLF = True
                        tmpHdrSaperatorLen = 2
                    ElseIf tmpLFpos < 0 And tmpCRpos > -1 Then
                        _IsOnlyCR = True
                        _IsOnlyLF = False
                        tmpHdrSaperatorLen = 2
                    Else
                        _IsOnlyCR = False
                        _IsOnlyLF = False
                        tmpHdrSaperatorLen = 4
                    End If
                    _LfCodingChecked = True
                Else
                    ' Later blocks reuse the stored flags; the separator length is recomputed here
                    ' because it is a local.
                    If _IsOnlyCR Or _IsOnlyLF Then
                        tmpHdrSaperatorLen = 2
                    Else
                        tmpHdrSaperatorLen = 4
                    End If
                End If
                'Übernahme der Daten Prüfen und nach dem Daten ende testen.
                If _RecState = KsMsgReceiveState.NoData Or _RecState = KsMsgReceiveState.Receiving Then
                    'Kopfhöhe bestimmen.
                    _HdrPos = GetHdrEnd(_TmpStm.ToArray, _IsOnlyCR, _IsOnlyLF)
                    'Prüfen ob Das Headerende errreicht ist.
                    If _HdrPos > 0 Then
                        ' Reached once GetHdrEnd, which rescans all of _TmpStm on every call,
                        ' finds the terminator, so a terminator split across two blocks is still
                        ' found. A result of 0 or -1 leaves the state unchanged.
                        _RecState = KsMsgReceiveState.ReadyHeader
                        'Den Header Parsen
                        _TmpStm.Position = 0
                        ' The header is bytes 0 to _HdrPos - 1. The position is moved back to the
                        ' end afterwards so that the next call's Write appends.
                        Dim HdrBuffer(_HdrPos - 1) As Byte
                        _TmpStm.Read(HdrBuffer, 0, HdrBuffer.Length)
                        _TmpStm.Position = _TmpStm.Length
                        Dim TmpHdr As String = System.Text.Encoding.ASCII.GetString(HdrBuffer)
                        ' A False result from ParseHeader ends reception with Exception, and the
                        ' header is not parsed again.
                        If Not ParseHeader(_Enc.GetString(HdrBuffer)) Then
                            _RecState = KsMsgReceiveState.Exception
                        Else
                            _RecState = KsMsgReceiveState.ReadyHeader
                            'Startpunkt für alle nachfolgende Chunking informationen.
                            _LstChunkPos = _HdrPos + tmpHdrSaperatorLen
                            'Prüfen ob es einen Chunk gibt.
                            If Me.HeaderValue(KsHttpHeaderFields.GenTransferEncoding).ToLower.StartsWith("chunked") Then
                                ' For a chunked body, the bytes already in _TmpStm after header
                                ' and separator are the start of the chunk data. Example: a
                                ' 300-byte first block with _HdrPos 120 and CR LF endings copies
                                ' bytes 124 to 299, which is 176 bytes.
                                _TmpStm.Position = _LstChunkPos
                                If _ChnkStrm Is Nothing Then _ChnkStrm = New IO.MemoryStream
                                ' The buffer is sized to the whole stream, but only tmpLen bytes
                                ' are written: the part from the body start to the end.
                                Dim tmpChnk(_TmpStm.Length - 1) As Byte
                                Dim tmpLen As Int32
                                tmpLen = _TmpStm.Read(tmpChnk, 0, tmpChnk.Length)
                                _ChnkStrm.Write(tmpChnk, 0, tmpLen)
                            End If
                        End If
                    End If
                End If
                'Prüfen ob Das Parsing des Headers Die Größe der empfangenen Daten bestimmt. 
                If _RecState = KsMsgReceiveState.ReadyHeader Then
                    'Prüfen ob es eine Chunked Daten übertragung gibt.
                    If Me.HeaderValue(KsHttpHeaderFields.GenTransferEncoding).ToLower.StartsWith("chunked") Then
                        'Das entstehen der gechunkten Daten Prüfen.
                        Dim lastChnkLng As Boolean = False
                        ' Pulls every complete chunk currently buffered. The loop ends when
                        ' GetNextChunk returns nothing, reports the terminating zero-size chunk,
                        ' or says no bytes remain after the chunk it consumed.
                        Dim lastChnkStr As String = String.Empty
                        Dim tmpHasNextData As Boolean
                        Do
                            ' _ChnkStrm is passed ByRef, so the field itself is replaced by the
                            ' trimmed stream that GetNextChunk builds.
                            lastChnkStr = Me.GetNextChunk(_ChnkStrm, lastChnkLng, tmpHasNextData)
                            If Not String.IsNullOrEmpty(lastChnkStr) Then
                                ' GetNextChunk returns chunk data as Base64, so it is decoded back
                                ' to bytes here.
                                Dim chnkBytes() As Byte = Convert.FromBase64String(lastChnkStr)
                                If Not _dontSaveData Then
                                    'Blob schreiben oder in den internen Daten Stream. 
                                    If _BlobIsUsed Then
                                        If Not Me.BlobDataWrite(chnkBytes, _BlobFilePos) Then
                                            Return KsMsgReceiveState.Exception
                                        End If
                                        'Blob handling
                                    Else
                                        ' When the in-memory body passes _ExtSwtchLevel with
                                        ' auto-switching on, the whole body so far is copied into
                                        ' the blob at _BlobFilePos. That write sets _BlobIsUsed,
                                        ' so later chunks take the blob branch, while _ContentData
                                        ' keeps its copy. With the default level, the chunk that
                                        ' takes the body above 10,485,760 bytes triggers the copy.
                                        _ContentData.Write(chnkBytes, 0, chnkBytes.Length)
                                        'Sonderfall wir switchen von Internen Data Speicher in Blob
                                        If _ContentData.Length > _ExtSwtchLevel And _BlobAutoUseReceive Then
                                            'Blob nun holen.
                                            If Not Me.BlobDataWrite(_ContentData.ToArray, Me._BlobFilePos) Then
                                                Return KsMsgReceiveState.Exception
                                            End If
                                        End If
                                        'Internal data handling
                                    End If
                                End If
                            End If
                        Loop While lastChnkStr <> String.Empty And lastChnkLng = False And tmpHasNextData
                        ' Only the zero-size final chunk without an extension completes a chunked
                        ' message. Until then the state stays ReadyHeader, and later calls keep
                        ' parsing.
                        If lastChnkLng Then
                            _RecState = KsMsgReceiveState.Ready
                        End If
                    Else
                        'Normale Buffer Daten größe Prüfung.
                        If Not _dontSaveData Then
                            ' Blob case: the whole decoded block is appended to the blob, and
                            ' completion is judged by comparing the blob file size with
                            ' Content-Length.
                            If Me._BlobIsUsed Then
                                'Blob Handling
                                Dim tmpLen As Long = GetBlobSize()
                                'Schreiben
                                If Not Me.BlobDataWrite(Daten, Me._BlobFilePos) Then
                                    Return KsMsgReceiveState.Exception
                                End If
                                tmpLen = GetBlobSize()
                                ' Example: with Content-Length 5,000,000, a blob of 4,999,000
                                ' bytes keeps ReadyHeader; the block that brings it to 5,000,000
                                ' or more sets Ready.
                                If tmpLen >= Me.ContentLength64 Then
                                    _RecState = KsMsgReceiveState.Ready
                                End If
                            Else
                                'Internal data handling 
                                'Steuer string bereit.
                                If _TmpStm.Length >= _HdrPos + tmpHdrSaperatorLen + ContentLength Then
                                    ' Reached when _TmpStm holds the header, the separator and
                                    ' Content-Length body bytes. Example: _HdrPos 100, CR LF
                                    ' endings and Content-Length 50 need at least 154 bytes.
                                    _RecState = KsMsgReceiveState.Ready
                                    'Kopieren der Daten.
                                    If ContentLength > 0 Then
                                        'Kopieren der Daten Ohne Vorpuffer Delegation.
                                        Dim DataBuffer(131071) As Byte
                                        ' The body is copied in 128 KiB blocks from the end of the
                                        ' separator to the end of _TmpStm into a fresh
                                        ' _ContentData, replacing anything written there before.
                                        ' Buffered bytes beyond Content-Length are copied as well.
                                        Dim blocklen As Integer = _TmpStm.Length - (_HdrPos + tmpHdrSaperatorLen)
                                        Dim lesezahl As Integer
                                        Dim summ As Integer = 0
                                        _ContentData = New IO.MemoryStream
                                        _TmpStm.Position = _HdrPos + tmpHdrSaperatorLen
                                        Do
                                            lesezahl = _TmpStm.Read(DataBuffer, 0, DataBuffer.Length)
                                            _ContentData.Write(DataBuffer, 0, lesezahl)
                                            summ += lesezahl
                                        Loop While lesezahl >= DataBuffer.Length
                                        ' The receive buffer is released once the body is out.
                                        ' With Content-Length 0 it is kept, and _ContentData stays
                                        ' as it was.
                                        _TmpStm.Close()
                                        _TmpStm.Dispose()
                                        _TmpStm = Nothing
                                    End If
                                Else
                                    'Beginn Internal Data to Blob Switch
                                    If _TmpStm.Length > _ExtSwtchLevel And _BlobAutoUseReceive Then
                                        'Daten von Intern in Blob verfrachten. 
                                        'Bei 0 kann der Switch nicht durchgeführt werden.
                                        If Me.ContentLength64 > 0 Then
                                            ' Moves an incomplete non-chunked body to the blob
                                            ' once _TmpStm passes the switch level and
                                            ' Content-Length is above 0; the body received so far
                                            ' is written in 128 KiB blocks. BlobDataWrite sets
                                            ' _BlobIsUsed, so later blocks skip _TmpStm and take
                                            ' the blob branch above.
                                            Dim DataBuffer(131071) As Byte
                                            Dim blocklen As Integer = _TmpStm.Length - (_HdrPos + tmpHdrSaperatorLen)
                                            Dim lesezahl As Integer
                                            Dim summ As Integer = 0
                                            _TmpStm.Position = _HdrPos + tmpHdrSaperatorLen
                                            Do
                                                lesezahl = _TmpStm.Read(DataBuffer, 0, DataBuffer.Length)
                                                ' Each block writes only the bytes actually read and
                                                ' advances _BlobFilePos.
                                                If Not Me.BlobDataWrite(DataBuffer, Me._BlobFilePos, lesezahl) Then
                                                    Return KsMsgReceiveState.Exception
                                                End If
                                                summ += lesezahl
                                            Loop While lesezahl >= DataBuffer.Length
                                        End If
                                    End If
                                    'End Internal to Blob Switch
                                End If
                            End If
                        End If
                    End If
                End If
                Return Me._RecState
            Catch ex As Exception
                Dim exMsg As String = ex.Message
                _RecState = KsMsgReceiveState.Exception
                Return Me._RecState
            End Try
        End Function
        Public ReadOnly Property RecState() As KsMsgReceiveState
            Get
                Return _RecState
            End Get
        End Property
        ''' <summary>
        ''' Wraps the bytes in a MemoryStream; Nothing makes the constructor throw, and the result
        ''' is then False.
        ''' </summary>
        Public Function FromTransportData(ByVal Data() As Byte) As Boolean
            Try
                Return FromTransportData(New MemoryStream(Data))
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Parses a complete message held in one buffer: it detects line endings, then locates and
        ''' parses the header, then takes the body. Unlike AddReceivedData, it does not decode
        ''' chunked encoding and leaves RecState unchanged.
        ''' </summary>
        Public Function FromTransportData(ByVal MSdata As MemoryStream) As Boolean
            Try
                ' The function name holds True, so a path that reaches the end succeeds; the early
                ' Returns give False.
                FromTransportData = True
                'Speicher dem index
                Dim tmpIdxOfDataBeg As Integer = -1
                Dim bytData() As Byte = MSdata.ToArray
                Dim sb As New System.Text.StringBuilder
                'Abstimmung LF/CR
                'Trennmarkierung im Header.
                'Standard ist 4 Zeichen big anpassung wegen spezial fälle:Nur LF oder CR
                Dim tmpHdrSaperatorLen As Integer = 4
                'Position des CR und LF bestimmen.
                Dim tmpCRpos As Integer = Array.FindIndex(bytData, AddressOf ByteIsCR)
                Dim tmpLFpos As Integer = Array.FindIndex(bytData, AddressOf ByteIsLF)
                ' Only the first CR and the first LF are compared. A CR directly followed by LF
                ' means CR LF with a 4-byte separator. If both occur but not next to each other,
                ' LF-only mode with a 2-byte separator is used, and _IsOnlyCR keeps its earlier
                ' value.
                If tmpLFpos > -1 And tmpCRpos > -1 Then
                    If tmpCRpos + 1 = tmpLFpos Then
                        _IsOnlyCR = False
                        _IsOnlyLF = False
                        tmpHdrSaperatorLen = 4
                    Else
                        _IsOnlyLF = True
                        tmpHdrSaperatorLen = 2
                    End If
                ElseIf tmpLFpos > -1 And tmpCRpos < 0 Then
                    _IsOnlyCR = False
                    _IsOnlyLF = True
                    tmpHdrSaperatorLen = 2
                ElseIf tmpLFpos < 0 And tmpCRpos > -1 Then
                    _IsOnlyCR = True
                    _IsOnlyLF = False
                    tmpHdrSaperatorLen = 2
                Else
                    ' With neither byte present, both flags keep their earlier values.
                    tmpHdrSaperatorLen = 4
                End If
                'Kopfhöhe bestimmen.
                tmpIdxOfDataBeg = GetHdrEnd(bytData, _IsOnlyCR, _IsOnlyLF)
                If tmpIdxOfDataBeg < 0 Then Return False
                'Einfacher test ob eine komplette Nachricht vorliegt.
                If tmpIdxOfDataBeg < 10 Then
                    ' A header end before index 10 counts as an incomplete message. A request line
                    ' such as "GET / HTTP/1.1" alone is 14 bytes long.
                    Return False
                End If
                'Index übernehmen.
                _HdrPos = tmpIdxOfDataBeg
                'Header übernehmen
                If Not Me.ParseHeader(_Enc.GetString(bytData, 0, _HdrPos)) Then
                    ' The header text is bytes 0 to _HdrPos - 1, decoded with _Enc.
                    Return False
                End If
                'Daten übernehmen
                If Me.ContentLength > 0 Then
                    'Navigation auf die Startposition
                    Dim tmpStream(MSdata.Length - (_HdrPos + tmpHdrSaperatorLen) - 1) As Byte
                    ' The body is taken only when Content-Length parses to more than 0, and then
                    ' it is everything after header and separator, not limited to Content-Length.
                    ' Example: a 120-byte buffer with _HdrPos 80 and CR LF endings gives a 36-byte
                    ' body.
                    MSdata.Position = _HdrPos + tmpHdrSaperatorLen
                    MSdata.Read(tmpStream, 0, tmpStream.Length)
                    _ContentData = New System.IO.MemoryStream(tmpStream)
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Exact, case-insensitive comparison with "close"; a list such as "close, Upgrade" does
        ''' not count.
        ''' </summary>
        Public Function HasConnCloseHeader() As Boolean
            Try
                Return (Me.HeaderValue(KsHttpHeaderFields.GenConnection).ToLower = "close")
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Splits Connection at commas and compares each trimmed, lower-cased token with
        ''' "keep-alive", so "Upgrade, Keep-Alive" returns True.
        ''' </summary>
        Public Function HaederContainsHasKeepAlive() As Boolean
            Try
                Dim Ret As Boolean = False
                Dim tmpStr As String = Me.HeaderValue(KsHttpHeaderFields.GenConnection).ToLower
                Dim tmpstrArray() As String = tmpStr.Split(",")
                For Each [cstr] As String In tmpstrArray
                    If [cstr].Trim = "keep-alive" Then
                        Ret = True
                        Exit For
                    End If
                Next
                Return Ret
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Rebuilds Connection without any keep-alive token, in any case, and returns True unless
        ''' an exception occurs. Example: "keep-alive, Upgrade" becomes "Upgrade", and "keep-alive"
        ''' alone leaves the header empty.
        ''' </summary>
        Public Function RemoveKeepAliveFromConnection() As Boolean
            Try
                Dim Ret As Boolean = True
                Dim tmpAry() As String = Me.HeaderValue(KsHttpHeaderFields.GenConnection).Split(",")
                Dim tmpSL As String = String.Empty
                For Each [cStr] As String In tmpAry
                    If Not [cStr].ToLower.Trim.Equals("keep-alive") Then
                        tmpSL = tmpSL & " ," & [cStr]
                    End If
                Next
                ' Each kept token was prefixed with " ,". Trimming commas and spaces from both
                ' ends removes that leading separator, so " , Upgrade" becomes "Upgrade".
                tmpSL = tmpSL.Trim(", ".ToCharArray)
                Me.HeaderValue(KsHttpHeaderFields.GenConnection) = tmpSL
                Return Ret
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Appends Length bytes of Buffer, starting at Offset, to the body: into the blob when one
        ''' is in use, into memory otherwise. Returns False on any failure.
        ''' </summary>
        Public Overridable Function WriteData(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Boolean
            Try
                If _BlobIsUsed Then
                    ' Skip(Offset).ToArray copies the tail of the buffer so that the blob write
                    ' can start at index 0 of the copy.
                    Return Me.BlobDataWrite(Buffer.Skip(Offset).ToArray, _BlobFilePos, Length)
                Else
                    ' When the in-memory body passes _ExtSwtchLevel with auto-switching on, the
                    ' whole body is copied to the blob at _BlobFilePos and _BlobIsUsed turns True,
                    ' so later calls append to the blob. The result of that copy becomes the
                    ' return value.
                    _ContentData.Write(Buffer, Offset, Length)
                    'Sonderfall wir switchen von Internen Data Speicher in Blob
                    If _ContentData.Length > _ExtSwtchLevel And _BlobAutoUseReceive Then
                        'Blob nun holen.
                        Return Me.BlobDataWrite(_ContentData.ToArray, _BlobFilePos)
                    End If
                End If
                Return True
            Catch ex As Exception
                Return False
            Finally
                'Nichts zur Zeit.
            End Try
        End Function
        ''' <summary>
        ''' Only records the target name for OpenExtFile, using a new temp file name when FileName
        ''' is empty. The data itself goes through the plain WriteData overload into memory or blob,
        ''' not into that file.
        ''' </summary>
        Public Overridable Function WriteData(ByVal FileName As String, ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Boolean
            Try
                'Prüfe ob ein FileName Concern entstanden ist.
                If String.IsNullOrEmpty(FileName) Then
                    ' Path.GetTempFileName also creates an empty file at that path.
                    _FileName = Path.GetTempFileName
                Else
                    _FileName = FileName.Trim
                End If

                Return WriteData(Buffer, Offset, Length)
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' -1 when no external file is open; setting the value then has no effect.
        ''' </summary>
        Public Property PositionExtern() As Long
            Get
                If Me._FleStrmData Is Nothing Then
                    Return -1
                Else
                    Return Me._FleStrmData.Position
                End If
            End Get
            Set(ByVal value As Long)
                If Not Me._FleStrmData Is Nothing Then
                    Me._FleStrmData.Position = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Reads from the start of the body on every call: from offset 0 of the blob, or from
        ''' _ContentData after rewinding it to 0. Returns the number of bytes read, 0 for an empty
        ''' body, or -1 on failure; the Start overload reads later parts.
        ''' </summary>
        Public Overridable Function ReadData(ByRef Buffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Integer
            'Extern Daten öffnen.
            Try
                'Fallunterscheidung Extern oder Intern
                If _BlobIsUsed Then
                    Return BlobReadData(0, Buffer, Length)
                Else
                    'Intern
                    _ContentData.Position = 0
                    Return _ContentData.Read(Buffer, Offset, Length)
                End If
            Catch ex As Exception
                Return -1
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Reads up to Length bytes beginning at body offset Start. For the blob a negative Start
        ''' is clamped to 0; for the memory stream it throws, and the result is -1.
        ''' </summary>
        Public Overridable Function ReadData(ByVal Start As Long, ByRef Buffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Integer
            'Extern Daten öffnen.
            Try
                If _BlobIsUsed Then
                    Return BlobReadData(Start, Buffer, Length)
                Else
                    'Intern 
                    _ContentData.Position = Start
                    Return _ContentData.Read(Buffer, Offset, Length)
                End If
            Catch ex As Exception
                Return -1
            Finally
            End Try
        End Function
        Public Overridable Function ReadData(ByRef Buffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer, ByVal IncludeHeader As Boolean) As Integer
            Try

            Catch ex As Exception
                Return -1
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Opens _FleStrmData for exclusive read and write access: a fresh temp file when no name
        ''' is set, otherwise the named file, which is created together with its directory if
        ''' missing. Returns False on failure.
        ''' </summary>
        Protected Function OpenExtFile() As Boolean
            Try
                If String.IsNullOrEmpty(_FileName) Then
                    _FileName = System.IO.Path.GetTempFileName
                    ' GetTempFileName has already created the file, so FileMode.Open succeeds.
                    _FleStrmData = New FileStream(_FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                Else
                    'External Stream aus File öffnen oder Anlegen.
                    Dim tmpFI As New FileInfo(_FileName)
                    Try
                        If Not tmpFI.Exists Then
                            'Überprüfen ob das Verzeichnis exestiert.
                            If Not tmpFI.Directory.Exists Then
                                tmpFI.Directory.Create()
                            End If
                            _FleStrmData = New FileStream(_FileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                        Else
                            _FleStrmData = New FileStream(_FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                        End If
                    Catch ex As Exception
                        ' Errors while opening the named file return False here and do not reach
                        ' the outer Catch with its CloseExtFile call.
                        Return False
                    End Try
                End If
                Return True
            Catch ex As Exception
                Me.CloseExtFile()
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Sets _FileName, using a new temp file when the name is empty, and opens it through the
        ''' parameterless overload.
        ''' </summary>
        Protected Function OpenExtFile(ByVal FileName As String) As Boolean
            Try
                If String.IsNullOrEmpty(FileName) Then
                    _FileName = System.IO.Path.GetTempFileName
                Else
                    _FileName = FileName.Trim
                End If
                Return Me.OpenExtFile
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Dispose and clearing the field run in Finally, so the field is cleared even if Close
        ''' throws; the result is then False. Returns True when no file was open.
        ''' </summary>
        Public Function CloseExtFile() As Boolean
            Try
                CloseExtFile = True
                If Not Me._FleStrmData Is Nothing Then
                    Try
                        Me._FleStrmData.Close()
                    Finally
                        Try
                            Me._FleStrmData.Dispose()
                            Me._FleStrmData = Nothing
                        Catch ex As Exception

                        End Try
                    End Try
                End If
            Catch ex As Exception
                CloseExtFile = False
            End Try
        End Function
        ''' <summary>
        ''' Data.Length is read outside any Try, so Nothing raises an exception to the caller
        ''' instead of returning False.
        ''' </summary>
        Public Function BlobDataWrite(ByVal Data() As Byte, ByRef FilePos As Long) As Boolean
            Return BlobDataWrite(Data, FilePos, Data.Length)
        End Function
        ''' <summary>
        ''' Opens the blob file on each call, writes Count bytes of Data from index 0 at FilePos,
        ''' and moves FilePos past the written bytes, so passing _BlobFilePos appends. Example:
        ''' FilePos 4096 and Count 1000 leave FilePos at 5096. Returns False on any failure.
        ''' </summary>
        Public Function BlobDataWrite(ByVal Data() As Byte, ByRef FilePos As Long, ByVal Count As Integer) As Boolean
            Dim tmpStm As FileStream = Nothing
            Try
                BlobDataWrite = True
                Dim tmpFI As New FileInfo(_BlobFile)
                ' The directory is created whenever the file is missing; creating a directory that
                ' already exists does nothing.
                If Not tmpFI.Exists Then tmpFI.Directory.Create()
                tmpStm = tmpFI.Open(FileMode.OpenOrCreate)
                ' A negative position writes from 0.
                If FilePos < 0 Then FilePos = 0
                tmpStm.Position = FilePos
                tmpStm.Write(Data, 0, Count)
                FilePos = tmpStm.Position
                ' Marks the blob as active for all later body reads and writes.
                _BlobIsUsed = True
            Catch ex As Exception
                Return False
            Finally
                If Not tmpStm Is Nothing Then
                    Try
                        tmpStm.Flush()
                    Catch exFlash As Exception

                    End Try
                    Try
                        tmpStm.Close()
                    Catch exc As Exception

                    End Try
                    Try
                        tmpStm.Dispose()
                    Catch excSave As Exception

                    End Try
                End If
            End Try
        End Function
        Public Function BlobCreateFromSource(ByVal Source As System.IO.FileInfo) As Boolean
            Return BlobCreateFromSource(Source, True)
        End Function
        Public Function BlobCreateFromSource(ByVal Source As String) As Boolean
            Try
                Return BlobCreateFromSource(New System.IO.FileInfo(Source), True)
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function BlobCreateFromSource(ByVal Source As String, ByVal [Override] As Boolean) As Boolean
            Try
                Return BlobCreateFromSource(New System.IO.FileInfo(Source), [Override])
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Copies an existing file into the blob file in 1 MiB blocks and marks the blob as in use.
        ''' An existing blob file is truncated when Override is True and makes the call return False
        ''' otherwise; the overloads without Override pass True. A missing source returns False.
        ''' </summary>
        Public Function BlobCreateFromSource(ByVal Source As System.IO.FileInfo, ByVal [Override] As Boolean) As Boolean
            'Konstanten
            Const blocksize As Integer = 1024 * 1024
            Dim tmpStmDst As System.IO.FileStream = Nothing
            Dim tmpStmSrc As System.IO.FileStream = Nothing
            'Übertragungs Stream aufbau
            Try
                BlobCreateFromSource = True
                If Not Source.Exists Then Return False
                Dim tmpTgt As New System.IO.FileInfo(_BlobFile)
                If tmpTgt.Exists Then
                    If Not [Override] Then Return False
                    tmpStmDst = tmpTgt.Open(IO.FileMode.Truncate)
                Else
                    If Not tmpTgt.Directory.Exists Then tmpTgt.Directory.Create()
                    tmpStmDst = tmpTgt.Open(IO.FileMode.OpenOrCreate)
                End If
                'Beide Datei Open
                tmpStmSrc = Source.Open(IO.FileMode.Open, IO.FileAccess.Read)

                'Schleife
                Dim FileByte((blocksize - 1)) As Byte
                Dim Lesezahl As Integer = 0
                tmpStmSrc.Position = 0
                Do
                    Lesezahl = tmpStmSrc.Read(FileByte, 0, blocksize)
                    tmpStmDst.Write(FileByte, 0, Lesezahl)
                Loop While Lesezahl >= blocksize
                _BlobIsUsed = True
            Catch ex As Exception
                Return False
            Finally
                If Not tmpStmDst Is Nothing Then
                    Try
                        tmpStmDst.Flush()
                    Catch exFlash As Exception

                    End Try
                    Try
                        tmpStmDst.Close()
                    Catch exc As Exception

                    End Try
                    Try
                        tmpStmDst.Dispose()
                    Catch excSave As Exception

                    End Try
                End If
                If Not tmpStmSrc Is Nothing Then
                    Try
                        tmpStmSrc.Close()
                    Catch exc As Exception

                    End Try
                    Try
                        tmpStmSrc.Dispose()
                    Catch excSave As Exception

                    End Try
                End If
            End Try
        End Function
        ''' <summary>
        ''' Overloads without Override pass False, so an existing target is left untouched and the
        ''' call returns False.
        ''' </summary>
        Public Function TargetCreateFromBlob(ByVal Target As System.IO.FileInfo) As Boolean
            Return TargetCreateFromBlob(Target, False)
        End Function
        Public Function TargetCreateFromBlob(ByVal Target As String) As Boolean
            Try
                Return TargetCreateFromBlob(New System.IO.FileInfo(Target), False)
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function TargetCreateFromBlob(ByVal Target As String, ByVal [Override] As Boolean) As Boolean
            Try
                Return TargetCreateFromBlob(New System.IO.FileInfo(Target), [Override])
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Copies the blob file out to Target in 1 MiB blocks, creating the target directory when
        ''' needed, and also sets _BlobIsUsed. Returns False when no blob file exists, or when
        ''' Target exists and Override is False.
        ''' </summary>
        Public Function TargetCreateFromBlob(ByVal Target As System.IO.FileInfo, ByVal [Override] As Boolean) As Boolean
            'Konstanten
            Const blocksize As Integer = 1024 * 1024
            Dim tmpStmDst As System.IO.FileStream = Nothing
            Dim tmpStmSrc As System.IO.FileStream = Nothing
            'Übertragungs Stream aufbau
            Try
                TargetCreateFromBlob = True
                Dim tmpSrc As New System.IO.FileInfo(_BlobFile)
                If Not tmpSrc.Exists Then Return False
                If Target.Exists Then
                    If Not [Override] Then Return False
                    tmpStmDst = Target.Open(IO.FileMode.Truncate)
                Else
                    If Not Target.Directory.Exists Then Target.Directory.Create()
                    tmpStmDst = Target.Open(IO.FileMode.OpenOrCreate)
                End If
                'Beide Datei Open
                tmpStmSrc = tmpSrc.Open(IO.FileMode.Open, IO.FileAccess.Read)

                'Schleife
                Dim FileByte((blocksize - 1)) As Byte
                Dim Lesezahl As Integer = 0
                tmpStmSrc.Position = 0
                Do
                    Lesezahl = tmpStmSrc.Read(FileByte, 0, blocksize)
                    tmpStmDst.Write(FileByte, 0, Lesezahl)
                Loop While Lesezahl >= blocksize
                _BlobIsUsed = True
            Catch ex As Exception
                Return False
            Finally
                If Not tmpStmDst Is Nothing Then
                    Try
                        tmpStmDst.Flush()
                    Catch exFlash As Exception

                    End Try
                    Try
                        tmpStmDst.Close()
                    Catch exc As Exception

                    End Try
                    Try
                        tmpStmDst.Dispose()
                    Catch excSave As Exception

                    End Try
                End If
                If Not tmpStmSrc Is Nothing Then
                    Try
                        tmpStmSrc.Close()
                    Catch exc As Exception

                    End Try
                    Try
                        tmpStmSrc.Dispose()
                    Catch excSave As Exception

                    End Try
                End If
            End Try
        End Function
        ''' <summary>
        ''' Opens the blob file read-only on each call and reads up to Count bytes at Start into
        ''' Data from index 0; a Start below 0 reads from 0. Returns the count read, 0 past the end,
        ''' or -1 when there is no blob file or the read fails.
        ''' </summary>
        Public Function BlobReadData(ByVal Start As Long, ByRef Data() As Byte, ByVal Count As Integer) As Integer
            'Extern Daten öffnen.
            Dim tmpStm As FileStream = Nothing
            Try
                Dim tmpFI As New FileInfo(_BlobFile)
                If Not tmpFI.Exists Then
                    Return -1
                Else
                    tmpStm = tmpFI.OpenRead()
                    If Start < 0 Then Start = 0
                    tmpStm.Position = Start
                    Return tmpStm.Read(Data, 0, Count)
                End If
            Catch ex As Exception
                Return -1
            Finally
                If Not tmpStm Is Nothing Then
                    Try
                        tmpStm.Close()
                    Catch ex As Exception

                    End Try
                    Try
                        tmpStm.Dispose()
                    Catch ex As Exception

                    End Try
                End If
            End Try
        End Function
        ''' <summary>
        ''' -1 when no blob is in use or its file is missing, otherwise the file length.
        ''' AddReceivedData compares this value with Content-Length to decide when the body is
        ''' complete.
        ''' </summary>
        Public Function GetBlobSize() As Long
            Try
                If Not _BlobIsUsed Then Return -1
                Dim tmpFI As New System.IO.FileInfo(Me._BlobFile)
                If Not tmpFI.Exists Then Return -1
                Return tmpFI.Length
            Catch ex As Exception
                Return -1
            End Try
        End Function
        Public ReadOnly Property BlobInUse() As Boolean
            Get
                Return _BlobIsUsed
            End Get
        End Property
        Public Property BlobAutoUseReceive() As Boolean
            Get
                Return _BlobAutoUseReceive
            End Get
            Set(ByVal value As Boolean)
                _BlobAutoUseReceive = value
            End Set
        End Property
        ''' <summary>
        ''' Predicates for Array.FindIndex: 13 is CR and 10 is LF.
        ''' </summary>
        Protected Function ByteIsCR(ByVal Data As Byte) As Boolean
            Return Data = 13
        End Function
        Protected Function ByteIsLF(ByVal Data As Byte) As Boolean
            Return Data = 10
        End Function
        ''' <summary>
        ''' Returns the index where the header's terminating blank line begins, which is also the
        ''' header length, or -1 when the buffer holds no complete terminator. In CR LF mode it
        ''' looks for CR LF CR LF and the body starts 4 bytes later. In CR-only or LF-only mode it
        ''' looks for two equal bytes and the body starts 2 bytes later.
        ''' </summary>
        Protected Function GetHdrEnd(ByRef Data() As Byte, ByVal IsCrOnly As Boolean, ByVal IsLfOnly As Boolean) As Integer
            Try
                Dim Position As Integer = -1
                Dim tmpCrPl As Integer = -1
                Dim startidx As Integer = 0
                ' Example in CR LF mode: "GET / HTTP/1.1" CR LF "Host: a" CR LF CR LF has CRs at
                ' 14, 23 and 25. The CR at 14 is followed by LF and then "H", so the search
                ' resumes at 15. The CR at 23 is followed by LF CR LF, so the result is 23 and the
                ' body would begin at 27.
                Do
                    If IsCrOnly Then
                        ' When no CR is left, FindIndex returns -1, the check reads Data(0), and
                        ' startidx becomes 0, which ends the loop with -1.
                        tmpCrPl = Array.FindIndex(Data, startidx, AddressOf ByteIsCR)
                        If Data(tmpCrPl + 1) <> 13 Then
                            startidx = tmpCrPl + 1
                            tmpCrPl = -1
                        End If
                    ElseIf IsLfOnly Then
                        tmpCrPl = Array.FindIndex(Data, startidx, AddressOf ByteIsLF)
                        If Data(tmpCrPl + 1) <> 10 Then
                            startidx = tmpCrPl + 1
                            tmpCrPl = -1
                        End If
                    Else
                        tmpCrPl = Array.FindIndex(Data, startidx, AddressOf ByteIsCR)
                        ' A terminator whose last bytes are not yet buffered makes these reads run
                        ' past the array end. The exception is caught and -1 is returned, so the
                        ' caller waits for more data.
                        If Not (Data(tmpCrPl + 1) = 10 And _
                                Data(tmpCrPl + 2) = 13 And _
                                Data(tmpCrPl + 3) = 10) Then
                            startidx = tmpCrPl + 1
                            tmpCrPl = -1
                        End If
                    End If
                Loop Until tmpCrPl > 0 Or startidx >= Data.Length - 1 Or startidx = 0
                ' A terminator at index 0 also ends the loop, because startidx is still 0, and
                ' returns 0. AddReceivedData requires more than 0, and FromTransportData requires
                ' at least 10.
                Return tmpCrPl
            Catch ex As Exception
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Parses the first chunk in DtaStrm, which holds raw chunked body bytes from its start,
        ''' and returns the chunk data as Base64, or an empty string when no complete chunk is
        ''' available. EndOfChnks reports the final zero-size chunk; HasNextData tells whether bytes
        ''' remain after a consumed chunk. A consumed chunk is cut from the front by replacing
        ''' DtaStrm with a new stream of the remaining bytes. Extensions after ';' drive _ChnkMsg,
        ''' progress events and delegates.
        ''' </summary>
        Protected Function GetNextChunk(ByRef DtaStrm As MemoryStream, ByRef EndOfChnks As Boolean, ByRef HasNextData As Boolean) As String
            Dim tmpLastPos As Long = -1
            GetNextChunk = String.Empty
            Try
                'Position vor ändern des System.IO.Streams merken.
                tmpLastPos = DtaStrm.Position

                ' Parsing starts at offset 0. The caller's position, saved in tmpLastPos, is
                ' restored in Finally, because AddReceivedData writes new bytes at the current
                ' position.
                DtaStrm.Position = 0
                Dim Expansion As String = String.Empty
                Dim Count As Long
                Dim strHexaCount As String = String.Empty
                Dim cRead, cLast As Integer
                Dim CrPos As Integer = -1
                Dim LfPos As Long = -1
                'Abschließen der Zeile. Wird im Nachfolgendem Code noch zusammengebaut. 
                cLast = 0
                cRead = 0
                ' Scans the size line. Two line-ending bytes in a row end it, and LfPos points
                ' past both. A single CR or LF followed by other data also ends it, with LfPos at
                ' that data byte. Either way CrPos is the length of the size line: "1a" CR LF
                ' gives CrPos 2 and LfPos 4.
                Do
                    cRead = DtaStrm.ReadByte()
                    If cRead = 10 Or _
                        cRead = 13 Then
                        cLast += 1
                        If cLast = 2 Then
                            LfPos = DtaStrm.Position
                            CrPos = LfPos - 2
                            cRead = -1
                        End If
                    Else
                        If cLast > 0 And cRead >= 0 Then
                            LfPos = DtaStrm.Position - 1
                            CrPos = LfPos - 1
                            cRead = -1
                        End If
                    End If
                Loop While cRead >= 0
                ' No line ending is buffered yet, so the size line is incomplete and nothing is
                ' consumed.
                If CrPos < 0 Then
                    EndOfChnks = False
                    HasNextData = False
                    Return String.Empty
                End If
                ' With CrPos 0, when the stream starts with a line ending, the array and the size
                ' string are empty, and the method returns an empty string without consuming
                ' anything.
                Dim bytHex(CrPos - 1) As Byte
                DtaStrm.Position = 0
                DtaStrm.Read(bytHex, 0, bytHex.Length)
                DtaStrm.Position = LfPos
                strHexaCount = (New System.Text.ASCIIEncoding()).GetString(bytHex)
                'Hex Count kann auch aus einer Nachrichte bestehen die da lautet: HEXZAHL;Nachricht
                Dim TrennPos As Integer = strHexaCount.IndexOf(";")
                ' Text after ';' is the chunk extension: "1a;KsPROGR=..." gives size "1a" and
                ' extension "KsPROGR=...".
                If TrennPos > -1 Then
                    Expansion = strHexaCount.Substring(TrennPos + 1)
                    strHexaCount = strHexaCount.Substring(0, TrennPos)
                End If
                ' A size of 0 without an extension marks the last chunk. A zero size with an
                ' extension returns the result for the next buffered chunk, if any; otherwise a
                ' zero size returns an empty string, which ends the caller's loop.
                Count = 0
                If Not String.IsNullOrEmpty(strHexaCount) Then
                    ' The size is hexadecimal, so "1a" means 26 bytes. A size that is not hex
                    ' throws, and the Catch returns an empty string.
                    Count = Long.Parse(strHexaCount, System.Globalization.NumberStyles.HexNumber)
                    If Count > 0 Then
                        'Jetzt kennen wir die Expansion.
                        EndOfChnks = False
                        ' The data must be fully buffered, plus both bytes of its CR LF line
                        ' ending. Example: "5" CR LF "hello" CR LF leaves the position at 3;
                        ' 5 + 3 + 2 = 10 is within the 10 buffered bytes, so the chunk is read.
                        If Count + DtaStrm.Position + 2 > DtaStrm.Length Then
                            Return String.Empty
                        End If
                        ' Reads exactly Count data bytes directly after the size line; the length
                        ' check above ensures they are buffered.
                        Dim byt(Count - 1) As Byte
                        DtaStrm.Read(byt, 0, byt.Length)
                        GetNextChunk = Convert.ToBase64String(byt)
                        'Check which extension the chunk carries
                        If Not String.IsNullOrEmpty(Expansion) Then
                            'Check whether a KS message is given
                            If Expansion.StartsWith("KsMSG") Then
                                'Dann die Daten in das Return einzeilig einlesen.
                                _ChnkMsg = New KsHttpChnkMsg
                                ' Each KsMSG chunk replaces _ChnkMsg with a new instance built
                                ' from the chunk data. When FromData fails, the field becomes
                                ' Nothing, dropping any earlier message.
                                If Not _ChnkMsg.FromData(byt) Then
                                    'Fehler beim einlesen die Kundendaten sind ungültig
                                    _ChnkMsg = Nothing
                                End If
                                'Prüfen ob es sich beim Data Type um normale Echo Progress Daten handelt
                            ElseIf Expansion.StartsWith("KsPROGR=") Then
                                Dim prgrChunk As New KsHttpPrgrChnk
                                ' Progress extensions are parsed only when ChunkProgress is
                                ' enabled or a progress delegate is set. Each of items 0 to 2 that
                                ' is not empty is reported with its index, to the event, the
                                ' delegate, or both.
                                If _FireChnkPrgrEvent Or Not _DelegateProgress Is Nothing Then
                                    If prgrChunk.FromData(Expansion) Then
                                        For II As Integer = 0 To 2
                                            With prgrChunk.Item(II)
                                                If Not .IsEmpty Then
                                                    If Me._FireChnkPrgrEvent Then
                                                        RaiseEvent ChunkProgress(Me, New KsHttpChnkPrgsEventArgs(II, prgrChunk.Item(II)))
                                                    End If
                                                    If Not Me._DelegateProgress Is Nothing Then
                                                        Dim tmp As KsHttpChnkPrgr = prgrChunk.Item(II)
                                                        _DelegateProgress.Invoke(Me, II, tmp.MinI32, tmp.MaxI32, tmp.ValI32, tmp.Message, False)
                                                    End If
                                                End If
                                            End With
                                        Next
                                    End If
                                End If
                            End If
                        End If
                        'Prüfen ob Chunks oder die durchreichung Aktiv sind
                        If Me._FireCrntChnkEvent Or Not Me._DelegateCurrent Is Nothing Then
                            ' Passes the raw chunk bytes together with the DataType read from the
                            ' extension. The FromData result is not checked, so chunks without an
                            ' extension are reported as well.
                            Dim prgrChunk As New KsHttpPrgrChnk
                            prgrChunk.FromData(Expansion)

                            If Me._FireCrntChnkEvent Then
                                RaiseEvent ChunkDataCurrent(Me, New KsHttpChnkCrntDataEventArgs(byt, prgrChunk.DataType))
                            End If
                            If Not Me._DelegateCurrent Is Nothing Then
                                Me._DelegateCurrent(Me, byt, 0, byt.Length, prgrChunk.DataType, False)
                            End If
                        End If
                        'Und nun das Stream Spielchen. 
                        'Es wird davon ausgegangen das es als nur einzelt \r\n gibt sonst klappt es nicht. 
                        'Erst versuchen zu beschneiden bei \n die \r sollte sich schon alleine entfernen. 
                        'Nun müssen 2 Zeichen übersprungen werden
                        Dim tmpChr As Integer = 0
                        Try
                            Dim tmpNewLnPos As Integer = 0
                            ' Skips the CR and LF bytes after the data, counting them in
                            ' tmpNewLnPos. The first other byte or the end of the stream stops the
                            ' loop. tmpNewLnPos ends at -1 when at least one line-ending byte was
                            ' seen, which marks the chunk as consumed.
                            Do
                                tmpChr = DtaStrm.ReadByte()
                                If tmpChr <> 10 And _
                                tmpChr <> 13 Then
                                    'Stream beschädigt
                                    tmpChr = -1
                                    If tmpNewLnPos > 0 Then
                                        'Ende
                                        tmpNewLnPos = -1
                                    End If
                                Else
                                    tmpNewLnPos += 1
                                End If
                            Loop While tmpChr >= 0
                            ' With no line-ending byte the chunk counts as not
                            ' consumed, and the stream keeps its bytes for the next call.
                            If tmpNewLnPos > -1 Then
                                'Aufruf anzweifeln.
                                EndOfChnks = False
                                HasNextData = False
                                Return String.Empty
                            Else
                                ' The chunk was the last buffered data: DtaStrm becomes an empty
                                ' stream, and tmpLastPos 0 puts the append position at its start.
                                If DtaStrm.Position = DtaStrm.Length Then
                                    'Alle Daten verbraucht. 
                                    'Daten behandeln closen und neu anlegen.
                                    DtaStrm.Close()
                                    DtaStrm.Dispose()
                                    DtaStrm = New MemoryStream
                                    tmpLastPos = 0
                                    HasNextData = False
                                Else
                                    'Eine Position zurück, Neues Zeichen jetzt einlesen
                                    DtaStrm.Position -= 1
                                    'Verbliebnen Stream manipulieren bzw. kopieren 
                                    Dim tmpBuff((DtaStrm.Length - 1)) As Byte
                                    ' After stepping back onto the first byte of the next chunk,
                                    ' only the remaining bytes are read; tmpBuff is sized to the
                                    ' whole stream. They are copied into a new stream whose end
                                    ' becomes tmpLastPos, so new data is appended after them.
                                    Dim tmpRechnerLesen As Integer = DtaStrm.Read(tmpBuff, 0, tmpBuff.Length)
                                    'Bis hier gut, kopieren Rechner lesen schließen.
                                    DtaStrm.Close()
                                    DtaStrm.Dispose()
                                    'Neuer Stream, Save zurück auf Daten Stream
                                    DtaStrm = New MemoryStream
                                    DtaStrm.Write(tmpBuff, 0, tmpRechnerLesen)
                                    'Save Position sichern.
                                    tmpLastPos = DtaStrm.Position
                                    ' True tells the loop in AddReceivedData to try the next chunk
                                    ' immediately.
                                    HasNextData = True
                                End If
                            End If
                        Catch ex As Exception
                            'Stream Daten einlesen fehler. 
                            Dim tmpExMsg As String = ex.Message
                        End Try
                    Else
                        'Chunk Ende 
                        'Auswerten ob der Chunk noch Expansion Daten bereit hat.
                        If String.IsNullOrEmpty(Expansion) Then
                            'Komplett leerer Chunk
                            EndOfChnks = True
                        Else
                            ' A zero-size chunk with an extension is not the last chunk. With
                            ' "KsPROGR=" it carries only progress values. The chunk is removed
                            ' from the stream, and any following chunks are kept.
                            EndOfChnks = False
                            'Normale progress Daten
                            'Prüfen ob Chunks oder die durchreichung Aktiv sind
                            If Expansion.StartsWith("KsPROGR=") Then
                                ' A zero-size chunk with a KsPROGR= extension gets the same
                                ' progress reporting as a data chunk, gated by ChunkProgress or
                                ' the progress delegate.
                                If Me._FireChnkPrgrEvent Or Not Me._DelegateProgress Is Nothing Then
                                    Dim Chnk As New KsHttpPrgrChnk
                                    If Chnk.FromData(Expansion) Then
                                        For I As Integer = 0 To 2
                                            With Chnk.Item(I)
                                                If Not .IsEmpty Then
                                                    If Me._FireChnkPrgrEvent Then
                                                        RaiseEvent ChunkProgress(Me, New KsHttpChnkPrgsEventArgs(I, Chnk.Item(I)))
                                                    End If
                                                    If Not Me._DelegateProgress Is Nothing Then
                                                        Dim tmp As KsHttpChnkPrgr = Chnk.Item(I)
                                                        _DelegateProgress.Invoke(Me, I, tmp.MinI32, tmp.MaxI32, tmp.ValI32, tmp.Message, False)
                                                    End If
                                                End If
                                            End With
                                        Next
                                    End If
                                End If
                            End If
                            Dim tmpZeroChr As Integer
                            ' Skips the line-ending bytes after the size line; for "0;ext" CR LF
                            ' CR LF the remaining CR LF pair is skipped too.
                            Do
                                tmpZeroChr = DtaStrm.ReadByte()
                            Loop While tmpZeroChr = 10 Or tmpZeroChr = 13
                            ' Nothing follows the zero-size chunk: the stream is emptied and an
                            ' empty string is returned with EndOfChnks False.
                            If tmpZeroChr < 0 Then
                                DtaStrm.Close()
                                DtaStrm.Dispose()
                                DtaStrm = New MemoryStream
                                tmpLastPos = 0
                            Else
                                DtaStrm.Position -= 1
                                ' Otherwise the rest, starting at the first byte of the next
                                ' chunk, becomes the new stream and is parsed by a recursive call.
                                ' tmpLastPos -1 keeps this call's Finally from moving the position
                                ' that the recursive call set.
                                Dim tmpRest((DtaStrm.Length - DtaStrm.Position) - 1) As Byte
                                Dim tmpRestLen As Integer = DtaStrm.Read(tmpRest, 0, tmpRest.Length)
                                DtaStrm.Close()
                                DtaStrm.Dispose()
                                DtaStrm = New MemoryStream
                                DtaStrm.Write(tmpRest, 0, tmpRestLen)
                                tmpLastPos = -1
                                Return Me.GetNextChunk(DtaStrm, EndOfChnks, HasNextData)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Return String.Empty
            Finally
                ' Restores the saved position, normally the stream end, so the next Write in
                ' AddReceivedData appends instead of overwriting. Skipped for an empty stream, and
                ' when a recursive call has already set the position.
                If tmpLastPos > -1 And DtaStrm.Length > 0 Then
                    DtaStrm.Position = tmpLastPos
                End If
            End Try
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Cleanup runs whatever the disposing flag says: it clears the progress flag, closes
            ' any external file and deletes the blob file, ignoring errors from the delete.
            If Not Me.disposedValue Then
                If disposing Then
                End If
                'Freigeben
                _FireChnkPrgrEvent = False
                Me.CloseExtFile()
                'Messages werden übernommen deren Blob muss aus geräumt werden.
                Try
                    ' The blob path is set at construction, so the file is deleted whenever it
                    ' exists, and blob content cannot be read after Dispose.
                    If Not String.IsNullOrEmpty(_BlobFile) Then
                        Dim blb As New System.IO.FileInfo(_BlobFile)
                        If blb.Exists() Then blb.Delete()
                        blb = Nothing
                    End If
                Catch ex As Exception

                End Try
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
