' Buffers lines for five logs (traffic, data, user, time measurement and trace/error) in in-memory
' queues and writes them to text files whose names change with a date string. Public Add* methods
' turn HTTP, DEX and DX-2 request and response objects, or plain strings, into one entry each.
' Each entry gets a padded tag, a UTC timestamp and the server IP, is cut to a per-log maximum,
' and is enqueued. DoWork calls HandleData every 50 ms. HandleData drains each non-empty queue
' into its file at most once per WriteInterval seconds, or at once when Flush, Stop or Dispose
' forces it. Nearly every member is Synchronized, so enqueueing and draining share the instance's
' monitor and never interleave.
Imports System.Runtime.CompilerServices
Imports ObleZa.Common.Server.Http
Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.DEX2

''' <summary>
''' One object implements four logger interfaces over a single set of queues, so HTTP, DEX and DX-2
''' server code all write into the same files. DoWork overrides the base class member and loops
''' until StopWork is set.
''' </summary>
Public Class KsTcpSvrCommonLogger
    Inherits KsSvrThreadWrapperBase
    Implements IDisposable, IKsSvrLogger, IKsHttpLogger, IKsDexLogger, IKsDx2Logger


#Region "CONSTANS"
    ''' <summary>
    ''' Applied to the current time after ToUniversalTime, so the hour written in every entry is
    ''' UTC, not local time.
    ''' </summary>
    Private Const cENTRYDATEFORMAT As String = "dd/MM/yyyy HH:mm:ss.fff"
    Private Const cFILEDATEFORMAT As String = "yyyyMMdd\_HH:mm"
    Private Const cFILEEXTENSION As String = ".txt"
    ''' <summary>
    ''' Default per-log entry limits in characters. An entry longer than its limit is cut and "
    ''' &lt;...&gt;" is appended; a stored limit of 0 turns cutting off.
    ''' </summary>
    Private Const cMAXDATAENTRYLEN As Integer = 512
    Private Const cMAXTRACEENTRYLEN As Integer = 256
    Private Const cMAXTRAFICENTRYLEN As Integer = 384
    Private Const cMAXUSERENTRYLEN As Integer = 256
    ''' <summary>
    ''' Default and upper bound, in seconds, of the pause HandleData keeps between two timed write
    ''' passes.
    ''' </summary>
    Private Const cWRITEINTERVAL As Integer = 5
    Private Const cMAXWRITEINTERVAL As Integer = 300
    ''' <summary>
    ''' The MaxXxxEntryLength setters raise any positive limit at or below this value to it.
    ''' </summary>
    Private Const cMINENTRYLEN As Integer = 128
    ''' <summary>
    ''' Default pad width for the tag in front of each entry. It is also used when PrefixLength is
    ''' set below 5.
    ''' </summary>
    Private Const cPREFIXLENGTH As Integer = 8
    ' Prefixes
    Private Const cDEXPREFIX As String = "DEX"
    Private Const cDX2PREFIX As String = "DX-2"
    Private Const cHTTPPREFIX As String = "HTTP"
    ''' <summary>
    ''' Tags passed to TrimPreFix. "Common" has 6 characters, so at the default width it becomes
    ''' "Common..: ".
    ''' </summary>
    Private Const cCOMMONPREFIX As String = "Common"
    ' Error logging
    Private Const cERRORPREFIX As String = "ERROR !!"

#End Region

#Region "PRIVATE VARIABLES"
    Private _EntryDateFormat As String = cENTRYDATEFORMAT
    Private _FileDateFormat As String = cFILEDATEFORMAT
    Private _FileExtension As String = cFILEEXTENSION
    Private _MaxDataEntryLength As Integer = cMAXDATAENTRYLEN
    Private _MaxTraceEntryLength As Integer = cMAXTRACEENTRYLEN
    Private _MaxTraficEntryLength As Integer = cMAXTRAFICENTRYLEN
    Private _MaxUserEntryLength As Integer = cMAXUSERENTRYLEN
    ''' <summary>
    ''' How often each log moves to a new file. OpenFile hands the value to
    ''' KsSvrHelpers.GetNewDateString and puts the result into the file name, so a change takes
    ''' effect on the next write pass.
    ''' </summary>
    Private _NewDataLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Hours24
    Private _NewTraceLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Hours24
    Private _NewTraficLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Hours24
    Private _NewUserLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Hours24
    Private _NewTimeMessureLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Hours24
    ''' <summary>
    ''' Written into every entry between the timestamp and the message. It stays "&lt;UNKNOWN&gt;"
    ''' until a constructor or the ServerIP setter replaces it.
    ''' </summary>
    Protected _ServerIP As String = "<UNKNOWN>"
    Protected _PrefixLen As Integer = cPREFIXLENGTH

    ''' <summary>
    ''' An empty name turns the matching log off: AddDataLog, AddTrafic and AddUserLog return True
    ''' without enqueueing, and OpenFile returns Nothing.
    ''' </summary>
    Private _DataLogFile As String = String.Empty
    Private _TraceLogFile As String = String.Empty
    Private _TraficLogFile As String = String.Empty
    Private _UserLogFile As String = String.Empty
    ''' <summary>
    ''' Name of the time-measurement file. AddTime only enqueues while it is non-empty.
    ''' </summary>
    Private _TimeMessureLog As String = String.Empty
    Private _WriteInterval As Integer = cWRITEINTERVAL
    Private _ActualDate As Date = Now
    ''' <summary>
    ''' Last date string returned by GetNewDateString. It forms the middle of every file name, so a
    ''' new value sends the next writes to a new file.
    ''' </summary>
    Private _MyDate As String = String.Empty
    ''' <summary>
    ''' One queue per log. The Add* methods enqueue and HandleData dequeues, both under the instance
    ''' monitor. _QueueTrace also receives error entries and HandleData's own failure messages.
    ''' </summary>
    Private _QueueTrafic As New Generic.Queue(Of String)
    Private _QueueTrace As New Generic.Queue(Of String)
    Private _QueueData As New Generic.Queue(Of String)
    Private _QueueUser As New Generic.Queue(Of String)
    Private _QueueTime As New Generic.Queue(Of String)
    ''' <summary>
    ''' Set through StopWork or Stop. DoWork checks it after each HandleData call and leaves its
    ''' loop once it is True.
    ''' </summary>
    Private _Stop As Boolean
    ''' <summary>
    ''' End time of the last write pass. It starts at construction time, so the first timed pass
    ''' runs only after WriteInterval seconds have passed.
    ''' </summary>
    Private _LastWork As Date = Now

#End Region


#Region "CTOR"
    ' ----------------------- CTOR -----------------------
    Public Sub New(ByVal ThreadLogFile As String)
        MyBase.New(ThreadLogFile)
    End Sub

    Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFile As String)
        MyBase.New(ThreadName, ThreadLogFile)
    End Sub

    ' IP of server (Ueber DEX der Server als Datensender identifizieren)
    Public Sub New(ByVal xServerIP As String, ByVal ThreadName As String, ByVal ThreadLogFile As String)
        ' The server IP is set after the base constructor runs, through the property, so Nothing
        ' is stored as an empty string.
        MyBase.New(ThreadName, ThreadLogFile)
        Me.ServerIP = xServerIP
    End Sub

#End Region


#Region "PUBLIC PROPERTIES"
    Public Property DataLogFile() As String Implements IKsSvrLogger.DataLogFile
        Get
            Return _DataLogFile
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "" so Trim cannot throw. A blank
            ' name switches the data log off.
            _DataLogFile = (String.Empty & value).Trim
        End Set
    End Property

    Public Property EntryDateFormat() As String Implements IKsSvrLogger.EntryDateFormat
        Get
            Return _EntryDateFormat
        End Get
        Set(ByVal value As String)
            ' Nothing or a blank value restores the default format.
            If (String.Empty & value).Trim.Length = 0 Then
                _EntryDateFormat = cENTRYDATEFORMAT
                Exit Property
            End If
            Dim x As String
            ' Formatting the current time is only a probe and x is never used. The format is kept
            ' only if ToString does not throw. Any exception restores the default rather than the
            ' previous value.
            Try
                x = Now.ToString(value.Trim)
                _EntryDateFormat = value.Trim
            Catch ex As Exception
                _EntryDateFormat = cENTRYDATEFORMAT
            End Try
        End Set
    End Property

    Public Property FileDateFormat() As String Implements IKsSvrLogger.FileDateFormat
        Get
            Return _FileDateFormat
        End Get
        Set(ByVal value As String)
            ' Same rules as EntryDateFormat: blank restores the default, and a format is kept only
            ' if formatting the current time with it succeeds.
            If (String.Empty & value).Trim.Length = 0 Then
                _FileDateFormat = cFILEDATEFORMAT
                Exit Property
            End If
            Dim x As String
            Try
                x = Now.ToString(value.Trim)
                _FileDateFormat = value.Trim
            Catch ex As Exception
                _FileDateFormat = cFILEDATEFORMAT
            End Try
        End Set
    End Property

    Public Property FileExtension() As String Implements IKsSvrLogger.FileExtension
        Get
            Return _FileExtension
        End Get
        Set(ByVal value As String)
            If (String.Empty & value).Trim.Length = 0 Then
                _FileExtension = cFILEEXTENSION
                Exit Property
            End If
            ' A missing dot is added, so "log" becomes ".log" while " .txt " becomes ".txt".
            If Not value.Trim.StartsWith(".") Then
                _FileExtension = "." & value.Trim
            Else
                _FileExtension = value.Trim
            End If
        End Set
    End Property

    Public Property MaxDataEntryLength() As Integer Implements IKsSvrLogger.MaxDataEntryLength
        Get
            Return _MaxDataEntryLength
        End Get
        Set(ByVal value As Integer)
            ' Clamps the limit. Below 1 it stores 0, which AddDataLog treats as no cutting; 1 to
            ' 128 stores 128; larger values stay. Examples: -3 gives 0, 50 gives 128, 1000 gives
            ' 1000.
            Dim v As Integer = value
            If v < 1 Then
                value = 0
            ElseIf v > 0 AndAlso v <= cMINENTRYLEN Then
                value = cMINENTRYLEN
            End If
            _MaxDataEntryLength = value
        End Set
    End Property

    Public Property MaxTraceEntryLength() As Integer Implements IKsSvrLogger.MaxTraceEntryLength
        Get
            Return _MaxTraceEntryLength
        End Get
        Set(ByVal value As Integer)
            ' Same clamp as MaxDataEntryLength, read by AddTrace. AddError ignores it.
            Dim v As Integer = value
            If v < 1 Then
                value = 0
            ElseIf v > 0 AndAlso v <= cMINENTRYLEN Then
                value = cMINENTRYLEN
            End If
            _MaxTraceEntryLength = value
        End Set
    End Property

    Public Property MaxTraficEntryLength() As Integer Implements IKsSvrLogger.MaxTraficEntryLength
        Get
            Return _MaxTraficEntryLength
        End Get
        Set(ByVal value As Integer)
            ' Same clamp, read by AddTrafic. The combined request/response entries count as one
            ' string against it.
            Dim v As Integer = value
            If v < 1 Then
                value = 0
            ElseIf v > 0 AndAlso v <= cMINENTRYLEN Then
                value = cMINENTRYLEN
            End If
            _MaxTraficEntryLength = value
        End Set
    End Property

    Public Property MaxUserEntryLength() As Integer Implements IKsSvrLogger.MaxUserEntryLength
        Get
            Return _MaxUserEntryLength
        End Get
        Set(ByVal value As Integer)
            ' Same clamp, read by AddUserLog.
            Dim v As Integer = value
            If v < 1 Then
                value = 0
            ElseIf v > 0 AndAlso v <= cMINENTRYLEN Then
                value = cMINENTRYLEN
            End If
            _MaxUserEntryLength = value
        End Set
    End Property

    ''' <summary>
    ''' Read on each OpenFile call, so a change only affects files opened after it.
    ''' </summary>
    Public Property NewDataLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewDataLogInterval
        Get
            Return _NewDataLogInterval
        End Get
        Set(ByVal value As KshsLoggerFileChangeInterv)
            _NewDataLogInterval = value
        End Set
    End Property

    Public Property NewTraceLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewTraceLogInterval
        Get
            Return _NewTraceLogInterval
        End Get
        Set(ByVal value As KshsLoggerFileChangeInterv)
            _NewTraceLogInterval = value
        End Set
    End Property

    Public Property NewTraficLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewTraficLogInterval
        Get
            Return _NewTraficLogInterval
        End Get
        Set(ByVal value As KshsLoggerFileChangeInterv)
            _NewTraficLogInterval = value
        End Set
    End Property

    Public Property NewUserLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewUserLogInterval
        Get
            Return _NewUserLogInterval
        End Get
        Set(ByVal value As KshsLoggerFileChangeInterv)
            _NewUserLogInterval = value
        End Set
    End Property

    ''' <summary>
    ''' Has no Implements clause, so it can only be set through the class itself, not through the
    ''' logger interfaces.
    ''' </summary>
    Public Property NewTimeMessureLogInterval() As KshsLoggerFileChangeInterv
        Get
            Return _NewTimeMessureLogInterval
        End Get
        Set(ByVal value As KshsLoggerFileChangeInterv)
            _NewTimeMessureLogInterval = value
        End Set
    End Property

    Public Property ServerIP() As String Implements IKsSvrLogger.ServerIP
        Get
            Return _ServerIP
        End Get
        Set(ByVal value As String)
            ' Not trimmed. Nothing becomes an empty string, which then leaves the IP slot in
            ' entries empty.
            _ServerIP = (String.Empty & value)
        End Set
    End Property

    Public Property TimeMessureLogFile() As String
        Get
            Return _TimeMessureLog
        End Get
        Set(ByVal value As String)
            ' Trimmed. An empty name makes AddTime skip every entry.
            _TimeMessureLog = (String.Empty & value).Trim
        End Set
    End Property

    Public Property TraceLogFile() As String Implements IKsSvrLogger.TraceLogFile
        Get
            Return _TraceLogFile
        End Get
        Set(ByVal value As String)
            ' Not trimmed. AddTrace and AddError queue entries whatever this holds; only
            ' OpenFile's empty-name check decides whether they reach a file.
            _TraceLogFile = String.Empty & value
        End Set
    End Property

    Public Property TraficLogFile() As String Implements IKsSvrLogger.TraficLogFile
        Get
            Return _TraficLogFile
        End Get
        Set(ByVal value As String)
            ' Not trimmed. An empty name switches the traffic log off.
            _TraficLogFile = String.Empty & value
        End Set
    End Property

    Public Property WriteInterval() As Integer Implements IKsSvrLogger.WriteInterval
        Get
            Return _WriteInterval
        End Get
        Set(ByVal value As Integer)
            ' Clamped to 1 to 300 seconds: 0 becomes 1 and 600 becomes 300.
            If value < 1 Then
                _WriteInterval = 1
            ElseIf value > cMAXWRITEINTERVAL Then
                _WriteInterval = cMAXWRITEINTERVAL
            Else
                _WriteInterval = value
            End If
        End Set
    End Property

    Public Property UserLogFile() As String Implements IKsSvrLogger.UserLogFile
        Get
            Return _UserLogFile
        End Get
        Set(ByVal value As String)
            ' Not trimmed. An empty name switches the user log off.
            _UserLogFile = String.Empty & value
        End Set
    End Property

    Public Property PrefixLength() As Integer
        Get
            Return _PrefixLen
        End Get
        Set(ByVal value As Integer)
            ' Values below 5 reset to 8, not to 5, and values above 32 are capped. So 3 gives 8,
            ' 40 gives 32 and 12 stays 12. The width only lengthens short tags, because PadRight
            ' never shortens longer ones.
            If value < 5 Then
                _PrefixLen = cPREFIXLENGTH
            ElseIf value > 32 Then
                _PrefixLen = 32
            Else
                _PrefixLen = value
            End If
        End Set
    End Property

#End Region


#Region "IF-MEMBERS from IKSHTTPLOGGER"
    ' Add request of client to data log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddDataEntry(ByVal Request As KsHttpRequest) As Boolean Implements IKsHttpLogger.AddDataEntry
        ' Starts as True. Any exception while reading the request, including a Nothing Request,
        ' turns it into False instead of propagating.
        Dim result As Boolean = True
        Try
            ' "<==" marks data coming from the client. The whole base64 body is appended, and
            ' AddDataLog then cuts the entry to MaxDataEntryLength, so large bodies keep only
            ' their first characters followed by " <...>".
            Dim s As String = "<== Client: " & Request.RemoteEP & " // ClientSW.: """ & Request(KsHttpHeaderFields.ReqUserAgent) & """ - " &
                              "ContentType: """ & Request.ContentType & """, ContentEncoding: """ & Request.ContentEncoding &
                              """, Data (Base64): " & Request.InternalContentBase64
            result = AddDataLog(s, cHTTPPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddDataEntry(ByVal Response As KsHttpResponse) As Boolean Implements IKsHttpLogger.AddDataEntry
        Dim result As Boolean = True
        Try
            ' "==>" marks data sent to the client. The Server header field takes the place of the
            ' user agent.
            Dim s As String = "==> Client: " & Response.RemoteEP & " // Server-SW.: """ & Response(KsHttpHeaderFields.RspServer) & """ - " &
                              "ContentType: """ & Response.ContentType & """, ContentEncoding: """ & Response.ContentEncoding &
                              """, Data (Base64): " & Response.InternalContentBase64
            result = AddDataLog(s, cHTTPPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ' Add trafic HTTP oriented
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Request As KsHttpRequest) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Dim result As Boolean = True
        Try
            ' Traffic entries hold only metadata (host, URI, method, length and type), never the
            ' body.
            Dim s As String = "<== Client: " & Request.RemoteEP & " // ClientSW.: """ & Request(KsHttpHeaderFields.ReqUserAgent) & """ - " &
                              "Host: """ & Request.Host & """, URI: """ & Request.URI & """, Method: """ & CStr(Request.Method) & """, ContentLen: " &
                              Request.ContentLength.ToString & ", ContentType: """ & Request.ContentType & """"
            result = AddTrafic(s, cHTTPPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Response As KsHttpResponse) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Dim result As Boolean = True
        Try
            Dim s As String = "==> Client: " & Response.RemoteEP & " // Server-SW.: """ & Response(KsHttpHeaderFields.RspServer) & """ - " &
                              "StatusCode: " & Response.StatusCode & ", StatusMessage: """ & Response.StatusMsg & """, ContentLen: " &
                              Response.ContentLength.ToString & ", ContentType: """ & Response.ContentType & """"
            result = AddTrafic(s, cHTTPPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Request As KsHttpRequest, ByVal Response As KsHttpResponse) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Dim result As Boolean = True
        Try
            ' Joining with vbCrLf keeps request and response in one queue entry, which WriteLine
            ' writes as two lines. The traffic limit (384 by default) applies to the joined
            ' string, so a long request part can leave the response part cut off.
            Dim s As String = "<== Client: " & Request.RemoteEP & " // ClientSW.: """ & Request(KsHttpHeaderFields.ReqUserAgent) & " - " &
                              "Host: """ & Request.Host & """, URI: """ & Request.URI & """, Method: """ & CStr(Request.Method) & """, ContentLen: " &
                              Request.ContentLength.ToString & ", ContentType: """ & Request.ContentType & """"
            s &= vbCrLf & "    RESPONSE: ==> Client: " & Response.RemoteEP & " // Server-SW.: """ & Response(KsHttpHeaderFields.RspServer) & """ - " &
                              "StatusCode: " & Response.StatusCode & ", StatusMessage: """ & Response.StatusMsg & """, ContentLen: " &
                              Response.ContentLength.ToString & ", ContentType: """ & Response.ContentType & """"
            result = AddTrafic(s, cHTTPPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

#End Region


#Region "IF-MEMBERS from IKSDEXLOGGER"

    ' Request DEX data to data log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddDataEntry(ByVal Request As KsDexRequest) As Boolean Implements IKsDexLogger.AddDataEntry
        Dim result As Boolean = True
        Try
            ' DEX data entries carry user, data type, encryption and encoding details plus the raw
            ' data as base64, cut by AddDataLog.
            Dim s As String = "<== Client: " & Request.RemoteEP & " // ClientSW: """ & Request.SenderType & """ - " &
                              "User: " & Request.UserID & ", DataType: """ & Request.DataType & """, Crypt: """ & Request.DataCryption &
                              """, DateEnc: """ & Request.DataEncoding & """, Data (B64): " & Request.RawDataB64
            result = AddDataLog(s, cDEXPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ' Response DEX data to data log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddDataEntry(ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddDataEntry
        Dim result As Boolean = True
        Try
            Dim s As String = "==> Client: " & Response.RemoteEP & " // ServerSW: """ & Response.SenderType & """, DataType: """ &
                              Response.DataType & """, Crypt: """ & Response.DataCryption & """, DateEnc: """ & Response.DataEncoding &
                              """, Data (B64): " & Response.RawDataB64
            result = AddDataLog(s, cDEXPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ' Request DEX trafic
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Request As KsDexRequest) As Boolean Implements IKsDexLogger.AddTraficEntry
        Dim result As Boolean = True
        Try
            ' HeaderCoding is written through CInt, so the entry shows its Integer value.
            Dim s As String = "<== Client: " & Request.RemoteEP & " // ClientSW: """ & Request.SenderType & """ - " &
                              "User: " & Request.UserID & ", Command: " & Request.Command & ", RequestId: " & Request.RequestID &
                              ", HeaderCoding: " & CInt(Request.HeaderCoding).ToString
            result = AddTrafic(s, cDEXPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddTraficEntry
        Dim result As Boolean = True
        Try
            Dim s As String = "==> Client: " & Response.RemoteEP & " // ServerSW: """ & Response.SenderType & """ - " &
                              "ReturnCode: " & Response.ReturnCode.ToString & ", ReturnMsg.: " & Response.ReturnMessage & ", RequestId: " & Response.RequestID &
                              ", HeaderCoding: " & CInt(Response.HeaderCoding).ToString
            result = AddTrafic(s, cDEXPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddTraficEntry
        Dim result As Boolean = True
        Try
            ' The request and response lines are joined with vbCrLf into one entry, as in the HTTP
            ' variant, and share one length limit.
            Dim s As String = "<== Client: " & Request.RemoteEP & " // ClientSW: """ & Request.SenderType & """ - " &
                              "User: " & Request.UserID & ", Command: " & Request.Command & ", RequestId: " & Request.RequestID &
                              ", HeaderCoding: " & CInt(Request.HeaderCoding).ToString
            s += vbCrLf & "    RESPONSE ==> Client: " & Response.RemoteEP & " // ServerSW: """ & Response.SenderType & """ - " &
                              "ReturnCode: " & Response.ReturnCode.ToString & ", ReturnMsg.: " & Response.ReturnMessage & ", RequestId: " & Response.RequestID &
                              ", HeaderCoding: " & CInt(Response.HeaderCoding).ToString
            result = AddTrafic(s, cDEXPREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ' Request/Response DEX users log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddUserEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddUserEntry
        Dim result As Boolean = True
        Dim s As String = String.Empty
        Try
            ' Only the login and logout commands produce user entries, marked "-->" and "<--". Any
            ' other command returns False without queueing, so False here does not always mean a
            ' failure.
            If Request.Command = "dex_userlogin" Then
                s = " --> User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString & " - " & Response.ReturnMessage
                result = AddUserLog(s, cDEXPREFIX)
            ElseIf Request.Command = "dex_userlogout" Then
                s = " <-- User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString & " - " & Response.ReturnMessage
                result = AddUserLog(s, cDEXPREFIX)
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

#End Region


#Region "IF-MEMBERS from IKSDX2LOGGER"

    ' Write data to data log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddDataEntry(ByVal DataObj As KsDx2DataTransmissionBase) As Boolean Implements IKsDx2Logger.AddDataEntry
        Dim result As Boolean = True
        Dim s As String = String.Empty
        Try
            ' The response type is tested before the request type. Any other DX-2 message type
            ' returns False and is not logged.
            If TypeOf DataObj Is KsDx2Response Then
                s = "==> Server: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware & """, DataType: """ &
                              "[" & DataObj.Dx2Datatype & "]"""
                Dim ResponseObj As KsDx2Response = CType(DataObj, KsDx2Response)
                s &= ", TaskID: """ & ResponseObj.TaskID & """, Status: ""[" & ResponseObj.Status.ToString & " - " & ResponseObj.StatusMsg & "]"", " &
                     "IsCrpyt: """ & ResponseObj.IsCrypted & """, DataComplete: """ & ResponseObj.DataComplete & """, DataLen: """ & ResponseObj.ContentData.Length.ToString & """, " &
                     "DataType: """ & ResponseObj.ContentDataType & """, DataStart: """ & ResponseObj.DataPosStart.ToString & """, DataEnd: """ & ResponseObj.DataPosEnd.ToString & """, " &
                     "DataB64: """ & ResponseObj.ContentData
                ' These assignments clear only the local references. DataObj is ByVal, so the
                ' caller's object is untouched.
                ResponseObj = Nothing
                DataObj = Nothing
            ElseIf TypeOf DataObj Is KsDx2Request Then
                s = "<== Client: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware & """, DataType: """ &
                              "[" & DataObj.Dx2Datatype & "]"""
                Dim RequestObj As KsDx2Request = CType(DataObj, KsDx2Request)
                s &= ", TaskID: """ & RequestObj.TaskID & """, IsCrpyt: """ & RequestObj.IsCrypted & """, DataComplete: """ & RequestObj.DataComplete & """, DataLen: """ & RequestObj.ContentData.Length.ToString &
                     """, DataType: """ & RequestObj.ContentDataType & """, DataStart: """ & RequestObj.DataPosStart.ToString & """, DataEnd: """ & RequestObj.DataPosEnd.ToString & """, " &
                     "DataB64: """ & RequestObj.ContentData
                RequestObj = Nothing
            Else
                Return False
            End If
            ' Reached for both types. AddDataLog then cuts the entry, which ends with the raw
            ' content, to MaxDataEntryLength.
            result = AddDataLog(s, cDX2PREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal DataObj As KsDx2DataTransmissionBase) As Boolean Implements IKsDx2Logger.AddTraficEntry
        Dim result As Boolean = True
        Dim s As String = String.Empty
        Try
            ' Only a response gets the "==> Server" form. Every other DX-2 type is logged as a
            ' client message.
            If TypeOf DataObj Is KsDx2Response Then
                s = "==> Server: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware & """, DataType: """ &
                              "[" & DataObj.Dx2Datatype & "]"""
                Dim ResponseObj As KsDx2Response = CType(DataObj, KsDx2Response)
                s &= ", TaskID: """ & ResponseObj.TaskID & """, Status: ""[" & ResponseObj.Status.ToString & " - " & ResponseObj.StatusMsg & "]"", " &
                     "IsCrpyt: """ & ResponseObj.IsCrypted & """, DataComplete: """ & ResponseObj.DataComplete & """, DataLen: """ & ResponseObj.ContentData.Length.ToString & """, " &
                     "DataType: """ & ResponseObj.ContentDataType & """"
                ResponseObj = Nothing
                DataObj = Nothing
            Else
                s = "<== Client: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware & """, DataType: """ &
                              "[" & DataObj.Dx2Datatype & "]"""

                ' Select Case True runs the first Case whose test is True. The empty cases
                ' (ConnClose, ConnOpen, IsAlive, TaskAbort) and types matching no case leave only
                ' the base line; poll, task-state and request messages add their TaskID and, for
                ' requests, content details.
                Select Case True
                    Case TypeOf DataObj Is KsDx2ConnClose
                    Case TypeOf DataObj Is KsDx2ConnOpen
                    Case TypeOf DataObj Is KsDx2DataPoll
                        Dim PollObj As KsDx2DataPoll = CType(DataObj, KsDx2DataPoll)
                        s &= ", TaskID: """ & PollObj.TaskID & """"
                        PollObj = Nothing
                    Case TypeOf DataObj Is KsDx2IsAlive
                    Case TypeOf DataObj Is KsDx2TaskStates
                        Dim StatusObj As KsDx2TaskStates = CType(DataObj, KsDx2TaskStates)
                        s &= ", TaskID: """ & StatusObj.TaskID & """"
                        StatusObj = Nothing
                    Case TypeOf DataObj Is KsDx2TaskAbort
                    Case TypeOf DataObj Is KsDx2Request
                        Dim RequestObj As KsDx2Request = CType(DataObj, KsDx2Request)
                        s &= ", TaskID: """ & RequestObj.TaskID & """, IsCrpyt: """ & RequestObj.IsCrypted & """, DataComplete: """ & RequestObj.DataComplete & """, DataLen: """ & RequestObj.ContentData.Length.ToString &
                             """, DataType: """ & RequestObj.ContentDataType & """"
                        RequestObj = Nothing
                End Select
            End If
            result = AddTrafic(s, cDX2PREFIX)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Request As KsDx2DataTransmissionBase, ByVal Response As KsDx2DataTransmissionBase) As Boolean Implements IKsDx2Logger.AddTraficEntry
        ' Writes two separate traffic entries. If the request entry fails, the response is not
        ' logged. The nested call re-enters the monitor already held.
        If Not AddTraficEntry(Request) Then Return False
        Return AddTraficEntry(Response)
    End Function

    ' Write user log of clienst connected
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddUserEntryDx2(ByVal Data As String) As Boolean Implements IKsDx2Logger.AddUserEntry
        ' Needs its own name because IKsDx2Logger's one-string AddUserEntry has the same signature
        ' as AddUserEntry(String) below, which serves the DEX and HTTP interfaces. This one tags
        ' with "DX-2" instead of "Common".
        Return AddUserLog(Data, cDX2PREFIX)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddUserEntry(ByVal UserID As String, ByVal LogIn As Boolean, ByVal LogErrStr As String, ByVal RemEP As String) As Boolean Implements IKsDx2Logger.AddUserEntry
        Dim result As Boolean
        Try
            ' Normalises all three strings so that Nothing behaves like blank.
            UserID = (String.Empty & UserID).Trim : RemEP = (String.Empty & RemEP).Trim : LogErrStr = (String.Empty & LogErrStr).Trim
            ' A blank user ID counts as success and writes nothing.
            If String.IsNullOrEmpty(UserID) Then Return True
            ' Example: UserID "u1", LogIn True, LogErrStr "bad password" and a non-empty RemEP
            ' give ' User "u1" NOT logged in successfully [bad password] from ' followed by RemEP.
            Dim logmsg As String = " User """ & UserID & """ "
            If LogIn Then
                If String.IsNullOrEmpty(LogErrStr) Then
                    logmsg &= "logged in successfully"
                Else
                    logmsg &= "NOT logged in successfully [" & LogErrStr & "]"
                End If
            Else
                If String.IsNullOrEmpty(LogErrStr) Then
                    logmsg &= "logged out successfully"
                Else
                    logmsg &= "NOT logged out in successfully [" & LogErrStr & "]"
                End If
            End If
            If Not String.IsNullOrEmpty(RemEP) Then
                logmsg &= " from " & RemEP
            End If
            result = AddUserEntryDx2(logmsg)
        Catch ex As Exception
            ' On an exception a fixed error line is queued instead, and result keeps its default
            ' False.
            AddUserLog("DEX-2-User WRITE-LOG-ERROR", cDX2PREFIX)
        End Try
        Return result
    End Function

#End Region


#Region "IF-MEMBERS from IKSSVRLOGGER"
    ' Write trafic log of data sending
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraficEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddTraficEntry, IKsHttpLogger.AddTraficEntry, IKsDx2Logger.AddTraficEntry
        ' One string overload serves all three interfaces and always uses the "Common" tag.
        Return AddTrafic(Data, cCOMMONPREFIX)
    End Function

    ' Write error log of data sending
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddErrorEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddErrorEntry, IKsHttpLogger.AddErrorEntry, IKsDx2Logger.AddErrorEntry
        ' Error entries go into the trace queue under the "ERROR !!" tag, so they end up in the
        ' trace file.
        Return AddError(Data, cERRORPREFIX)
    End Function

    ' Write trace log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTraceEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddTraceEntry, IKsHttpLogger.AddTraceEntry, IKsDx2Logger.AddTraceEntry
        Return AddTrace(Data, cCOMMONPREFIX)
    End Function

    ' Write user log of clienst connected
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddUserEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddUserEntry, IKsHttpLogger.AddUserEntry
        Return AddUserLog(Data, cCOMMONPREFIX)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function AddTimeMessure(ByVal MessureObj As KsTcpSvrMessureClass) As Boolean
        ' The measure object builds its own line. AddTime adds no tag, timestamp or IP.
        Return AddTime(MessureObj.GetLogEntry)
    End Function

#End Region

#Region "PUBLIC BASE FUNCTIONS"

    ' Write trafic log of data sending with own predix string
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddTraficEntryEX(ByVal Data As String, ByVal PreFix As String) As Boolean
        ' Same as the interface overloads, but the caller chooses the tag. TrimPreFix still pads
        ' it and replaces a blank tag with "???".
        Return AddTrafic(Data, PreFix)
    End Function

    ' Write trace log
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddTraceEntryEX(ByVal Data As String, ByVal PreFix As String) As Boolean
        Return AddTrace(Data, PreFix)
    End Function

    ' Write user log of clienst connected
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddUserEntryEX(ByVal Data As String, ByVal PreFix As String) As Boolean
        Return AddUserLog(Data, PreFix)
    End Function

#End Region

#Region "PRIVATE BASE FUNCTIONS"

    Private Function OpenFile(ByVal FileName As String, ByVal NewFileInterval As KshsLoggerFileChangeInterv) As IO.FileStream
        ' The Exception passed here is overwritten inside and then discarded, so the caller gets
        ' only the stream or Nothing.
        Return OpenFile(FileName, NewFileInterval, New System.Exception)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function OpenFile(ByVal FileName As String, ByVal NewFileInterval As KshsLoggerFileChangeInterv, ByRef Excp As System.Exception) As IO.FileStream
        Try
            Excp = Nothing
            ' The full name is base name + date string + extension. For example "logs\traffic_"
            ' with date string D and ".txt" opens "logs\traffic_D.txt".
            Dim ndate As String = KsSvrHelpers.GetNewDateString(NewFileInterval)
            If Not _MyDate.Equals(ndate) Then _MyDate = ndate
            Dim stream As IO.FileStream = Nothing
            ' An empty name returns Nothing with Excp left Nothing. HandleData treats that as an
            ' open failure and queues a trace message.
            If FileName.Length = 0 Then ' Keine Datei festgelegt
                Return Nothing
            End If
            Dim FullFilenName As String = FileName & _MyDate & FileExtension
            Dim tFi As New System.IO.FileInfo(FullFilenName)
            ' Both branches run the same open loop; the only difference is that the new-file
            ' branch first creates the directory. FileMode.Append creates a missing file and
            ' positions at its end, and FileShare.None keeps other writers out while it is open.
            If tFi.Exists Then
                ' Up to 10 attempts, with a 50 ms sleep after each of the first nine failures
                ' (about 450 ms of waiting), to ride out a short lock by another process. After
                ' the tenth failure its exception is returned through Excp.
                Dim OpenTries As Integer = 10
                Do
                    Try
                        stream = New System.IO.FileStream(FullFilenName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)
                        OpenTries = 0
                    Catch ex As Exception
                        OpenTries -= 1
                        If OpenTries = 0 Then
                            Excp = ex
                            Return Nothing
                        End If
                        ThreadSleep(50)
                    End Try
                Loop Until OpenTries = 0
            Else
                ' Directory.Create builds the whole missing path, not just the last folder.
                If Not tFi.Directory.Exists Then tFi.Directory.Create()
                Dim OpenTries As Integer = 10
                Do
                    Try
                        stream = New System.IO.FileStream(FullFilenName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)
                        OpenTries = 0
                    Catch ex As Exception
                        OpenTries -= 1
                        If OpenTries = 0 Then
                            Excp = ex
                            Return Nothing
                        End If
                        ThreadSleep(50)
                    End Try
                Loop Until OpenTries = 0
            End If
            Return stream
        Catch ex As Exception
            Excp = ex
            Return Nothing
        End Try
    End Function

    Private Function CloseFile(ByRef FStream As System.IO.FileStream) As Boolean
        ' Convenience overload that drops the exception detail.
        Return CloseFile(FStream, New System.Exception)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function CloseFile(ByRef FStream As System.IO.FileStream, ByRef Excp As System.Exception) As Boolean
        Try
            Excp = Nothing
            ' Nothing counts as already closed and returns True.
            If FStream Is Nothing Then Return True
            Dim LR As Boolean = True
            Try
                ' Flush errors are ignored so Close still runs.
                FStream.Flush()
            Catch ex As Exception
            End Try
            ' If Close throws, the outer Catch returns False with Excp set, and the caller's
            ' variable keeps the stream.
            FStream.Close()
            Try
                FStream.Dispose()
                Try
                    ' Through ByRef this clears the caller's variable. HandleData's Finally blocks
                    ' rely on it: a stream that is still non-Nothing there was not closed
                    ' normally.
                    FStream = Nothing
                Catch ex As Exception
                    Excp = ex
                End Try
            Catch ex As Exception
                Excp = ex
            End Try
            ' LR never changes, so every path that reaches this line returns True.
            Return LR
        Catch ex As Exception
            Excp = ex
            Return False
        End Try
    End Function

    Private Function WriteData(ByRef DataQueue As Generic.Queue(Of String), ByRef FStream As System.IO.FileStream) As Boolean
        ' Convenience overload used by the trace section, which drops the exception detail.
        Return WriteData(DataQueue, FStream, New System.Exception)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function WriteData(ByRef DataQueue As Generic.Queue(Of String), ByRef FStream As System.IO.FileStream, ByRef Excp As System.Exception) As Boolean
        Try
            Dim Result As Boolean = True
            Excp = Nothing
            ' With no stream nothing is dequeued, so the entries stay queued for the next pass.
            If FStream Is Nothing Then Return False
            ' The parameterless UTF8Encoding emits no byte order mark. The writer is not disposed
            ' here; closing the underlying stream is left to CloseFile.
            Dim sw As New IO.StreamWriter(FStream, New System.Text.UTF8Encoding)
            ' Drains the whole queue, one WriteLine per entry. CRLFs inside combined entries are
            ' written as they are.
            Do While DataQueue.Count > 0
                sw.WriteLine(DataQueue.Dequeue)
            Loop
            sw.Flush()
            FStream.Flush()
            Return Result
        Catch ex As Exception
            Excp = ex
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function HandleData(ByVal WriteImmediate As Boolean) As Boolean
        ' A single stream variable is reused by all five sections. Because CloseFile clears it,
        ' each Finally acts only when its own section left a stream open.
        Dim stream As IO.FileStream = Nothing
        Try
            Dim LastResult As Boolean = True
            Dim LastException As System.Exception = Nothing
            Dim tMsg As String = String.Empty
            ' Example: with WriteInterval 5 and the last pass ending at t, a call at t+5.02 s
            ' writes (5.02 > 5) while one at t+4.9 s returns at once. WriteImmediate skips the
            ' check.
            If (Now.Subtract(_LastWork).TotalSeconds > WriteInterval) Or WriteImmediate Then
                Try
                    ' Each section follows the same order: open, write, close. Open and write
                    ' failures queue a German message with the exception text to the trace queue.
                    ' Entries stay queued when the open fails and are retried on the next pass.
                    If _QueueTrafic.Count > 0 Then
                        stream = OpenFile(TraficLogFile, NewTraficLogInterval, LastException)
                        ' OpenFile leaves the exception Nothing on success, so in practice this
                        ' tests for a missing stream.
                        If stream Is Nothing Or Not LastException Is Nothing Then
                            SyncLock _QueueTrace
                                tMsg = String.Empty
                                If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Verkehrsdaten-Datei!" & tMsg)
                            End SyncLock
                        Else
                            SyncLock stream
                                If WriteData(_QueueTrafic, stream, LastException) Then
                                    If Not CloseFile(stream, LastException) Then
                                        SyncLock _QueueTrace
                                            tMsg = String.Empty
                                            If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                            _QueueTrace.Enqueue("Verkehrsdatendatei nicht geschlossen!" & tMsg)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrafic
                                        tMsg = String.Empty
                                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                        _QueueTrace.Enqueue("Fehler beim Schreiben der Verkehrsdaten" & tMsg)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex As Exception ' Exception-Handler Write-Trafic-Log
                    SyncLock _QueueTrafic
                        tMsg = String.Empty
                        LastException = ex
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schreiben der Verkehrsdaten (ex2)" & tMsg)
                    End SyncLock
                Finally ' Exception-Handler Write-Trafic-Log
                    ' Reached with a stream only when writing failed or an exception left it open.
                    ' The stream is then closed and a close message is queued whether or not the
                    ' close succeeded.
                    If Not stream Is Nothing Then
                        CloseFile(stream, LastException) : SyncLock _QueueTrafic
                            tMsg = String.Empty
                            If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                            _QueueTrace.Enqueue("Fehler beim Schließen der Verkehrsdaten (ex3)" & tMsg)
                        End SyncLock
                    End If
                End Try

                ' Handle if Data-log-data found to write
                Try
                    ' Same open, write and close sequence for the data log, with its own messages.
                    If _QueueData.Count > 0 Then
                        stream = OpenFile(DataLogFile, NewDataLogInterval, LastException)
                        If stream Is Nothing Or Not LastException Is Nothing Then
                            SyncLock _QueueTrace
                                tMsg = String.Empty
                                If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Datenlog-Datei!" & tMsg)
                            End SyncLock
                        Else
                            SyncLock stream
                                If WriteData(_QueueData, stream, LastException) Then
                                    If Not CloseFile(stream, LastException) Then
                                        SyncLock _QueueTrace
                                            tMsg = String.Empty
                                            If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                            _QueueTrace.Enqueue("Datenlog-Datei nicht geschlossen!" & tMsg)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrace
                                        tMsg = String.Empty
                                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                        _QueueTrace.Enqueue("Fehler beim Schreiben des Datenlogs" & tMsg)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex As Exception ' Exception-Handler Write-Data-Log
                    SyncLock _QueueTrace
                        tMsg = String.Empty
                        LastException = ex
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Datenlogs (ex2): " & tMsg)
                    End SyncLock
                Finally ' Exception-Handler Write-Data-Log
                    If Not stream Is Nothing Then
                        CloseFile(stream, LastException) : tMsg = String.Empty
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schließen des Datenlogs (ex3)" & tMsg)
                    End If
                End Try

                ' Handle if User-log-data found to write 
                Try
                    ' Same sequence for the user log.
                    If _QueueUser.Count > 0 Then
                        stream = OpenFile(UserLogFile, NewUserLogInterval, LastException)
                        If stream Is Nothing Or Not LastException Is Nothing Then
                            SyncLock _QueueTrace
                                tMsg = String.Empty
                                If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Userlog-Datei!" & tMsg)
                            End SyncLock
                        Else
                            SyncLock stream
                                If WriteData(_QueueUser, stream, LastException) Then
                                    If Not CloseFile(stream, LastException) Then
                                        SyncLock _QueueTrace
                                            tMsg = String.Empty
                                            If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                            _QueueTrace.Enqueue("Userlog-Datei nicht geschlossen!" & tMsg)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrace
                                        tMsg = String.Empty
                                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                        _QueueTrace.Enqueue("Fehler beim Schreiben des Userlogs" & tMsg)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex As Exception
                    SyncLock _QueueTrace
                        tMsg = String.Empty
                        LastException = ex
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Userlogs (ex2): " & tMsg)
                    End SyncLock
                Finally
                    If Not stream Is Nothing Then
                        CloseFile(stream, LastException) : tMsg = String.Empty
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schließen des Userlogs (ex3)" & tMsg)
                    End If
                End Try

                ' Handle if time-messure-log-data found to write 
                Try
                    ' Same sequence for the time-measurement log.
                    If _QueueTime.Count > 0 Then
                        stream = OpenFile(TimeMessureLogFile, NewTimeMessureLogInterval, LastException)
                        If stream Is Nothing Or Not LastException Is Nothing Then
                            SyncLock _QueueTrace
                                tMsg = String.Empty
                                If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Timemessure-Log-Datei!" & tMsg)
                            End SyncLock
                        Else
                            SyncLock stream
                                If WriteData(_QueueTime, stream, LastException) Then
                                    If Not CloseFile(stream, LastException) Then
                                        SyncLock _QueueTrace
                                            tMsg = String.Empty
                                            If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                            _QueueTrace.Enqueue("Timemessure-Log-Datei nicht geschlossen!" & tMsg)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrace
                                        tMsg = String.Empty
                                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                                        _QueueTrace.Enqueue("Fehler beim Schreiben des Timemessure-Log" & tMsg)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex As Exception
                    SyncLock _QueueTrace
                        tMsg = String.Empty
                        LastException = ex
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Timemessure-Log (ex2): " & tMsg)
                    End SyncLock
                Finally
                    If Not stream Is Nothing Then
                        CloseFile(stream, LastException) : tMsg = String.Empty
                        If Not LastException Is Nothing Then tMsg = " (Meldung: " & LastException.Message & ")"
                        _QueueTrace.Enqueue("Fehler beim Schließen des Timemessure-Log (ex3)" & tMsg)
                    End If
                End Try

                ' Handle if Trace-log-data found to write 
                Try
                    ' The trace log is written last so that messages queued by the earlier
                    ' sections in this pass reach the file in the same pass. If its open fails,
                    ' WriteData returns False and the entries remain queued.
                    If _QueueTrace.Count > 0 Then
                        SyncLock _QueueTrace
                            ' The Exception argument is overwritten and thrown away, so trace open
                            ' errors leave no message.
                            stream = OpenFile(TraceLogFile, NewTraceLogInterval, New Exception)
                            If WriteData(_QueueTrace, stream) Then CloseFile(stream)
                        End SyncLock
                    End If
                Catch ex As Exception
                    SyncLock _QueueTrace
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Datenlogs (ex2): " & ex.Message)
                    End SyncLock
                Finally
                    If Not stream Is Nothing Then CloseFile(stream)
                End Try

                ' Set only after the pass, so the next interval counts from the end of this write.
                _LastWork = Now
            End If
            ' LastResult is never changed, so the result is True unless the outer Catch runs.
            Return LastResult
        Catch ex As Exception
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub Flush()
        ' Forces a write pass regardless of WriteInterval.
        HandleData(True)
    End Sub

#End Region


#Region "IKSLOGWORKER IMPLEMENTATIONS"
    ' --------------------- IKsLogWorker ImPl. ---------------

    Protected Overrides Sub DoWork()
        Try
            Do
                ' Polls every 50 ms; HandleData's interval check throttles the actual writing. An
                ' exception ends the loop without any message.
                HandleData(False) : ThreadSleep(50)
            Loop Until _Stop
        Catch ex As Exception
        End Try
    End Sub

    Public Property StopWork() As Boolean
        Get
            Return _Stop
        End Get
        Set(ByVal value As Boolean)
            ' Setting True lets DoWork leave after its current iteration. It does not flush by
            ' itself.
            _Stop = value
        End Set
    End Property

    Public Overrides Sub [Stop]()
        ' Parameterless Stop waits at most the minimum of 2 seconds.
        [Stop](2)
    End Sub
#End Region


#Region "PRIVATE MEMBERS"

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddTime(ByVal Data As String) As Boolean
        Try
            Dim result As Boolean = True
            Dim tData As String = (String.Empty & Data).Trim
            ' Enqueues only non-blank data while a time-log file name is set. It also returns True
            ' when nothing was queued.
            If tData.Length > 0 And _TimeMessureLog.Length > 0 And Not _QueueTime Is Nothing Then
                _QueueTime.Enqueue(tData)
            End If
            Return result
        Catch ex As Exception
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddError(ByVal Data As String, ByVal PreFix As String) As Boolean
        Try
            ' Nothing returns False. Error entries are never cut to a maximum length.
            If Data Is Nothing Then Return False
            Dim date2 As DateTime = Now.ToUniversalTime
            Dim date0 As String = date2.ToString(_EntryDateFormat)
            ' Entry layout: tag, UTC timestamp, space, ServerIP, ": ", message. For example "ERROR
            ' !!: " + timestamp + " " + ServerIP + ": disk full".
            Dim newData As String = date0 : newData &= " " & _ServerIP : newData &= ": " & Data
            If Not _QueueTrace Is Nothing Then
                _QueueTrace.Enqueue(TrimPreFix(PreFix) & newData)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddTrace(ByVal Data As String, ByVal PreFix As String) As Boolean
        Try
            If Data Is Nothing Then Return False
            ' Example: 300 characters against the default 256 keeps the first 256 and appends "
            ' <...>", giving 262. Trace entries are queued even when TraceLogFile is empty.
            If _MaxTraceEntryLength > 0 Then
                If Data.Length > _MaxTraceEntryLength Then Data = Data.Substring(0, _MaxTraceEntryLength) & " <...>"
            End If
            Dim date2 As DateTime = Now.ToUniversalTime
            Dim date0 As String = date2.ToString(_EntryDateFormat)
            Dim newData As String = date0 : newData &= " " & _ServerIP : newData &= ": " & Data
            If Not _QueueTrace Is Nothing Then
                _QueueTrace.Enqueue(TrimPreFix(PreFix) & newData)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddTrafic(ByVal Data As String, ByVal PreFix As String) As Boolean
        Try
            If Data Is Nothing Then Return False
            ' A disabled traffic log reports success without queueing anything.
            If _TraficLogFile.Length = 0 Then Return True
            If _MaxTraficEntryLength > 0 Then
                If Data.Length > _MaxTraficEntryLength Then Data = Data.Substring(0, _MaxTraficEntryLength) & " <...>"
            End If
            _QueueTrafic.Enqueue(TrimPreFix(PreFix) & Now.ToUniversalTime.ToString(_EntryDateFormat) & " " & _ServerIP & ": " & Data)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddDataLog(ByVal Data As String, ByVal PreFix As String) As Boolean
        Try
            If Data Is Nothing Then Return False
            If _DataLogFile.Length = 0 Then Return True
            If _MaxDataEntryLength > 0 Then
                ' Example: 600 characters against the default 512 keeps the first 512 plus "
                ' <...>", giving 518 characters.
                If Data.Length > _MaxDataEntryLength Then Data = Data.Substring(0, _MaxDataEntryLength) & " <...>"
            End If
            _QueueData.Enqueue(TrimPreFix(PreFix) & Now.ToUniversalTime.ToString(_EntryDateFormat) & " " & _ServerIP & ": " & Data)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddUserLog(ByVal Data As String, ByVal PreFix As String) As Boolean
        Try
            If Data Is Nothing Then Return False
            ' A disabled user log also reports True without queueing.
            If _UserLogFile.Length = 0 Then Return True
            If _MaxUserEntryLength > 0 Then
                If Data.Length > _MaxUserEntryLength Then Data = Data.Substring(0, _MaxUserEntryLength) & " <...>"
            End If
            _QueueUser.Enqueue(TrimPreFix(PreFix) & Now.ToUniversalTime.ToString(_EntryDateFormat) & " " & _ServerIP & ": " & Data)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function TrimPreFix(ByVal PreFix As String) As String
        Dim tPrefix As String = String.Empty
        Try
            ' Nothing or a blank tag becomes "???".
            PreFix = (String.Empty & PreFix).Trim : If PreFix.Length = 0 Then PreFix = "???"
            ' At the default width 8, "DEX" gives "DEX.....: ", "DX-2" gives "DX-2....: " and
            ' "HTTP" gives "HTTP....: ". Tags longer than the width stay whole.
            tPrefix = PreFix.PadRight(_PrefixLen, "."c) & ": "
        Catch ex As Exception
            ' Fallback tag if padding throws; the Finally hands back whichever value was set.
            tPrefix = "PFErr"
        Finally
            TrimPreFix = tPrefix
        End Try
    End Function

#End Region


#Region "PUBLIC MEMBERS"

    Public Function Kill() As Boolean Implements IKsSvrLogger.Kill
        ' Stops the base thread at once, with no waiting and no final HandleData, so entries still
        ' queued are not written.
        MyBase.Stop()
        Return True
    End Function


    Public Overloads Function Start() As Boolean Implements IKsSvrLogger.Start
        Try
            ' Any exception from the base Start becomes False.
            MyBase.Start()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overloads Function [Stop](ByVal StopTime As Integer) As Boolean Implements IKsSvrLogger.Stop
        ' At least 2 seconds: Stop(0) still waits up to 2 seconds for the worker.
        If StopTime <= 2 Then StopTime = 2
        Dim ActualTime As DateTime = Now
        ' Signals DoWork, then polls IsCompleted in a loop without sleeping until it is True or
        ' StopTime seconds have passed.
        StopWork = True
        Do
        Loop Until (IsCompleted Or (Now.Subtract(ActualTime).TotalSeconds > StopTime))
        ' A final forced pass writes whatever is still queued, including entries added during the
        ' wait. MyBase.Stop runs only if the worker has not completed by then.
        HandleData(True)
        If Not IsCompleted Then MyBase.Stop()
        Return True
    End Function

#End Region


#Region "DISPOSE"

    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call does work, and only when disposing is True. A call with False just
        ' sets the flag.
        If Not Me.disposedValue Then
            If disposing Then
                ' The base thread is stopped first, then the forced pass writes the remaining
                ' queues on the calling thread.
                MyBase.Stop()
                HandleData(True)
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) already stopped the worker and wrote the queues, so finalization is
        ' suppressed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


End Class
