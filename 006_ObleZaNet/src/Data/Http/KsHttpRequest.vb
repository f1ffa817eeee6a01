Option Strict On
Option Explicit On

Imports KS.Cmn.Data.Http.KsHttpMessageBase.Factory
Imports System.Text
Imports System


Namespace Data.Http
''' <summary>
''' Class to implement data interface for HTTP request return values.
''' </summary>
''' <remarks>
''' Requires assembly KsTcp20Cmn.
''' </remarks>
Public Class KsHttpRequest
	Inherits KsHttpMessageBase
	Implements IKsTcpDataObj
	''' <summary>
	''' Separate from the base class's _DataComplete. DataComplete reports this flag, which AddData,
	''' GetData and GenerateRawData each set in their own way.
	''' </summary>
	Dim _ReqDataComplete As Boolean

#Region " constructor "

    ''' <summary>
    ''' Creates a new request object.
    ''' </summary>
    ''' <remarks></remarks>
	Public Sub New()
        MyBase.New()
        ' Set after the base constructor runs, so the base class treats this message as a request.
        _IsRequest = True
	End Sub
    ''' <summary>
    ''' Creates a new request object using the given temporary path.
    ''' </summary>
    ''' <param name="xTmpPath"></param>
    ''' <remarks>
    ''' Each time a strem buffer is used a temporary directory is 
    ''' needed. If path is nothing or empty the MessageBase
    ''' class tries to use the AppData/TMP directory.
    ''' </remarks>
    Public Sub New(ByVal xTmpPath As String)
        MyBase.New(xTmpPath)
        _IsRequest = True
    End Sub
    ''' <summary>
    ''' Creates a new request object using the given temporary path
    ''' and raw data tracing setting.
    ''' </summary>
    ''' <param name="xTmpPath"></param>
    ''' <param name="TraceRaw"></param>
    ''' <remarks>
    ''' Each time a strem buffer is used a temporary directory is 
    ''' needed. If path is nothing or empty the MessageBase
    ''' class tries to use the AppData/TMP directory.
    ''' </remarks>
    Public Sub New(ByVal xTmpPath As String, ByVal TraceRaw As Boolean)
        MyBase.New(xTmpPath, TraceRaw)
        _IsRequest = True
    End Sub

#End Region

#Region " properties "

    Public Property Method() As KsHttpMethods
        Get
            Return _Method
        End Get
        Set(ByVal value As KsHttpMethods)
            _Method = value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set Method that parses the complete URI containing Server and port
    ''' specification. When setting the value all server, port and SSL 
    ''' information will be updated as well.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TotalURI() As String
        Get
            Return _complURI
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so the parser
            ' never receives Nothing.
            ParseComplURI((String.Empty & value).Trim)
        End Set
    End Property
    Public Property RequestParams() As KsHttpParamDict
        Get
            Return _DictParams
        End Get
        Set(ByVal value As KsHttpParamDict)
            ' Nothing is replaced by an empty dictionary, so _DictParams.Count in GenerateRawData
            ' and GetHeaderData does not fail on a value assigned here.
            If value Is Nothing Then
                _DictParams = New KsHttpParamDict
            Else
                _DictParams = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' (r) Contains the used server after parsing the complete URI.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CtrlServer() As String
        Get
            Return _Server
        End Get
    End Property
    ''' <summary>
    ''' (r) Contains the used server port after parsing the complete URI.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CtrlServerPort() As Integer
        Get
            Return _ServerPort
        End Get
    End Property
    ''' <summary>
    ''' (r) Contains the SSL configuration after parsing the complete URI.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CtrlUseSSL() As Boolean
        Get
            Return _UseSSL
        End Get
    End Property
    Public Property CtrlUri() As String
        Get
            Return _URI
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "", so "_URI & ..." in the request line never starts from Nothing.
            _URI = (String.Empty & value).Trim
        End Set
    End Property
    Public Property UriParamString() As String
        Get
            Return _UriParams
        End Get
        Set(ByVal value As String)
            _UriParams = (String.Empty & value).Trim
        End Set
    End Property
#End Region

#Region " methods "

    ''' <summary>
    ''' Generates raw data from parameter settings in 
    ''' order to send a request. You may send the whole 
    ''' request, including content only or just the header.
    ''' </summary>
    ''' <param name="OnlyHeader"></param>
    ''' <param name="ShortURI"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GenerateRawData(ByVal OnlyHeader As Boolean, ByVal ShortURI As Boolean) As Boolean
        ' Tracing of raw data is switched on for every build, whatever the constructor was given.
        ' On Unknown method the function returns False before ResetRawDataStream, so earlier raw
        ' data is left in place.
        Dim rtc As Boolean = True

        Try
            CtrlTraceRaw = True
            _LastErr = Nothing
            If _Method = KsHttpMethods.Unknown Then
                rtc = False
                Return rtc
            End If
            ' Discards earlier raw output, so repeated calls rebuild the stream instead of
            ' appending to it.
            ResetRawDataStream()

            Dim sBuild As New StringBuilder
            ' Only the short form uses ComplURI. The long form writes _complURI as stored by
            ' TotalURI.
            Dim ComplURI As String = _URI
            'Construct uri
            If Not String.IsNullOrEmpty(_UriParams) Then
                ' An explicit parameter string takes precedence over the dictionary.
                ComplURI = ComplURI & "?" & _UriParams
            Else
                If _DictParams.Count > 0 And _DictParams.AddToMsgEntity = False Then
                    ' The serialized dictionary is cached in _UriParams. Later calls then take the
                    ' branch above, so dictionary changes made after the first build do not reach
                    ' the URI. Dictionary parameters go into the URI only when they are not meant
                    ' for the message entity.
                    _UriParams = _DictParams.ToParamString
                    If Not String.IsNullOrEmpty(_UriParams) Then
                        ComplURI = ComplURI & "?" & _UriParams
                    End If
                End If
            End If
            'Write request line (1st line). 
            'Write uri in 1st line and Host header depending on the shortUri parameter.
            If ShortURI = True Then
                'ShortUri: 
                    '   <method> <uri & params> HTTP1.1
                    '   Header
                    '
                    '   <msg entity>
                sBuild.AppendLine(sMethodNames(CInt(Me.Method)) & " " & ComplURI & " HTTP/1.1")
                ' The short form carries no server in the request line, so Host is rewritten on
                ' every call, e.g. "example.org:8080".
                Me.Host = Me.CtrlServer & ":" & CtrlServerPort
            Else
                'LongUri:
                    '   <method> <http://server[:port]><uri & params> HTTP1.1
                    '   Header
                    '
                    '   <msg entity>
                sBuild.AppendLine(sMethodNames(CInt(Me.Method)) & " " & _complURI & " HTTP/1.1")
            End If
            Dim HVal As String = String.Empty

            If _DtaStream Is Nothing Then
            Else
                If _CtrlIsChunked = False Then
                    ' When not chunked, the stream length wins whenever the stream is non-empty
                    ' and differs, e.g. declared 500 with a 320-byte stream gives 320. A positive
                    ' declared length with an empty stream is kept.
                    If Me.ContentLenI64 > 0 Then
                        If _DtaStream.Length > 0 And _DtaStream.Length <> ContentLenI64 Then
                            ContentLenI64 = _DtaStream.Length
                        End If
                    Else
                        ContentLenI64 = _DtaStream.Length
                    End If
                Else
                    'We are in chunked header state, transfer msg length to 
                    'Transfer-Encoding header and reset MsgLength.
                    TranferEncodingToConnection(False)
                End If
            End If
            'Set user agent info
            If String.IsNullOrEmpty(_UsedProgramm) Then
                ' An empty value clears User-Agent, and the header loop below writes only
                ' non-empty values, so the field is left out.
                HeaderValue(KsHttpHeaderFields.UserAgent) = String.Empty
            Else
                HeaderValue(KsHttpHeaderFields.UserAgent) = Me._UsedProgramm
            End If
            'In chunked transmission mode no content length will be given
            If Me.ContentLenI64 = 0 And _CtrlIsChunked = True Then
                ' Content-Length is cleared only when chunked and no length is set. A positive
                ' length stays even in chunked mode.
                Me.HeaderValue(KsHttpHeaderFields.ContentLength) = String.Empty
            End If

            'Keep-alive stuff
            If Me.HeaderContainsKeepAlive Then
                ''Header comtains already a Keep-Alive value, dont interfere in it
                If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) Then
                    ''Just add missing parameters
                    If _KeepAliveMax > 0 Or _KeepAliveTimeout > 0 Then
                        Dim ConnVal As String = String.Empty
                        If _KeepAliveMax > 0 Then
                            ConnVal = "max=" & _KeepAliveMax.ToString
                        End If
                        If _KeepAliveTimeout > 0 Then
                            ConnVal &= ", timeout=" & _KeepAliveTimeout.ToString
                        End If
                        ' Strips the separator left when max is 0, e.g. max=0 and timeout=30 gives
                        ' ", timeout=30" and then "timeout=30". Both set gives "max=5,
                        ' timeout=30".
                        ConnVal = ConnVal.Trim(", ".ToCharArray)
                        Me.HeaderValue(KsHttpHeaderFields.KeepAlive) = ConnVal
                        Me.SetConnectHeaderKeepAlive()
                    Else
                        Me.RemoveKeepAliveFromConnection()
                    End If
                End If
            Else
                If Not String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) Then
                    'Just add Keep-Alive to Connection
                    Dim ConVal As String = HeaderValue(KsHttpHeaderFields.Connection)
                    ' An empty Connection value gives ", Keep-Alive" and then "Keep-Alive".
                    ' "Upgrade" gives "Upgrade, Keep-Alive".
                    ConVal = ConVal & ", " & "Keep-Alive"
                    Me.HeaderValue(KsHttpHeaderFields.Connection) = ConVal.Trim(", ".ToCharArray)
                Else
                    ''Generate or add Keep-Alive values
                    If _KeepAliveMax > 0 Or _KeepAliveTimeout > 0 Then
                        Dim ConnVal As String = String.Empty
                        If _KeepAliveMax > 0 Then
                            ConnVal = "max=" & _KeepAliveMax.ToString
                        End If
                        If _KeepAliveTimeout > 0 Then
                            ConnVal &= ", timeout=" & _KeepAliveTimeout.ToString
                        End If
                        ConnVal = ConnVal.Trim(", ".ToCharArray)
                        Me.HeaderValue(KsHttpHeaderFields.KeepAlive) = ConnVal
                        Me.SetConnectHeaderKeepAlive()
                    End If
                End If
            End If
            'Fill header include/exclude message
            Dim hdr As KsHttpHeaderFields
            ' Headers are written in enum order, not in the order they were set. A field whose
            ' getter throws is skipped rather than failing the whole build.
            For Each hdr In System.Enum.GetValues(GetType(KsHttpHeaderFields))
                Try
                    HVal = HeaderValue(hdr)
                Catch ex As Exception
                    HVal = String.Empty
                End Try
                If Not String.IsNullOrEmpty(HVal) Then
                    ' sHdrNames is indexed by the enum's integer value, so every enum value must
                    ' be a valid index into it.
                    sBuild.AppendLine(sHdrNames(CInt(hdr)) & ": " & HVal)
                End If
            Next
            ' The empty line ends the header. The ASCII encoding below replaces any non-ASCII
            ' character in URI or header values with '?'.
            sBuild.AppendLine("")
            'Fill the header into raw data buffer
            ' AppendLine ends lines with Environment.NewLine, which is a bare LF under Mono; HTTP
            ' needs CrLf.
            Dim buff() As Byte = (New ASCIIEncoding).GetBytes(sBuild.ToString.Replace(Environment.NewLine, vbCrLf))
            'Add generated header to Stream
            If OnlyHeader Then
                ' The body is not added, so the stream holds only the header. Position and
                ' _ReqDataComplete are not reset on this path.
                rtc = AddToRawStream(buff, buff.Count)
                Return rtc
            End If
            'We are here to add the data, too
            'Therefore add now already added data from internal FLoadedStream
            If AddToRawStream(buff, buff.Count) = False Then
                rtc = False
                Return rtc
            End If
            'Now copy all other data to raw stream
            buff = New Byte(10239) {}
            Dim read As Integer = 0
            Dim pos As Long = 0
            Do
                ' pos counts payload bytes only. It is an offset into the payload, not into the
                ' raw stream that already holds the header.
                If Me.GetPayLoad(buff, pos, buff.Length, read) = False Then
                    rtc = False
                    Return rtc
                End If
                pos = pos + read
                If Me.AddToRawStream(buff, read) = False Then
                    rtc = False
                    Return rtc
                End If
            Loop While read >= buff.Length
            ' Rewound so GetData reads the request from its first byte.
            _RawStream.Position = 0
            ' Marks the freshly built request as not yet read out. GetData(1) sets it again once a
            ' read returns short.
            _ReqDataComplete = False
        Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.GenerateRawData")
            rtc = False
        End Try
        Return rtc
    End Function

    ''' <summary>
    ''' Generates the header data of a HTTP request message according to the 
    ''' parameters set. </summary>
    ''' <param name="ShortUri"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHeaderData(ByVal ShortUri As Boolean) As Byte()
        ' Builds the same header as GenerateRawData but returns it instead of writing to the raw
        ' stream. It still changes Host, Content-Length, keep-alive headers and _UriParams as a
        ' side effect.
        Dim databytes() As Byte

        Try
            CtrlTraceRaw = True
            _LastErr = Nothing
            If _Method = KsHttpMethods.Unknown Then
                ' An empty array means either Unknown method or an exception. Only _LastErr tells
                ' them apart.
                databytes = New Byte() {}
                Return databytes
            End If

            Dim sbReqB As New StringBuilder
            Dim ComplURI As String = _URI
            If Not String.IsNullOrEmpty(_UriParams) Then
                ComplURI = ComplURI & "?" & _UriParams
            Else
                If _DictParams.Count > 0 And _DictParams.AddToMsgEntity = False Then
                    _UriParams = _DictParams.ToParamString
                    If Not String.IsNullOrEmpty(_UriParams) Then
                        ComplURI = ComplURI & "?" & _UriParams
                    End If
                End If
            End If
            If ShortUri = True Then
                sbReqB.AppendLine(sMethodNames(CInt(Me.Method)) &
                                   " " & ComplURI & " HTTP/1.1")

                Me.Host = Me.CtrlServer & ":" & CtrlServerPort
            Else
                sbReqB.AppendLine(sMethodNames(CInt(Me.Method)) & " " & _complURI & " HTTP/1.1")
            End If
            Dim HVal As String = String.Empty

            If _DtaStream Is Nothing Then
            Else
                If _CtrlIsChunked = False Then
                    If Me.ContentLenI64 > 0 Then
                        If _DtaStream.Length > 0 And _DtaStream.Length <> ContentLenI64 Then
                            ContentLenI64 = _DtaStream.Length
                        End If
                    Else
                        ContentLenI64 = _DtaStream.Length
                    End If
                Else
                    TranferEncodingToConnection(False)
                End If
            End If
            If String.IsNullOrEmpty(_UsedProgramm) Then
                HeaderValue(KsHttpHeaderFields.UserAgent) = String.Empty
            Else
                HeaderValue(KsHttpHeaderFields.UserAgent) = Me._UsedProgramm
            End If
            If Me.ContentLenI64 = 0 And _CtrlIsChunked = True Then
                Me.HeaderValue(KsHttpHeaderFields.ContentLength) = String.Empty
            End If

            'Keep-alive stuff
            If Me.HeaderContainsKeepAlive Then
                ''Header comtains already a Keep-Alive value, dont interfere in it
                If String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) Then
                    ''Just add missing parameters
                    If _KeepAliveMax > 0 Or _KeepAliveTimeout > 0 Then
                        Dim ConnVal As String = String.Empty
                        If _KeepAliveMax > 0 Then
                            ConnVal = "max=" & _KeepAliveMax.ToString
                        End If
                        If _KeepAliveTimeout > 0 Then
                            ConnVal &= ", timeout=" & _KeepAliveTimeout.ToString
                        End If
                        ConnVal = ConnVal.Trim(", ".ToCharArray)
                        Me.HeaderValue(KsHttpHeaderFields.KeepAlive) = ConnVal
                        Me.SetConnectHeaderKeepAlive()
                    Else
                        Me.RemoveKeepAliveFromConnection()
                    End If
                End If
            Else
                If Not String.IsNullOrEmpty(HeaderValue(KsHttpHeaderFields.KeepAlive)) Then
                    Dim ConVal As String = HeaderValue(KsHttpHeaderFields.Connection)
                    ConVal = ConVal & ", " & "Keep-Alive"
                    Me.HeaderValue(KsHttpHeaderFields.Connection) = ConVal.Trim(", ".ToCharArray)
                Else
                    If _KeepAliveMax > 0 Or _KeepAliveTimeout > 0 Then
                        Dim ConnVal As String = String.Empty
                        If _KeepAliveMax > 0 Then
                            ConnVal = "max=" & _KeepAliveMax.ToString
                        End If
                        If _KeepAliveTimeout > 0 Then
                            ConnVal &= ", timeout=" & _KeepAliveTimeout.ToString
                        End If
                        ConnVal = ConnVal.Trim(", ".ToCharArray)
                        Me.HeaderValue(KsHttpHeaderFields.KeepAlive) = ConnVal
                        Me.SetConnectHeaderKeepAlive()
                    End If
                End If
            End If

            'Include all specified header fields
            Dim hdr As KsHttpHeaderFields
            For Each hdr In System.Enum.GetValues(GetType(KsHttpHeaderFields))
                Try
                    HVal = HeaderValue(hdr)
                Catch ex As Exception
                    HVal = String.Empty
                End Try
                If Not String.IsNullOrEmpty(HVal) Then
                    sbReqB.AppendLine(sHdrNames(CInt(hdr)) & ": " & HVal)
                End If
            Next

            'Send end of header line
            sbReqB.AppendLine("")
            databytes = (New ASCIIEncoding).GetBytes(sbReqB.ToString.Replace(Environment.NewLine, vbCrLf))

        Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.GetHeaderData")
            databytes = New Byte() {}
        End Try
        Return databytes

    End Function
#End Region

#Region "Aspect of KS.Data.IKsTcpDataObject"

    ''' <summary>
    ''' Adds incoming data. When the request is complete the URI parameters
    ''' are evaluated into the request parameter dictionary.
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <param name="DataCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public Overloads Function AddData(ByVal Data() As Byte, ByVal DataCount As Integer) As Boolean Implements IKsTcpDataObj.AddData
		Dim rtc As Boolean

		Try
			_LastErr = Nothing
			Dim rest As Integer = 0
            ' The surplus count from the base is dropped here. Callers that must know how many
            ' bytes belong to a following message use the three-argument overload.
            rtc = MyBase.prctAddDataFromNet(Data, DataCount, rest)
            _ReqDataComplete = _DataComplete
            If _DataComplete Then
                'So all that is needed is added, nothing more comes, we have to evaluate the URI parameters
                If Not String.IsNullOrEmpty(_UriParams) Then
                    ' The query string is moved into the dictionary only once the whole request
                    ' has arrived.
                    _DictParams.FromParamString(_UriParams, False)
                End If
            End If
		Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.AddData(1)")
			rtc = False
		End Try
		Return rtc
	End Function
	''' <summary>
    ''' Adds incoming data.
	''' </summary>
	''' <param name="Data"></param>
	''' <param name="DataCount"></param>
	''' <param name="SurplusCount"></param>
	''' <returns></returns>
	''' <remarks></remarks>
    Public Overloads Function AddData(ByVal Data() As Byte, ByVal DataCount As Integer, ByRef SurplusCount As Integer) As Boolean Implements IKsTcpDataObj.AddData
		Dim rtc As Boolean

		Try
            _LastErr = Nothing
            rtc = MyBase.prctAddDataFromNet(Data, DataCount, SurplusCount)
            _ReqDataComplete = _DataComplete
            If _DataComplete Then
                'So all that is needed is added, the header of a request won't
                'change more, therefore we have the Requestparam dict complete now
                If Not String.IsNullOrEmpty(_UriParams) Then
                    _DictParams.FromParamString(_UriParams, False)
                End If
            End If
		Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.AddData(2)")
			rtc = False
		End Try
		Return rtc
	End Function
	''' <summary>
	''' indicates whether request is completely read or not
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property DataComplete() As Boolean Implements IKsTcpDataObj.DataComplete
		Get
			' Reflects the last AddData, GetData(1) or GenerateRawData call, whichever ran most
			' recently.
			Return _ReqDataComplete
		End Get
	End Property
	''' <summary>
	''' reads count bytes from raw data into a byte array
	''' </summary>
	''' <param name="Data">array where to copy raw data to</param>
	''' <param name="Offset">position in raw data to read from</param>
	''' <param name="Count">count to read</param>
	''' <param name="Read">count read</param>
	''' <returns>true = no exception occurred</returns>
	''' <remarks></remarks>
	Public Overloads Function GetData(ByVal Data() As Byte, ByVal Offset As Long, ByVal Count As Integer, ByRef Read As Integer) As Boolean Implements IKsTcpDataObj.GetData
		Dim rtc As Boolean = True

		Try
			_LastErr = Nothing
			' When the base class considers the data complete, nothing is read and Read is 0 even
			' though the call succeeds.
			If _DataComplete Then
				Read = 0
				rtc = True
				Return rtc
			End If
            ' Offset is an absolute position in the raw stream, while Data is always filled from
            ' index 0.
            _RawStream.Position = Offset
			' Count is clamped to the array, so an oversized Count cannot overrun Data.
			If Data.Length < Count Then Count = Data.Length
            Read = _RawStream.Read(Data, 0, Count)
            ' A short read marks the end. Callers loop until DataComplete, and a stream whose
            ' length is an exact multiple of Count ends with a 0-byte read.
            _ReqDataComplete = (Read < Count)
		Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.GetData(1)")
			rtc = False
		End Try
		Return rtc
	End Function
    ''' <summary>
    ''' Returns the complete raw data as a base64 encoded string.
    ''' </summary>
    ''' <param name="Result">string that receives the base64 encoded raw data</param>
    ''' <returns>True if successful, false if exception was thrown.</returns>
    ''' <remarks></remarks>
    Public Overloads Function GetData(ByRef Result As String) As Boolean Implements IKsTcpDataObj.GetData
        Dim rtc As Boolean = True
        Dim pos As Long = -1

        Try
            _LastErr = Nothing
            Result = String.Empty
            Dim buff() As Byte = Nothing

            If _RawStream Is Nothing Then
            Else
                ''SyncLock ensures that _RawStream can not be
                ''modified in a differnt thread
				SyncLock _RawStream
					' The position is saved and restored, so a caller reading the stream piece by
					' piece through GetData(1) is not moved. The lock only excludes code that
					' locks the same stream object.
					pos = _RawStream.Position
					' A length of 0 gives ReDim buff(-1), an empty array, so the result is "". A
					' stream longer than Integer allows makes CInt throw, and the call returns
					' False.
					ReDim buff(CInt(_RawStream.Length - 1))
					_RawStream.Position = 0
                    _RawStream.Read(buff, 0, buff.Length)
                    _RawStream.Position = pos
				End SyncLock
                ' Encodes the whole array even if Read returned fewer bytes than its length.
                Result = Convert.ToBase64String(buff)
			End If
			
		Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.GetData(2)")
			rtc = False
		End Try
		Return rtc
	End Function
    ''' <summary>
    ''' Returns the raw data as a byte array. 
    ''' </summary>
    ''' <param name="Result">byte array that receives the raw data</param>
    ''' <returns>false in case of an exception, else true</returns>
    ''' <remarks></remarks>
    Public Overloads Function GetData(ByRef Result() As Byte) As Boolean Implements IKsTcpDataObj.GetData
        Dim rtc As Boolean = True
        Dim pos As Long = -1

        Try
            _LastErr = Nothing
            Result = New Byte() {}
            Dim buff() As Byte = Nothing

            Dim read As Integer = 0
            If _RawStream Is Nothing Then
            Else
                ''SyncLock ensures that _RawStream can not be
                ''modified in a differnt thread
                SyncLock _RawStream
                    pos = _RawStream.Position
                    ' Same sizing as the base64 overload: empty for a 0-length stream, and an
                    ' exception for lengths beyond Integer.
                    ReDim buff(CInt(_RawStream.Length - 1))
                    _RawStream.Position = 0
                    read = _RawStream.Read(buff, 0, buff.Length)
                    _RawStream.Position = pos
                End SyncLock
                Result = buff
                ' A 0-byte read yields an empty array rather than a zero-filled one. A partial
                ' read is returned at full array length.
                If Result Is Nothing Or read = 0 Then
                    Result = New Byte() {}
                End If
            End If
        Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpRequest.GetData(3)")
            Result = New Byte() {}
            rtc = False
        End Try
        Return rtc
	End Function

#End Region

End Class
End Namespace
