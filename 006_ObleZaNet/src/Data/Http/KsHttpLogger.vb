Imports ObleZa.Common20
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server
Imports ObleZa.Common20.Security
Imports ObleZa.Net.Data.Http


Namespace Data.Http

  ''' <summary>Represents an object which logs HTTP-requests or -responses to file</summary>
  ''' <remarks>The object writes all of the HTTP-arguments to a log-file in one single line (CrLf at EOL)<br/>
  '''          The log-filename will be generated from a <b>base-name</b>, <b>interval</b> and a <b>file-extension</b>.<br/>
  '''          Datetime-format YYYY\_MM\_DD\_HH will be append to the <b>base-name</b>, in relation of the settings of the <b>interval</b>.<br/>
  '''          Each day there will be a new file defaultwise, in relation of <b>interval</b> there can be day,2h,30min or 15min.<br/>
  '''          To log problems an underlying <b>logger-object</b> can be used.<br/>
  '''          Access to the log-file will be tried for up to 1,5 seconds by default.
  '''          When this time get over, the function fails and only the underlying logger-object will provide
  '''          a log-line of this problem.<br/>
  '''          The <b>KsTcpHttpSvr</b>-object can use a <b>KsHttpLogger</b>-object to write HTTP-requests or
  '''          responses to file.</remarks>
  Public Class KsHttpLogger : Implements IDisposable

    ''' <summary>Datetime-format for date- and time of <see cref="KsSvrLoggerBase">logger</see></summary>
    Private Const cFmtDate As String = "dd/MM/yyyy HH:mm:ss.fff"


    ''' <summary>
    ''' Receives only this object's own errors, traces and timings; the HTTP lines go to the log
    ''' file. LogEngSvr and LogEngine are passed straight through to this wrapper.
    ''' </summary>
    Private _Logger As KsCombinedLogWrapper
    Private _FileInterv As KsLogFileChangeInverv
    Private _LogName As String
    Private _DI As IO.DirectoryInfo

    ''' <summary>
    ''' Keeps the current target file and is replaced only when the computed name changes.
    ''' </summary>
    Private _FI As IO.FileInfo
    ''' <summary>
    ''' Open only inside a write call. It is Nothing between entries because CloseFile resets it.
    ''' </summary>
    Private _FS As IO.FileStream
    Private _FileBaseName As String
    Private _FileExtension As String
    ''' <summary>
    ''' Milliseconds; FileOpenWait keeps the value at 100 or more.
    ''' </summary>
    Private _OpenWait As Integer

    Private _WriteRequests As Boolean
    Private _WriteResponse As Boolean
    ''' <summary>
    ''' 0 is off, 1 writes the request line of a failed exchange, and 2 writes the request and
    ''' response lines. The property clamps values to this range.
    ''' </summary>
    Private _WriteReqstErr As Integer
    Private _DataHasHex As Boolean
    ''' <summary>
    ''' Used as a set: key and value are the same method.
    ''' </summary>
    Private _LogMethod As Dictionary(Of KsHttpMethods, KsHttpMethods)
    ''' <summary>
    ''' True makes the list exclude (blacklist) and False logs only listed entries (whitelist). The
    ''' host and link flags work the same way.
    ''' </summary>
    Private _LogMthdsExcl As Boolean
    ''' <summary>
    ''' Keys are the upper-cased names for case-insensitive lookup, and values keep the spelling as
    ''' first added.
    ''' </summary>
    Private _LogHosts As Dictionary(Of String, String)
    Private _LogHostsExcl As Boolean
    ''' <summary>
    ''' Values are the patterns as added. LogRequestLink matches them case-insensitively, with "*"
    ''' at one end as a wildcard.
    ''' </summary>
    Private _LogLinks As Dictionary(Of String, String)
    Private _LogLinksExcl As Boolean
    ''' <summary>
    ''' GetBytes never adds a byte-order mark, so each entry is appended as plain UTF-8 bytes.
    ''' </summary>
    Private _Enc As Text.UTF8Encoding

    'helpers
    Private _CI As Globalization.CultureInfo
    Private _DtaHdl As KsStdInstHelper
    Private _InProgress As Boolean


    ''' <summary>Public (available) constructor for creating a new <see cref="KsHttpLogger">Http-Logger-object</see></summary>
    Public Sub New()

      'set defaults
      _Logger = New KsCombinedLogWrapper
      _FileInterv = KsLogFileChangeInverv.Daily
      _LogName = String.Empty
      _DI = Nothing
      _FI = Nothing
      _FS = Nothing
      _FileBaseName = String.Empty
      _FileExtension = ".TXT"
      _OpenWait = 1500
      _WriteRequests = True
      _WriteResponse = False
      _WriteReqstErr = 0
      _DataHasHex = False
      _LogMethod = New Dictionary(Of KsHttpMethods, KsHttpMethods)
      _LogMthdsExcl = True
      _LogHosts = New Dictionary(Of String, String)
      _LogHostsExcl = True
      _LogLinks = New Dictionary(Of String, String)
      _LogLinksExcl = True
      _Enc = New Text.UTF8Encoding

      'init helpers
      _CI = Globalization.CultureInfo.GetCultureInfo("de-DE")
      _DtaHdl = New KsStdInstHelper
      _InProgress = False

    End Sub


    ''' <summary>The used svr-logger-object</summary>
    ''' <remarks>May <b>nothing</b> or an Svr-logger is set.<br/>
    '''          When set, that logger is then used for all logging actions for this function-object.</remarks>
    Public Property LogEngSvr As KsSvrLoggerBase
      Get
        Return _Logger.LogServer
      End Get
      Set
        _Logger.LogServer = Value
      End Set
    End Property


    ''' <summary>The used app-logger-object</summary>
    ''' <remarks>May <b>nothing</b> or an App-logger is set.<br/>
    '''          When set, that logger is then used for all logging actions for this function-object.</remarks>
    Public Property LogEngine As KsSimpleAppLogger
      Get
        Return _Logger.LogEngine
      End Get
      Set
        _Logger.LogEngine = Value
      End Set
    End Property


    ''' <summary>Determines if general request-informations will be written to the log-files</summary>
    ''' <remarks>General information of requests will be saved defaultwise, 
    '''          set to <b>false</b> to suppress that logging function.</remarks>
    Public Property LogRequestItems As Boolean
      Get
        Return _WriteRequests
      End Get
      Set
        _WriteRequests = Value
      End Set
    End Property


    ''' <summary>Determines depending on response-codes of the response by requests-informations will be written to the log-files</summary>
    ''' <value>Value between 0..2<br/>
    '''        0 - ignores this setting<br/>
    '''        1 - logs the request-information of failed requests<br/>
    '''        2 - logs additionaly to 1 the response-information</value>
    Public Property LogRequestItemsOnError As Integer
      Get
        Return _WriteReqstErr
      End Get
      Set
        ' Out-of-range values are clamped, not rejected: -1 becomes 0 and 5 becomes 2.
        Select Case Value
          Case Is < 0
            Value = 0
          Case Is > 2
            Value = 2
        End Select
        _WriteReqstErr = Value
      End Set
    End Property


    ''' <summary>Determines if general response-informations will be writen to the log-files</summary>
    ''' <remarks><b>Useful for detailed analysis of internal processing times</b><br/>
    '''          By default <b>false</b>, activate with setting to <b>true</b>.</remarks>
    Public Property LogResponseItems As Boolean
      Get
        Return _WriteResponse
      End Get
      Set
        _WriteResponse = Value
      End Set
    End Property


    ''' <summary>Determines if data is written as hex-string or as Base64-string</summary>
    ''' <remarks>To improve reading the data part of a request or response
    '''          can written to log-file as hex-char-string.<br/>
    '''          By default it is set to <b>false</b> (Base64).</remarks>
    Public Property DataAsHexString As Boolean
      Get
        Return _DataHasHex
      End Get
      Set
        _DataHasHex = Value
      End Set
    End Property


    ''' <summary>The base of a filename</summary>
    ''' <value>May <b>nothing</b> or a valid string</value>
    ''' <remarks>This base-name will <b>prefixed</b> to the logfile-name.</remarks>
    Public Property FileBaseName As String
      Get
        Return _FileBaseName
      End Get
      Set
        ' Concatenating with String.Empty turns Nothing into an empty string. Unlike LogName and
        ' FileExtension, the value is not trimmed.
        _FileBaseName = String.Empty & Value
      End Set
    End Property


    ''' <summary>The final part of a filename, indicates the type of content</summary>
    ''' <value>May <b>nothing</b> or a valid string</value>
    ''' <remarks>Indicates the type of contents, e.g. ".TXT".<br/>
    '''          When set to <b>nothing</b> or an empty string, ".TXT" is used.</remarks>
    Public Property FileExtension As String
      Get
        Return _FileExtension
      End Get
      Set
        ' Nothing or blank text falls back to ".TXT". No dot is inserted, so the value is appended
        ' directly after the time part of the name.
        Value = (String.Empty & Value).Trim
        If (String.IsNullOrEmpty(Value)) Then Value = ".TXT"
        _FileExtension = Value
      End Set
    End Property


    ''' <summary>Indicates how long the function tries to open the log-file</summary>
    ''' <value>values of 100 and above<br/>
    '''        default value is 1500</value>
    ''' <remarks>Specified in milliseconds<br/>
    '''          Values smaller than 100 will be set to 100.</remarks>
    Public Property FileOpenWait As Integer
      Get
        Return _OpenWait
      End Get
      Set
        ' Raised to 100 when lower, so 50 becomes 100. There is no upper bound.
        If (Value < 100) Then Value = 100
        _OpenWait = Value
      End Set
    End Property


    ''' <summary>set or get the interval when log-file should be changed</summary>
    Public Property FileInterval As KsLogFileChangeInverv
      Get
        Return _FileInterv
      End Get
      Set
        _FileInterv = Value
      End Set
    End Property


    ''' <summary>The name for the current log-file</summary>
    ''' <value>Contains the current settings, may empty if no name was set before</value>
    ''' <remarks>Values of an empty strings ore nothing means, no extra name will be set.<br/>
    '''          The current value provides by this property.</remarks>
    Public Property LogName As String
      Get
        Return _LogName
      End Get
      Set
        ' Only passed to GetSourceName for the internal logger's messages; it does not affect the
        ' file name.
        _LogName = (String.Empty & Value).Trim
      End Set
    End Property


    ''' <summary>The directory the log-files are written to</summary>
    ''' <value>An valid string for a directory.</value>
    ''' <remarks>When the value is an invalid pathname, the directory is <b>nothing</b>.<br/>
    '''          Value can contain only disk-name (e.g. C:\)<br/>
    '''          Value can contain disk-name and path without filename</remarks>
    Public Property DirectoryName As String
      Get
        If (_DI Is Nothing) Then Return String.Empty
        Return _DI.FullName
      End Get
      Set
        Value = (String.Empty & Value).Trim

        Try
          ' DirectoryInfo throws on an empty or malformed path, which leaves _DI Nothing. A
          ' relative path is resolved against the current directory at the moment it is set.
          _DI = New IO.DirectoryInfo(Value)
        Catch ex As Exception
          _DI = Nothing
        End Try
      End Set
    End Property


    ''' <summary>Set or get the directory which is used to write the files</summary>
    Public Property Directory As IO.DirectoryInfo
      Get
        Return _DI
      End Get
      Set
        _DI = Value
      End Set
    End Property


    ''' <summary>Adds a HttpMethod to the logging engine filter elements</summary>
    ''' <param name="Method">A filter element as HttpMethod which is to add to the filter list</param>
    ''' <returns><b>True</b> when added, <b>False</b> on any error</returns>
    Public Function AddFilterMethod(ByVal Method As KsHttpMethods) As Boolean

      'init
      Try
        AddFilterMethod = True
        With _LogMethod
          ' Adding a method already in the list still returns True, and removing one that is not
          ' listed also returns True.
          If (Not .ContainsKey(Method)) Then .Add(Method, Method)
        End With
      Catch ex As Exception
        AddFilterMethod = False
      End Try

    End Function


    ''' <summary>Remove a HttpMethod from the logging engine filter elements</summary>
    ''' <param name="Method">A filter element as HttpMethod which is to removed from the filter list</param>
    ''' <returns><b>True</b> when removed, <b>False</b> on any error</returns>
    Public Function RemoveFilterMethod(ByVal Method As KsHttpMethods) As Boolean

      'init
      Try
        RemoveFilterMethod = True
        With _LogMethod
          If (.ContainsKey(Method)) Then .Remove(Method)
        End With
      Catch ex As Exception
        RemoveFilterMethod = False
      End Try

    End Function


    ''' <summary>Remove all filter elements for HttpMethods</summary>
    Public Sub ClearFilterMethods()

      'init
      Try
        _LogMethod.Clear()
      Catch ex As Exception
      End Try

    End Sub


    ''' <summary>The logger-engine expects the filter elements of HttpMethods as blacklist or whitelist</summary>
    Public Property FilterAsExcludeMethods As Boolean
      Get
        Return _LogMthdsExcl
      End Get
      Set
        _LogMthdsExcl = Value
      End Set
    End Property


    ''' <summary>Adds a hosts-name to the logging engine filter elements</summary>
    ''' <param name="Host">A filter element as Hostname which is to add to the filter list</param>
    ''' <returns><b>True</b> when added, <b>False</b> when the name is empty or on any error</returns>
    Public Function AddFilterHosts(ByVal Host As String) As Boolean

      'init
      Try
        AddFilterHosts = True
        Host = (String.Empty & Host).Trim
        If (String.IsNullOrEmpty(Host)) Then
          AddFilterHosts = False
          Exit Function
        End If
        With _LogHosts
          ' Keyed upper-case, so "Host1" and "HOST1" are one entry, and the first spelling added
          ' is kept as the value.
          If (Not .ContainsKey(Host.ToUpper)) Then .Add(Host.ToUpper, Host)
        End With
      Catch ex As Exception
        AddFilterHosts = False
      End Try

    End Function


    ''' <summary>Remove a hosts-name from the logging engine filter elements</summary>
    ''' <param name="Host">A filter element as hostname which is to removed from the filter list</param>
    ''' <returns><b>True</b> when removed, <b>False</b> when the name is empty or on any error</returns>
    Public Function RemoveFilterHosts(ByVal Host As String) As Boolean

      'init
      Try
        RemoveFilterHosts = True
        Host = (String.Empty & Host).Trim
        If (String.IsNullOrEmpty(Host)) Then
          RemoveFilterHosts = False
          Exit Function
        End If
        With _LogHosts
          If (.ContainsKey(Host.ToUpper)) Then .Remove(Host.ToUpper)
        End With
      Catch ex As Exception
        RemoveFilterHosts = False
      End Try

    End Function


    ''' <summary>Remove all filter elements for hosts</summary>
    Public Sub ClearFilterHosts()

      'init
      Try
        _LogHosts.Clear()
      Catch ex As Exception
      End Try

    End Sub

    ''' <summary>The logger-engine expects the filter elements of hosts as blacklist or whitelist</summary>
    Public Property FilterAsExcludeHosts As Boolean
      Get
        Return _LogHostsExcl
      End Get
      Set
        _LogHostsExcl = Value
      End Set
    End Property


    ''' <summary>Adds a link-information to the logging engine filter elements</summary>
    ''' <param name="Link">A filter element as Link which is to add to the filter list</param>
    ''' <returns><b>True</b> when added, <b>False</b> when the link is empty or on any error</returns>
    Public Function AddFilterLinks(ByVal Link As String) As Boolean

      'init
      Try
        AddFilterLinks = True
        Link = (String.Empty & Link).Trim
        If (String.IsNullOrEmpty(Link)) Then
          AddFilterLinks = False
          Exit Function
        End If
        With _LogLinks
          ' As with hosts: trimmed, keyed upper-case, first spelling kept. Wildcards are not
          ' checked here.
          If (Not .ContainsKey(Link.ToUpper)) Then .Add(Link.ToUpper, Link)
        End With
      Catch ex As Exception
        AddFilterLinks = False
      End Try

    End Function


    ''' <summary>Remove a Link-information from the logging engine filter elements</summary>
    ''' <param name="Link">A filter element as link which is to removed from the filter list</param>
    ''' <returns><b>True</b> when removed, <b>False</b> when the link is empty or on any error</returns>
    Public Function RemoveFilterLinks(ByVal Link As String) As Boolean

      'init
      Try
        RemoveFilterLinks = True
        Link = (String.Empty & Link).Trim
        If (String.IsNullOrEmpty(Link)) Then
          RemoveFilterLinks = False
          Exit Function
        End If
        With _LogLinks
          If (.ContainsKey(Link.ToUpper)) Then .Remove(Link.ToUpper)
        End With
      Catch ex As Exception
        RemoveFilterLinks = False
      End Try

    End Function


    ''' <summary>Remove all filter elements for links</summary>
    Public Sub ClearFilterLinks()

      'init
      Try
        _LogLinks.Clear()
      Catch ex As Exception
      End Try

    End Sub


    ''' <summary>The logger-engine expects the filter elements of links as blacklist or whitelist</summary>
    Public Property FilterAsExcludeLinks As Boolean
      Get
        Return _LogLinksExcl
      End Get
      Set
        _LogLinksExcl = Value
      End Set
    End Property


    ''' <summary>Indicates if object in use</summary>
    ''' <value><b>True</b> objects function (nearly all) in progress<br/>
    '''        <b>False</b> no functionality in progress</value>
    Public ReadOnly Property InProgress As Boolean
      Get
        Return _InProgress
      End Get
    End Property


    ''' <summary>Writes an Logline for a KsHttpRequest-object to the log-files</summary>
    ''' <param name="Request">The <see cref="KsHttpRequest">KsHttp-request-Object</see> to write
    ''' <br/></param>
    ''' <param name="LogDate">The DateTime to set for the logline</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error
    ''' <br/></returns>
    ''' <remarks>Use this when only the KsHttp-request is known.<br/>
    '''          In cases of problems, the <see cref="LogEngSvr">logger</see> will be used for additionally informations.</remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function WriteRequest(ByVal Request As KsHttpRequest, ByVal LogDate As Date) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)
      Dim waStart As Date = Date.UtcNow

      Try

        'init
        WriteRequest = True
        ' Finally resets _InProgress and records the timing on every exit, including the early
        ' Exit Function and Return paths below.
        _InProgress = True

        'check
        If (Not _WriteRequests) Then
          WriteRequest = True
          Exit Function
        End If

        If (Request Is Nothing) Then
          _Logger.AddError("No valid request-object", srcName)
          WriteRequest = False
          Exit Function
        End If
        ' Unknown methods are still logged; this message is the only trace of them.
        If (Request.Method = KsHttpMethods.Unknown) Then _Logger.AddSysMsg("unknown HTTP-method", srcName)
        ' A line rejected by the filters counts as success, not as a failure.
        If (Not LogRequestLink(Request.CtrlUri, Request.Host, Request.Method)) Then Return True

        'get data
        Dim dta() As Byte = Nothing
        Dim hexstr As String = String.Empty
        Dim DataTag As String
        Dim prefix As String


        'get date and start text
        LogDate = GetLogDate(Request, LogDate)
        ' The fixed de-DE culture makes the "/" in cFmtDate the culture's date separator, so days
        ' appear as dd.MM.yyyy on every machine. PadRight only pads and never truncates, so values
        ' longer than 48, 16, 40 or 11 characters push the later columns to the right.
        prefix = "RQST - " & LogDate.ToString(cFmtDate, _CI) & " UTC - " & _
                        Request.EndpointLocal.PadRight(48) & " - " & _
                        Request.EndpointRemote.PadRight(48) & " - " & _
                        Request.Method.ToString.PadRight(16) & " - " & _
                        Request.HandlingID.PadRight(40) & " - " & _
                        Request.ContentLenI32.ToString.PadRight(11) & _
                        " - ContentType:" & Request.ContentType & _
                        " - Host:" & Request.Host & _
                        " - Agent:" & Request.CtrlUsedProgram & _
                        " - URI:" & Request.CtrlUri & _
                        " - "

        'get body
        If (Not Request.GetPayLoad(dta)) Then
          _Logger.AddError("Can not read data from request-item!", srcName)
          WriteRequest = False
          Exit Function
        End If

        DataTag = String.Empty
        If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
        ' The DataHEX:/DataB64: label is always written, but the body is encoded only for a
        ' positive length, so an empty body leaves the bare label. For 1,000 bytes, hex gives
        ' 2,000 characters and Base64 gives 1,336 (4 per started group of 3 bytes).
        If (Request.ContentLenI32 > 0) Then
          If (_DataHasHex) Then
            If (Not _DtaHdl.DataToHexStr(dta, False, hexstr)) Then
              _Logger.AddError("Can not generate data as hex-string!", srcName)
              WriteRequest = False
              Exit Function
            End If
          Else
            ' Convert.ToBase64String inserts no line breaks, so a Base64 body stays on the entry's
            ' one line.
            hexstr = Convert.ToBase64String(dta)
          End If
        End If

        ' Each entry ends with a single CrLf and is UTF-8 encoded, then handed to WriteData as one
        ' block.
        prefix = prefix & DataTag & hexstr & vbCrLf

        'write log
        If (OpenFile) Then

          If (WriteData(_Enc.GetBytes(prefix))) Then
            CloseFile()
            WriteRequest = True
          Else
            _Logger.AddError("Can not write entrydata!", srcName)
            CloseFile()
            WriteRequest = False
          End If
        Else
          _Logger.AddError("Can not open log-file!", srcName)
          WriteRequest = False
        End If

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        WriteRequest = False
      Finally
        _Logger.AddTimeMeasure(waStart, Date.UtcNow, "Write REQUEST-data", srcName)
        _InProgress = False
      End Try

    End Function


    ''' <summary>Writes an Logline for a KsHttpResponse-object to the log-files</summary>
    ''' <param name="Response">The <see cref="KsHttpResponse">KsHttpResponse-object</see> to write
    ''' <br/></param>
    ''' <param name="LogDate">The DateTime to set for the logline</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error
    ''' <br/></returns>
    ''' <remarks>Use this when only the KsHttp-response is known.<br/>
    '''          The log-line will hold only limited informations.<br/>
    '''          In cases of problems, the <see cref="LogEngSvr">logger</see> will be used for additionally informations.</remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function WriteResponse(ByVal Response As KsHttpResponse, ByVal LogDate As Date) As Boolean

      ' Synchronized locks on this instance and the lock is reentrant, so calling the other
      ' synchronized overload from here does not block.
      Return WriteResponse(Response, Nothing, LogDate)

    End Function


    ''' <summary>Writes an Logline for KsHttpResponse- and the Request-object to the log-files</summary>
    ''' <param name="Response">The <see cref="KsHttpResponse">KsHttpResponse-object</see> to write
    ''' <br/></param>
    ''' <param name="Request">The related <see cref="KsHttpRequest">KsHttpRequest-object</see> to write
    ''' <br/></param>
    ''' <param name="LogDate">The DateTime to set for the logline</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error
    ''' <br/></returns>
    ''' <remarks>Use this when the response and the related request is known.<br/>
    '''          In cases of problems, the <see cref="LogEngSvr">logger</see> will be used for additionally informations.</remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function WriteResponse(ByVal Response As KsHttpResponse, _
                                  ByVal Request As KsHttpRequest, _
                                  ByVal LogDate As Date) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)
      Dim waStart As Date = Date.UtcNow

      Try

        'init
        WriteResponse = True
        _InProgress = True

        'check
        If (Not (_WriteResponse Or (Response.StatusCode < 200 Or Response.StatusCode > 299))) Then
          WriteResponse = True
          Exit Function
        End If
        ' With error logging on, a non-2xx response that passed the check above goes to
        ' WriteErrorLog as ERIN/EROT lines instead of a RESP line. The link filters are not
        ' applied on that path.
        If ((_WriteReqstErr > 0) And (Response.StatusCode < 200 Or Response.StatusCode > 299)) Then
          ' WriteErrorLog needs the request. When called from the overload without a request, it
          ' logs "No request-item" and returns False.
          WriteResponse = WriteErrorLog(Request, Response, LogDate)
          Exit Function
        End If

        'check response and link
        Dim hostName As String = "not available"
        Dim methodName As String = "not available"
        Dim ctrlUri As String = "not available"
        Dim QryPos As Integer

        If (Response Is Nothing) Then
          _Logger.AddError("No valid Response-object", srcName)
          WriteResponse = False
          Exit Function
        End If

        Dim allow As Boolean = True
        ' Filters are applied only when the request is known. Without it, every response that
        ' reaches here is written, with "not available" for method, host and URI.
        If (Request IsNot Nothing) Then
          allow = LogRequestLink(Request.CtrlUri, Request.Host, Request.Method)
          methodName = Request.Method.ToString
          hostName = Request.Host
          ctrlUri = Request.CtrlUri
          ' The RESP line shows the URI without its query, so "/a/b?x=1" becomes "/a/b". A "?" at
          ' index 0 is left in place.
          QryPos = ctrlUri.IndexOf("?")
          If (QryPos > 0) Then ctrlUri = ctrlUri.Substring(0, QryPos)
        End If
        methodName = methodName
        If (Not allow) Then Return True

        'get data
        Dim dta() As Byte = Nothing
        Dim hexstr As String
        Dim DataTag As String
        Dim prefix As String

        'get date and start text
        LogDate = GetLogDate(Response, LogDate)
        ' The columns match the RQST line up to URI. Code, padded to 4 characters, and Msg follow.
        prefix = "RESP - " & LogDate.ToString(cFmtDate, _CI) & " UTC - " & _
                        Response.EndpointLocal.PadRight(48) & " - " & _
                        Response.EndpointRemote.PadRight(48) & " - " & _
                        methodName.PadRight(16) & " - " & _
                        Response.HandlingID.PadRight(40) & " - " & _
                        Response.ContentLenI32.ToString.PadRight(11) & _
                        " - ContentType:" & Response.ContentType & _
                        " - Host:" & hostName & _
                        " - Agent:" & Response.CtrlUsedProgram & _
                        " - URI:" & ctrlUri & _
                        " - Code:" & Response.StatusCode.ToString.PadRight(4) & _
                        " - Msg:" & Response.StatusMsg & _
                        " - "

        'get body
        If (Not Response.GetPayLoad(dta)) Then
          _Logger.AddError("Can not read data from response-item!", srcName)
          WriteResponse = False
          Exit Function
        End If

        hexstr = String.Empty
        DataTag = String.Empty
        If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
        If (Response.ContentLenI32 > 0) Then
          If (_DataHasHex) Then
            If (Not _DtaHdl.DataToHexStr(dta, False, hexstr)) Then
              _Logger.AddError("Can not generate data as hex-string!", srcName)
              WriteResponse = False
              Exit Function
            End If
          Else
            hexstr = Convert.ToBase64String(dta)
          End If
        End If

        prefix = prefix & DataTag & hexstr & vbCrLf

        'write log
        If (OpenFile) Then

          If (WriteData(_Enc.GetBytes(prefix))) Then
            CloseFile()
            WriteResponse = True
          Else
            _Logger.AddError("Can not write entrydata!", srcName)
            CloseFile()
            WriteResponse = False
          End If
        Else
          _Logger.AddError("Can not open log-file!", srcName)
          WriteResponse = False
        End If

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        WriteResponse = False
      Finally
        _Logger.AddTimeMeasure(waStart, Date.UtcNow, "Write REQUEST-data", srcName)
        _InProgress = False
      End Try

    End Function


    ''' <summary>Writes an Logline for KsHttpRequest- or -response-informations to the log-files</summary>
    ''' <param name="MethodID">The HttpMethod</param>
    ''' <param name="StatusCode">The statuscode when the logline provides a response</param>
    ''' <param name="StatusMsg">The statusmessage when the logline provides a response</param>
    ''' <param name="Host">The target of the request or response</param>
    ''' <param name="URI">The requested pathname in the target</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error</returns>
    ''' <remarks>Use this when only the KsHttp-information is known.<br/>
    '''          On problems the log should be handled via the internal-server-logging engine.</remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function WriteLogEntry(ByVal AsResponse As Boolean, ByVal LogDate As Date, _
                                  ByVal EndpointLoc As String, ByVal EndpointRem As String, _
                                  ByVal MethodID As KsHttpMethods, ByVal HandlingID As String, _
                                  ByVal ContentLen As Int64, ByVal ContentType As String, _
                                  ByVal Host As String, ByVal URI As String, ByVal AgentServer As String, _
                                  ByVal StatusCode As Integer, ByVal StatusMsg As String, _
                                  ByVal PayLoadBin() As Byte) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)
      Dim waStart As Date = Date.UtcNow

      Try
        'init
        WriteLogEntry = True
        _InProgress = True

        'check
        Dim allow As Boolean = True
        ' A filtered entry returns True without writing, before the request/response switch is
        ' checked.
        allow = LogRequestLink(URI, Host, MethodID)
        If (Not allow) Then
          WriteLogEntry = True
          Exit Function
        End If

        Dim hostName As String = "not available"
        Dim methodName As String = "not available"
        Dim ctrlUri As String = "not available"
        Dim QryPos As Integer
        Dim reqOrResp As String = String.Empty

        If (AsResponse) Then
          ' Unlike WriteResponse, this ignores LogRequestItemsOnError. A response line is written
          ' when response logging is on or the status is outside 200 to 299: a 404 always, a 200
          ' only with LogResponseItems.
          If (Not (_WriteResponse Or ((StatusCode < 200 Or StatusCode > 299)))) Then
            WriteLogEntry = True
            Exit Function
          End If
          reqOrResp = "RESP - " & LogDate.ToString(cFmtDate, _CI) & " UTC - "
        Else 'request
          If (Not _WriteRequests) Then
            WriteLogEntry = True
            Exit Function
          End If
          reqOrResp = "RQST - " & LogDate.ToString(cFmtDate, _CI) & " UTC - "
        End If

        methodName = MethodID.ToString
        hostName = Host
        ctrlUri = URI
        QryPos = ctrlUri.IndexOf("?")
        If (QryPos > 0) Then ctrlUri = ctrlUri.Substring(0, QryPos)
        methodName = methodName

        'get date and start text
        LogDate = GetLogDate(Nothing, LogDate)
        ' EndpointLoc, EndpointRem and HandlingID must not be Nothing, nor URI above: PadRight or
        ' IndexOf on Nothing throws, and the call returns False through the catch. ContentType,
        ' Host, AgentServer and StatusMsg may be Nothing and then show as empty text.
        reqOrResp = reqOrResp & EndpointLoc.PadRight(48) & " - " & _
                                EndpointRem.PadRight(48) & " - " & _
                                methodName.PadRight(16) & " - " & _
                                HandlingID.PadRight(40) & " - " & _
                                ContentLen.ToString.PadRight(11) & _
                                " - ContentType:" & ContentType & _
                                " - Host:" & Host & _
                                " - Agent:" & AgentServer & _
                                " - URI:" & URI & _
                                " - "

        ' Code and Msg are added only for responses. The code is padded to 4 characters, giving
        ' "404 " for example.
        If (AsResponse) Then reqOrResp = reqOrResp & "Code:" & StatusCode.ToString.PadRight(4) & _
                                                         " - Msg:" & StatusMsg & _
                                                         " - "

        Dim hexstr As String = String.Empty
        Dim DataTag As String = String.Empty
        If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
        If (ContentLen > 0) Then

          ' A positive ContentLen requires a non-empty PayLoadBin, and the whole array is encoded
          ' whatever its length. With ContentLen 0, any array passed in is ignored.
          If (PayLoadBin Is Nothing OrElse PayLoadBin.Length = 0) Then
            _Logger.AddError("No data pased to function even contentlength is set!", srcName)
            WriteLogEntry = False
            Exit Function
          End If

          If (_DataHasHex = True) Then
            If (Not _DtaHdl.DataToHexStr(PayLoadBin, False, hexstr)) Then
              _Logger.AddError("Can not generate data as hex-string!", srcName)
              WriteLogEntry = False
              Exit Function
            End If
          Else
            hexstr = Convert.ToBase64String(PayLoadBin)
          End If
        End If

        'complete line
        reqOrResp = reqOrResp & DataTag & hexstr & vbCrLf

        'write log
        If (OpenFile) Then
          If (WriteData(_Enc.GetBytes(reqOrResp))) Then
            CloseFile()
            WriteLogEntry = True
          Else
            _Logger.AddError("Can not write entrydata!", srcName)
            CloseFile()
            WriteLogEntry = False
          End If
        Else
          _Logger.AddError("Can not open log-file!", srcName)
          WriteLogEntry = False
        End If

        Exit Function

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        WriteLogEntry = False
      Finally
        _Logger.AddTimeMeasure(waStart, Date.UtcNow, "Write REQUEST-data", srcName)
        _InProgress = False
      End Try

    End Function


    ''' <summary>Writes an Logline for a failed request (response != success) log to the log-files</summary>
    ''' <param name="LogDate">Indicates the (datetime of the request)</param>
    ''' <param name="EndpointLoc">Indicates the (server/request is handled by)</param>
    ''' <param name="EndpointRem">Indicates the (client/request is get)</param>
    ''' <param name="MethodID">Indicates the (method of the failed request)</param>
    ''' <param name="HandlingID">Indicates the (ID of the failed request)</param>
    ''' <param name="ContentLen">Indicates the (ContentLen of the failed request)</param>
    ''' <param name="ContentType">Indicates the (ContentType of the failed request)</param>
    ''' <param name="Host">Indicates the (host of the failed request)</param>
    ''' <param name="URI">Indicates the (URI of the failed request)</param>
    ''' <param name="Agent">Indicates the (server-Programm which is asked by the failed request)</param>
    ''' <param name="PayLoadBin">The (Body of the failed request)</param>
    ''' <param name="SvrContentLen">Indicates the (ContentLen of the failed response)</param>
    ''' <param name="SvrContentType">Indicates the (ContentType of the failed response)</param>
    ''' <param name="ServerProg">Indicates the (Response-Server-Prog)</param>
    ''' <param name="StatusCode">What says (StatusCode)</param>
    ''' <param name="StatusMsg">What says (StatusMsg)</param>
    ''' <param name="SvrPayLoadBin">The (Body of the failed response)</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error</returns>
    ''' <remarks>On problems the <see cref="LogEngSvr">logger</see> will be used for additionally informations.</remarks>
    Public Function WriteErrEntry(ByVal LogDate As Date, _
                                          ByVal EndpointLoc As String, ByVal EndpointRem As String, _
                                          ByVal MethodID As KsHttpMethods, ByVal HandlingID As String, _
                                          ByVal ContentLen As Int64, ByVal ContentType As String, _
                                          ByVal Host As String, ByVal URI As String, ByVal Agent As String, _
                                          ByVal PayLoadBin() As Byte, _
                                          ByVal SvrContentLen As Int64, ByVal SvrContentType As String, _
                                          ByVal ServerProg As String, _
                                          ByVal StatusCode As Integer, ByVal StatusMsg As String, _
                                          ByVal SvrPayLoadBin() As Byte) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)
      Dim waStart As Date = Date.UtcNow

      Try
        'init
        WriteErrEntry = True
        _InProgress = True

        'check
        If (_WriteReqstErr = 0) Then
          WriteErrEntry = True
          Exit Function
        End If
        ' Only 200 to 299 count as success, so 101, 304 and 404 all produce error lines.
        If (StatusCode > 199 And StatusCode < 300) Then
          WriteErrEntry = True
          Exit Function
        End If

        'get date and start text
        LogDate = GetLogDate(Nothing, LogDate)
        ' ERIN carries the request side with the URI as passed. The EROT line below carries the
        ' response side with the query removed.
        Dim reqOrResp As String = "ERIN - " & LogDate.ToString(cFmtDate, _CI) & " UTC - " & _
                EndpointLoc.PadRight(48) & " - " & _
                EndpointRem.PadRight(48) & " - " & _
                MethodID.ToString.PadRight(16) & " - " & _
                HandlingID.PadRight(40) & " - " & _
                ContentLen.ToString.PadRight(11) & _
                " - ContentType:" & ContentType & _
                " - Host:" & Host & _
                " - Agent:" & Agent & _
                " - URI:" & URI & _
                " - "

        'bodies
        Dim hexstr As String = String.Empty
        Dim DataTag As String = String.Empty
        If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
        If (ContentLen > 0) Then

          'check
          If (PayLoadBin Is Nothing OrElse PayLoadBin.Length <= 0) Then
            _Logger.AddError("No inputdata pased to function even contentlength is set!", srcName)
            WriteErrEntry = False
            Exit Function
          End If

          If (_DataHasHex = True) Then
            If (Not _DtaHdl.DataToHexStr(PayLoadBin, False, hexstr)) Then
              _Logger.AddError("Can not generate data as hex-string!", srcName)
              WriteErrEntry = False
              Exit Function
            End If
          Else
            hexstr = Convert.ToBase64String(PayLoadBin)
          End If
        End If

        'complete line
        reqOrResp = reqOrResp & DataTag & hexstr & vbCrLf

        'write log
        If (OpenFile) Then
          If (WriteData(_Enc.GetBytes(reqOrResp))) Then
            CloseFile()
          Else
            _Logger.AddError("Can not write entrydata!", srcName)
            CloseFile()
            WriteErrEntry = False
            Exit Function
          End If
        Else
          _Logger.AddError("Can not open log-file!", srcName)
          WriteErrEntry = False
          Exit Function
        End If

        'next bec. added additional entrys
        If (_WriteReqstErr = 2) Then

          'init
          Dim hostName As String = "not available"
          Dim methodName As String = "not available"
          Dim ctrlUri As String = "not available"
          Dim QryPos As Integer

          'get additional data
          methodName = MethodID.ToString
          hostName = Host
          ctrlUri = URI
          QryPos = ctrlUri.IndexOf("?")
          If (QryPos > 0) Then ctrlUri = ctrlUri.Substring(0, QryPos)

          'get date and start text
          reqOrResp = "EROT - " & LogDate.ToString(cFmtDate, _CI) & " UTC - " & _
                          EndpointLoc.PadRight(48) & " - " & _
                          EndpointRem.PadRight(48) & " - " & _
                          methodName.PadRight(16) & " - " & _
                          HandlingID.PadRight(40) & " - " & _
                          SvrContentLen.ToString.PadRight(11) & _
                          " - ContentType:" & SvrContentType & _
                          " - Host:" & hostName & _
                          " - Agent:" & ServerProg & _
                          " - URI:" & ctrlUri & _
                          " - Code:" & StatusCode.ToString.PadRight(4) & _
                          " - Msg:" & StatusMsg & _
                          " - "

          hexstr = String.Empty
          DataTag = String.Empty
          If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
          ' The response body follows the same rule as the request body, using SvrContentLen and
          ' SvrPayLoadBin.
          If (SvrContentLen > 0) Then

            If (SvrPayLoadBin Is Nothing OrElse SvrPayLoadBin.Length = 0) Then
              _Logger.AddError("No inputdata pased to function even contentlength is set!", srcName)
              WriteErrEntry = False
              Exit Function
            End If


            If (_DataHasHex) Then
              If (Not _DtaHdl.DataToHexStr(SvrPayLoadBin, False, hexstr)) Then
                _Logger.AddError("Can not generate data as hex-string!", srcName)
                WriteErrEntry = False
                Exit Function
              End If
            Else
              hexstr = Convert.ToBase64String(SvrPayLoadBin)
            End If
          End If

          'complete line
          reqOrResp = reqOrResp & DataTag & hexstr & vbCrLf

          'write log
          If (OpenFile) Then
            If (WriteData(_Enc.GetBytes(reqOrResp))) Then
              CloseFile()
              WriteErrEntry = True
            Else
              _Logger.AddError("Can not write entrydata!", srcName)
              CloseFile()
              WriteErrEntry = False
            End If
            Exit Function
          Else
            _Logger.AddError("Can not open log-file!", srcName)
            WriteErrEntry = False
            Exit Function
          End If
        End If

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        WriteErrEntry = False
      Finally
        _Logger.AddTimeMeasure(waStart, Date.UtcNow, "Write ERROR-data", srcName)
        _InProgress = False
      End Try

    End Function


    ''' <summary>Writes an Logline for a failed request log to the log-files (real KsHttpRequest and -response)</summary>
    ''' <param name="Request">The failed <see cref="KsHttpRequest">KsHttp-request-Object</see> to write
    ''' <br/></param>
    ''' <param name="Response">The related failed <see cref="KsHttpResponse">KsHttpResponse-object</see> to write
    ''' <br/></param>
    ''' <param name="LogDate">The DateTime to set for the logline</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error
    ''' <br/></returns>
    Private Function WriteErrorLog(ByVal Request As KsHttpRequest, ByVal Response As KsHttpResponse, ByVal LogDate As Date) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)
      Dim waStart As Date = Date.UtcNow

      Try
        'init
        WriteErrorLog = True
        _InProgress = True

        'check
        If (_WriteReqstErr = 0) Then
          WriteErrorLog = True
          Exit Function
        End If
        If (Request Is Nothing) Then
          _Logger.AddError("No request-item to write error-log!", srcName)
          WriteErrorLog = False
          Exit Function
        End If
        If (Response Is Nothing) Then
          _Logger.AddError("No response-item to write error-log!", srcName)
          WriteErrorLog = False
          Exit Function
        End If
        If (Response.StatusCode > 199 And Response.StatusCode < 300) Then
          WriteErrorLog = True
          Exit Function
        End If

        'get date and start text
        Dim entryDate As Date = GetLogDate(Request, LogDate)
        Dim reqOrResp As String = "ERIN - " & entryDate.ToString(cFmtDate, _CI) & " UTC - " & _
                    Request.EndpointLocal.PadRight(48) & " - " & _
                    Request.EndpointRemote.PadRight(48) & " - " & _
                    Request.Method.ToString.PadRight(16) & " - " & _
                    Request.HandlingID.PadRight(40) & " - " & _
                    Request.ContentLenI32.ToString.PadRight(11) & _
                    " - ContentType:" & Request.ContentType & _
                    " - Host:" & Request.Host & _
                    " - Agent:" & Request.CtrlUsedProgram & _
                    " - URI:" & Request.CtrlUri & _
                    " - "

        Dim dta() As Byte = Nothing
        Dim hexstr As String = String.Empty
        Dim DataTag As String
        ' The request body must be readable even when its content length is 0.
        If (Not Request.GetPayLoad(dta)) Then
          _Logger.AddError("Can not read data from request-item!", srcName)
          WriteErrorLog = False
          Exit Function
        End If

        DataTag = String.Empty
        If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
        If (Request.ContentLenI32 > 0) Then
          If (_DataHasHex) Then
            If (Not _DtaHdl.DataToHexStr(dta, False, hexstr)) Then
              _Logger.AddError("Can not generate data as hex-string!", srcName)
              WriteErrorLog = False
              Exit Function
            End If
          Else
            hexstr = Convert.ToBase64String(dta)
          End If
        End If

        reqOrResp = reqOrResp & DataTag & hexstr & vbCrLf


        'write log
        If (OpenFile) Then
          If (WriteData(_Enc.GetBytes(reqOrResp))) Then
            CloseFile()
          Else
            _Logger.AddError("Can not write entrydata!", srcName)
            CloseFile()
            WriteErrorLog = False
            Exit Function
          End If
        Else
          _Logger.AddError("Can not open log-file!", srcName)
          WriteErrorLog = False
          Exit Function
        End If

        'next bec. added additional entrys
        If (_WriteReqstErr = 2) Then
          'init
          Dim hostName As String = "not available"
          Dim methodName As String = "not available"
          Dim ctrlUri As String = "not available"
          Dim QryPos As Integer

          'get additional data
          methodName = Request.Method.ToString
          hostName = Request.Host
          ctrlUri = Request.CtrlUri
          QryPos = ctrlUri.IndexOf("?")
          If (QryPos > 0) Then ctrlUri = ctrlUri.Substring(0, QryPos)

          'get date and start text
          entryDate = GetLogDate(Response, LogDate)
          reqOrResp = "EROT - " & entryDate.ToString(cFmtDate, _CI) & " UTC - " & _
                          Response.EndpointLocal.PadRight(48) & " - " & _
                          Response.EndpointRemote.PadRight(48) & " - " & _
                          methodName.PadRight(16) & " - " & _
                          Response.HandlingID.PadRight(40) & " - " & _
                          Response.ContentLenI32.ToString.PadRight(11) & _
                          " - ContentType:" & Response.ContentType & _
                          " - Host:" & hostName & _
                          " - Agent:" & Request.CtrlUsedProgram & _
                          " - URI:" & ctrlUri & _
                          " - Code:" & Response.StatusCode.ToString.PadRight(4) & _
                          " - Msg:" & Response.StatusMsg & _
                          " - "

          dta = Nothing
          hexstr = String.Empty
          ' A failure from here on leaves the ERIN line already written and returns False.
          If (Not Response.GetPayLoad(dta)) Then
            _Logger.AddError("Can not read data from response-item!", srcName)
            WriteErrorLog = False
            Exit Function
          End If

          DataTag = String.Empty
          If (_DataHasHex) Then DataTag = "DataHEX:" Else DataTag = "DataB64:"
          If (Response.ContentLenI32 > 0) Then
            If (_DataHasHex) Then
              If (Not _DtaHdl.DataToHexStr(dta, False, hexstr)) Then
                _Logger.AddError("Can not generate data as hex-string!", srcName)
                WriteErrorLog = False
                Exit Function
              End If
            Else
              hexstr = Convert.ToBase64String(dta)
            End If
          End If

          reqOrResp = reqOrResp & DataTag & hexstr & vbCrLf

          'write log
          If (OpenFile) Then
            If (WriteData(_Enc.GetBytes(reqOrResp))) Then
              CloseFile()
              WriteErrorLog = True
            Else
              _Logger.AddError("Can not write entrydata!", srcName)
              CloseFile()
              WriteErrorLog = False
              Exit Function
            End If
          Else
            _Logger.AddError("Can not open log-file!", srcName)
            WriteErrorLog = False
            Exit Function
          End If
        End If

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        WriteErrorLog = False
      Finally
        _Logger.AddTimeMeasure(waStart, Date.UtcNow, "Write ERROR-data", srcName)
        _InProgress = False
      End Try

    End Function


    ''' <summary>Writes an Datapackage with Request- or -response-informations to the log-files</summary>
    ''' <param name="Data">The stream-data to write.<br/>
    '''        It is expected to be completed request- or response-informations in single lines (CrLf at EOL)</param>
    ''' <returns><b>True</b> on success, <b>False</b> on any error</returns>
    ''' <remarks>The data is appended to the end of the file. After writing, the function
    '''          reads back the same part of the file and compares it with the data.
    '''          On a difference an error is logged, empty lines are appended to separate the
    '''          faulty entry and the function fails.</remarks>
    Private Function WriteData(ByVal Data() As Byte) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)

      Try

        'init
        WriteData = True

        'check data
        If (Data Is Nothing) Then
          _Logger.AddError("Data-array is nothing!", srcName)
          WriteData = False
          Exit Function
        End If
        ' Zero-length data is refused, so every successful call adds at least one byte.
        If (Data.Length = 0) Then
          _Logger.AddError("Length of Data-array is ZERO!", srcName)
          WriteData = False
          Exit Function
        End If

        'init helper
        _FS.Position = _FS.Length
        ' fpStart marks where this entry begins, so the same byte range can be read back below.
        ' For example, a file of 10,000 bytes gets the entry at 10,000.
        Dim fpStart As Long = _FS.Position
        Dim orig() As Byte = New Byte(Data.Length - 1) {}

        'write dat to filestream, keep filepointer position
        _FS.Write(Data, 0, Data.Length)
        ' Flush moves the buffered bytes into the file before the position goes back, so the
        ' comparison below reads the file and not the stream's write buffer.
        _FS.Flush()

        'read dat to check write was sucessfully
        _FS.Position = fpStart
        _FS.Read(orig, 0, orig.Length)

        'check dat
        Dim Idx As Integer
        For Idx = 0 To orig.Length - 1
          ' Only the first differing byte is reported. The position is fpStart plus the index:
          ' fpStart 10,000 and index 25 give "FilePosition: 10,025", with the group separator of
          ' the current culture.
          If (Not Data(Idx) = orig(Idx)) Then
            Dim msg As String = "CONTROLDATA DIFFERS!" & vbCrLf & _
                "Data-array-indes: " & Idx.ToString("#,##0") & vbCrLf & _
                "FileName: " & _FI.FullName & vbCrLf & _
                "FilePosition: " & (fpStart + Idx).ToString("#,##0") & "Add new empty lines to separate"
            _Logger.AddError(msg, srcName)
            ' The mismatching entry stays in the file. The entry already ends with CrLf, so the
            ' two CrLf pairs appended here leave two empty lines after it.
            _FS.Position = _FS.Length
            Dim EmptyLines As Byte() = _Enc.GetBytes(vbCrLf & vbCrLf)
            _FS.Write(EmptyLines, 0, EmptyLines.Length)
            _FS.Flush()
            WriteData = False
            Exit Function
          End If
        Next

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        WriteData = False
      End Try

    End Function


    ''' <summary>Open the log-file for reading and writing to the file</summary>
    '''  <returns><b>True</b> on success, <b>False</b> on any error</returns>
    ''' <remarks>The function opens an existing log-file, or creates an new log-file if not
    '''          already exists. All changes made by the <see cref="FileInterval">intervalproperty</see>
    '''          or the <see cref="DirectoryName">directoryproperty</see> will processed.<br/>
    '''          If the directory not exists, it will created. Opening the file is tried several times
    '''          with short random waits until the <see cref="FileOpenWait">opening wait time</see> is over.</remarks>
    Private Function OpenFile() As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)

      Try
        'init
        OpenFile = True
        ' The name is computed from the current time on every open. A slot change therefore takes
        ' effect at the first write after the boundary, and a single entry is never split across
        ' files.
        Dim newName As String = GetFileName(_FileInterv)

        'change the file-pointer
        If (_FS IsNot Nothing) Then
          ' _FS is normally already Nothing, because each write closes the file. A stream left
          ' open is closed before the target name may change.
          CloseFile()
        End If
        If (_FI Is Nothing) Then
          _FI = New IO.FileInfo(newName)
        Else
          ' The FileInfo is replaced only when the computed path differs, for example after a slot
          ' change or a new DirectoryName.
          If (Not (newName = _FI.FullName)) Then
            _FI = New IO.FileInfo(newName)
          End If
        End If

        'sometimes the file-system not give back the information
        _FI.Refresh()

        'when the file not exists, create new content
        If (Not _FI.Exists) Then
          ' Only the folder is created here, including any missing parent folders. The file itself
          ' is made by the CreateNew open below.
          If (Not _FI.Directory.Exists) Then
            _FI.Directory.Create()
          End If
        End If

        'open the file
        Dim start As Date = Date.UtcNow
        Dim timeout As Boolean = False
        Dim eex As Exception = Nothing
        ' Retries until a stream is obtained or _OpenWait milliseconds have passed. When another
        ' holder of the file makes the open throw, the pause before the next try gives it time to
        ' release the file.
        Do
          eex = Nothing
          Try
            If (_FI.Exists) Then
              ' ReadWrite access is needed because WriteData reads its own entry back.
              ' FileShare.Read lets others read the log while it is open but refuses a second
              ' writer, which then waits in its own retry loop.
              _FS = _FI.Open(IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.Read)
            Else
              ' CreateNew throws if the file already exists, so an existing log is never truncated
              ' here; the attempt fails and is retried instead.
              _FS = _FI.Open(IO.FileMode.CreateNew, IO.FileAccess.ReadWrite, IO.FileShare.Read)
            End If
          Catch ex As Exception
            eex = ex
            Threading.Thread.Sleep(KsCryption.GetRndByte)
          End Try

          ' The elapsed time is checked after each attempt. At least one open is therefore always
          ' tried, and the last pause can run past _OpenWait. With the default of 1500, no new
          ' attempt starts after 1.5 s.
          timeout = ((Date.UtcNow.Subtract(start).TotalMilliseconds >= _OpenWait))
        Loop Until ((Not _FS Is Nothing) Or (timeout))

        'check result
        If (((_FS Is Nothing) OrElse (_FS.CanRead = False) Or (_FS.CanSeek = False) Or (_FS.CanWrite = False)) And
            (eex Is Nothing) And (Not timeout)) Then


          'set message
          Dim msg As String = "Not able to open filestream!"
          If (timeout) Then msg = msg & vbCrLf & "Timeout occurs!"
          If (Not _FS Is Nothing) Then
            If (_FS.CanRead = False Or _FS.CanWrite = False Or _FS.CanSeek = False) Then
              msg = msg & vbCrLf & "Access: Read=" & _FS.CanRead.ToString & ", write=" & _FS.CanWrite.ToString & ", seek=" & CStr(_FS.CanSeek)
            End If
          Else
            msg = msg & vbCrLf & "No filestream"
          End If

          'write
          If (eex IsNot Nothing) Then _Logger.AddError(eex, msg, srcName) Else _Logger.AddError(msg, srcName)
          OpenFile = False

          Exit Function
        End If

      Catch ex As Exception
        _Logger.AddError(ex, srcName)
        OpenFile = False
      End Try

    End Function


    ''' <summary>Close the log-file</summary>
    '''  <returns><b>True</b> on success, <b>False</b> on any error</returns>
    ''' <remarks>Errors on flushing, closing or disposing the filestream are written to the logging engine.</remarks>
    Private Function CloseFile() As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)

      'init
      CloseFile = True

      'check
      If (_FS Is Nothing) Then
        CloseFile = True
        Exit Function
      End If

      'flush and close
      Try
        ' Each step has its own Try, so a failed flush still closes and disposes the stream.
        ' Errors go only to the internal logger.
        If (_FS.CanWrite) Then _FS.Flush()
      Catch ex As Exception
        _Logger.AddError(ex, srcName & "[flush]")
      End Try
      Try
        _FS.Close()
      Catch ex As Exception
        _Logger.AddError(ex, srcName & "[close]")
      End Try
      Try
        _FS.Dispose()
      Catch ex As Exception
        _Logger.AddError(ex, srcName & "[dispose]")
      End Try
      ' Nothing marks the file as closed for OpenFile, WriteData and Dispose.
      _FS = Nothing

    End Function


    ''' <summary>Generates the logfile-name</summary>
    ''' <param name="Interval">The used <see cref="KsLogFileChangeInverv">log-interval</see></param>
    ''' <returns>A valid filename</returns>
    ''' <remarks>The filename will be generated from the <b>base-name</b>, <b>interval</b> and <b>file-extension</b>.<br/>
    '''          Datetime-format YYYY\_MM\_DD\_HH will be append to the <b>base-name</b>, in relation of the settings of the <b>interval</b>.<br/>
    '''          Each day there will be a new file defaultwise, in relation of <b>interval</b> there can be day,2h,30min or 15min.</remarks>
    Private Function GetFileName(ByVal Interval As KsLogFileChangeInverv) As String

      Try
        'init
        Dim name As String = String.Empty
        Dim cut As String
        Dim dta As Date

        'init
        cut = String.Empty
        dta = Date.UtcNow

        'get dateinterval in string
        Select Case Interval
          Case KsLogFileChangeInverv.Daily
            ' The name is built from the base name, the UTC date, a slot and a fixed marker, then
            ' the extension. Base "http_" with ".TXT" gives "http_yyyy_MM_dd_00x00.TXT". The
            ' backslash makes "_" a literal.
            cut = dta.ToString("yyyy\_MM\_dd") & "_00x00"
          Case KsLogFileChangeInverv.Hour12
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & ((Now.Hour \ 2).ToString("00")) & "x01"
          Case KsLogFileChangeInverv.Hour08
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & ((Now.Hour \ 2).ToString("00")) & "x02"
          Case KsLogFileChangeInverv.Hour06
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & ((Now.Hour \ 2).ToString("00")) & "x03"
          Case KsLogFileChangeInverv.Hour04
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & ((Now.Hour \ 2).ToString("00")) & "x05"
          Case KsLogFileChangeInverv.Hour03
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & ((Now.Hour \ 2).ToString("00")) & "x07"
          Case KsLogFileChangeInverv.Hour02
            ' Integer division gives the slot: hour 13 becomes 13 \ 2 = 6, giving "_06x11".
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & ((Now.Hour \ 2).ToString("00")) & "x11"
          Case KsLogFileChangeInverv.Hour01
            cut = dta.ToString("yyyy\_MM\_dd") & "_" & (Now.Hour).ToString("00") & "x23"
          Case KsLogFileChangeInverv.HalfHour
            ' Minute 45 becomes 45 \ 30 = 1, giving "_01x47"; here the hour is part of the date
            ' text.
            cut = dta.ToString("yyyy\_MM\_dd\_HH") & "_" & ((Now.Minute \ 30).ToString("00")) & "x47"
          Case KsLogFileChangeInverv.Quarter
            ' Minute 45 becomes 45 \ 15 = 3, giving "_03x95".
            cut = dta.ToString("yyyy\_MM\_dd\_HH") & "_" & ((Now.Minute \ 15).ToString("00")) & "x95"
          ' With no time part, every write and every run append to the same file. Interval values
          ' not listed here also leave cut empty and behave the same way.
          Case KsLogFileChangeInverv.NoChange
            cut = String.Empty 'empty, the log file exists only once in the lifetime and will never changed
        End Select

        'get name
        name = _DI.FullName
        ' DirectoryInfo.FullName ends with a separator for a drive root such as C:\ but not for
        ' other folders, so one is added only when missing.
        If Not name.EndsWith(IO.Path.DirectorySeparatorChar) Then
          name = name & IO.Path.DirectorySeparatorChar & _FileBaseName & cut & _FileExtension
        Else
          name = name & _FileBaseName & cut & _FileExtension
        End If

        'finish
        Return name

      Catch ex As Exception
        'nothing - write not possible
      End Try

      ' Any failure yields an empty name, which OpenFile cannot open.
      Return String.Empty

    End Function


    ''' <summary>Indicates if a link/call is logged or not</summary>
    ''' <param name="Link">The called uri</param>
    ''' <param name="Host">The called svr</param>
    ''' <param name="Method">The used method</param>
    ''' <returns><b>True</b> when logged, <b>False</b> when not</returns>
    Private Function LogRequestLink(ByVal Link As String, ByVal Host As String, ByVal Method As KsHttpMethods) As Boolean

      Dim srcName As String = KsStdHelper.GetSourceName(_LogName)

      Try
        'init
        LogRequestLink = True

        'methods
        If (_LogMthdsExcl) Then
          ' KsHttpMethods.Unknown never fails the method filter, in either mode.
          If (Not (Method = KsHttpMethods.Unknown) AndAlso _LogMethod.ContainsKey(Method)) Then
            _Logger.AddTrace("Method """ & Method.ToString & """ is excluded from logging!", srcName)
            Return False
          End If
        Else
          ' In whitelist mode an empty method list rejects every known method.
          If (Not (Method = KsHttpMethods.Unknown) AndAlso (Not _LogMethod.ContainsKey(Method))) Then
            _Logger.AddTrace("Method """ & Method.ToString & """ not found for logging!", srcName)
            Return False
          End If
        End If

        'Host
        If (_LogHostsExcl) Then
          If (_LogHosts.ContainsKey(Host.ToUpper)) Then
            _Logger.AddTrace("Host """ & Host.ToUpper & """ is excluded from logging!", srcName)
            Return False
          End If
        Else
          ' In whitelist mode an empty host list rejects every host. Keys were upper-cased when
          ' added, so case does not matter.
          If (Not _LogHosts.ContainsKey(Host.ToUpper)) Then
            _Logger.AddTrace("Host """ & Host.ToUpper & """ not found for logging!", srcName)
            Return False
          End If
        End If

        'Link
        Dim QryPos As Integer = Link.IndexOf("?")
        ' The query string is cut before matching, so "/a/b?x=1" is compared as "/A/B". Here a "?"
        ' at index 0 also cuts, leaving an empty link.
        If (QryPos > -1) Then Link = Link.Substring(0, QryPos)
        Dim link2 As String = Link.ToUpper
        Dim found As String
        If (_LogLinksExcl) Then
          ' Blacklist mode: any matching entry drops the line. With no match the loop falls
          ' through and the result stays True.
          For Each found In _LogLinks.Values
            ' A leading "*" means "contains", a trailing "*" means "starts with", and anything
            ' else must match exactly, all compared upper-case. Only one end is treated as a
            ' wildcard: "*API*" searches for "API*" literally. A lone "*" leaves an empty
            ' remainder and matches every link.
            If (found.ToUpper.StartsWith("*")) Then
              If (link2.Contains(found.ToUpper.Substring(1))) Then
                _Logger.AddTrace("Link """ & Link & """ is excluded from logging (found exclude: """ & found & """)!", srcName)
                Return False
              End If
            ElseIf (found.ToUpper.EndsWith("*")) Then
              If (link2.StartsWith(found.ToUpper.Substring(0, found.Length - 1))) Then
                _Logger.AddTrace("Link """ & Link & """ is excluded from logging (found exclude: """ & found & """)!", srcName)
                Return False
              End If
            Else
              If (link2 = found.ToUpper) Then
                _Logger.AddTrace("Link """ & Link & """ is excluded from logging (found exclude: """ & found & """)!", srcName)
                Return False
              End If
            End If
          Next
        Else
          ' Whitelist mode: the link must match at least one entry, so an empty list rejects every
          ' link.
          Dim works As Boolean = False
          For Each found In _LogLinks.Values
            If (found.ToUpper.StartsWith("*")) Then
              If (link2.Contains(found.ToUpper.Substring(1))) Then
                works = True
                Exit For
              End If
            ElseIf (found.ToUpper.EndsWith("*")) Then
              If (link2.StartsWith(found.ToUpper.Substring(0, found.Length - 1))) Then
                works = True
                Exit For
              End If
            Else
              If (link2 = found.ToUpper) Then
                works = True
                Exit For
              End If
            End If
          Next

          If (Not works) Then
            _Logger.AddTrace("Link """ & Link & """ not found for logging!", srcName)
            Return False
          End If

          Return True
        End If

      Catch ex As Exception
        ' A failure in the filter, such as a Nothing host or link, is reported and the line is
        ' still logged rather than dropped.
        _Logger.AddError(ex, srcName)
        LogRequestLink = True
      End Try

    End Function


    ''' <summary>Returns the generated DateTime and do mandantory actions to handling of DateTime-Value</summary>
    ''' <param name="HttpBase">Object which contains the datetimes</param>
    ''' <param name="LogDate">The indicated, wished datetime</param>
    ''' <returns>A valid DateTime</returns>
    Private Function GetLogDate(ByVal HttpBase As KsHttpMessageBase, ByVal LogDate As Date) As Date

      Dim dta As Date

      'handle DateTime
      Try
        ' Local values are converted to UTC. Unspecified values keep their ticks and are only
        ' marked as UTC, so an Unspecified 10:00 is logged as 10:00 UTC whatever the machine's
        ' offset.
        Select Case LogDate.Kind
          Case DateTimeKind.Local
            LogDate = LogDate.ToUniversalTime
          Case DateTimeKind.Unspecified
            LogDate = New Date(LogDate.Ticks, DateTimeKind.Utc)
        End Select

        'when http-base given
        If (Not HttpBase Is Nothing) Then

          'set value
          dta = HttpBase.TraceTransmEnd
          ' When a message object is given and its trace time is usable, the LogDate argument is
          ' ignored. Requests use TraceTransmEnd and responses use TraceProcessingEnd.
          If (TypeOf (HttpBase) Is KsHttpRequest) Then
            dta = HttpBase.TraceTransmEnd
          ElseIf (TypeOf (HttpBase) Is KsHttpResponse) Then
            dta = HttpBase.TraceProcessingEnd
          Else
            ' Other message types fall back to the converted LogDate.
            Return LogDate
          End If

          'handle value
          If (dta.Year < 2000 Or dta.Year > 2099) Then Return LogDate
          Select Case dta.Kind
            Case DateTimeKind.Local
              dta = dta.ToUniversalTime
            Case DateTimeKind.Unspecified
              dta = New Date(dta.Ticks, DateTimeKind.Utc)
          End Select

          'finish
          Return dta

        End If

        'finish
        Return LogDate

      Catch ex As Exception
        ' Any failure here yields the current UTC time, so a line always gets a timestamp.
        Return Date.UtcNow
      End Try

    End Function


#Region " IDisposable Support"

    ''' <summary>
    ''' Set only after the first Dispose completes; later calls skip the cleanup.
    ''' </summary>
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Set at the start of every Dispose call and never cleared.
    ''' </summary>
    Private _IsDisposing As Boolean = False

    ''' <summary>Overrides dispose function and release objects</summary>
    ''' <param name="disposing"><b>True</b> release all accessible objects</param>
    ''' <remarks>The function can called by dispose</remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

      'set indicator
      _IsDisposing = True

      'Check that the Dispose-method not already been called
      If (disposedValue = False) Then

        'define some stuff
        Dim srcName As String = KsStdHelper.GetSourceName(_LogName)
        Dim waStart As Date = Date.UtcNow

        If (disposing) Then
          'free managed ressources
        End If

        'disposable items
        'When we have forgotten to close the files, close them now for us
        InheritDispose()

        ' _FS is normally Nothing here because each write closes its stream; this only closes one
        ' that was left open.
        If Not _FS Is Nothing Then
          Try
            _FS.Flush()
          Catch ex As Exception
          End Try
          Try
            _FS.Close()
          Catch ex As Exception
          End Try
          Try
            _FS.Dispose()
          Catch ex As Exception
          End Try
        End If

      End If

      'set indicator
      disposedValue = True

    End Sub

    ''' <summary>Inherit function to free inherit objects (used by <b>Dispose</b>)</summary>
    ''' <remarks>This function gives the possiblity to overwrite this function, 
    '''          all actions in this function can only reached by public dispose-call.</remarks>
    Protected Overridable Sub InheritDispose()
    End Sub

    ''' <summary>Clears object (dispose)</summary>
    Public Sub Dispose() Implements IDisposable.Dispose

      'Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>Get the disposement status</summary>
    ''' <returns><b>True</b> the class released his objects - <b>False</b> dispose was not called</returns>
    Public ReadOnly Property IsDisposed() As Boolean
      Get
        Return disposedValue
      End Get
    End Property

    ''' <summary>Get the indicator for disposing-state (during running <see cref="Dispose">dispose-function</see>)</summary>
    ''' <returns><b>True</b> the class disposement was started - <b>False</b> when not</returns>
    Public ReadOnly Property IsDisposing() As Boolean
      Get
        Return _IsDisposing
      End Get
    End Property

    ''' <summary>Checks disposing-status of dispose-calls (called or is called)</summary>
    ''' <returns><b>True</b> object disposing or disposed - <b>False</b> object not in disposing</returns>
    Public ReadOnly Property DoDisposing() As Boolean
      Get
        ' True from the start of the first Dispose call onward.
        Return _IsDisposing Or disposedValue
      End Get
    End Property

#End Region

  End Class

End Namespace
