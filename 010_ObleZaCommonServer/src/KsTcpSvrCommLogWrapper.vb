' Wraps one of four logger kinds behind a single set of logging calls, so server code can write
' DEX, HTTP and DX-2 data, traffic, user and trace entries without knowing which logger it was
' given. A constructor or write-only setter stores the logger. A KsTcpSvrCommonLogger passed
' through any of them lands in _Logger and the other slots are cleared, so after any one
' constructor or setter at most one slot holds a reference. Each Add method tries _Logger first
' and then only the interface-specific slots that can take that kind of entry; if none is set, the
' function returns the Boolean default False. Exceptions from the loggers are caught and reported
' as False instead of being rethrown. Dispose disposes whichever stored loggers implement
' IDisposable, so the wrapper takes ownership of the logger handed to it.
Imports ObleZa.Common.Server.DEX2

''' <summary> Hilfklasse für das Loggen im TcpSvrFramework</summary>
Public Class KsTcpSvrCommLogWrapper : Implements IDisposable

    ' ----------------------------------------------------------------------------
    Private _Logger As KsTcpSvrCommonLogger
    ''' <summary>
    ''' Interface-specific loggers, consulted only while _Logger is Nothing; which of them a method
    ''' falls back to depends on the entry type, as noted per method.
    ''' </summary>
    Private _LoggerD As IKsDexLogger
    Private _LoggerH As IKsHttpLogger
    Private _LoggerD2 As IKsDx2Logger

    ''' <summary>
    ''' Leaves all four slots Nothing, so IsAbleToLog is False and every Add method returns False
    ''' until a logger is assigned through one of the setters.
    ''' </summary>
    Sub New()
        Me.disposedValue = False
    End Sub

    ''' <summary>
    ''' Stores the common logger directly; a Nothing argument leaves the wrapper unable to log.
    ''' _LoggerD2 is not assigned here but is still Nothing in a fresh instance.
    ''' </summary>
    Sub New(ByVal Logger As KsTcpSvrCommonLogger)
        Me.disposedValue = False
        Me._Logger = Logger
        Me._LoggerD = Nothing
        Me._LoggerH = Nothing
    End Sub

    ''' <summary>
    ''' If the runtime object is actually a KsTcpSvrCommonLogger, it is kept in _Logger instead of
    ''' _LoggerD, so it receives the tagged extended calls (for example AddUserEntryEX with "DEX")
    ''' rather than the plain interface methods. A Nothing argument fails the TypeOf test and leaves
    ''' every slot empty.
    ''' </summary>
    Sub New(ByVal Logger As IKsDexLogger)
        Me.disposedValue = False
        If TypeOf Logger Is KsTcpSvrCommonLogger Then
            Me._Logger = DirectCast(Logger, KsTcpSvrCommonLogger)
            Me._LoggerD = Nothing
            Me._LoggerD2 = Nothing
            Me._LoggerH = Nothing
        Else
            Me._Logger = Nothing
            Me._LoggerH = Nothing
            Me._LoggerD2 = Nothing
            Me._LoggerD = Logger
        End If
    End Sub

    ''' <summary>
    ''' Same routing as the DEX constructor: a KsTcpSvrCommonLogger goes to _Logger, any other HTTP
    ''' logger to _LoggerH.
    ''' </summary>
    Sub New(ByVal Logger As IKsHttpLogger)
        Me.disposedValue = False
        If TypeOf Logger Is KsTcpSvrCommonLogger Then
            Me._Logger = DirectCast(Logger, KsTcpSvrCommonLogger)
            Me._LoggerD = Nothing
            Me._LoggerD2 = Nothing
            Me._LoggerH = Nothing
        Else
            Me._Logger = Nothing
            Me._LoggerH = Logger
            Me._LoggerD2 = Nothing
            Me._LoggerD = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same routing for DX-2 loggers: a KsTcpSvrCommonLogger goes to _Logger, any other
    ''' implementation to _LoggerD2.
    ''' </summary>
    Sub New(ByVal Logger As IKsDx2Logger)
        Me.disposedValue = False
        If TypeOf Logger Is KsTcpSvrCommonLogger Then
            Me._Logger = DirectCast(Logger, KsTcpSvrCommonLogger)
            Me._LoggerD = Nothing
            Me._LoggerD2 = Nothing
            Me._LoggerH = Nothing
        Else
            Me._Logger = Nothing
            Me._LoggerH = Nothing
            Me._LoggerD2 = Logger
            Me._LoggerD = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Replaces whatever logger was held and clears the other slots without disposing them;
    ''' assigning Nothing disables logging.
    ''' </summary>
    WriteOnly Property Logger() As KsTcpSvrCommonLogger
        Set(ByVal value As KsTcpSvrCommonLogger)
            Me._Logger = value
            Me._LoggerD = Nothing
            Me._LoggerD2 = Nothing
            Me._LoggerH = Nothing
        End Set
    End Property

    ''' <summary>
    ''' True only when the common logger is set; the interface-specific checks below test their own
    ''' slots and stay False when the same object was routed into _Logger.
    ''' </summary>
    ReadOnly Property IsValidLoggerComm() As Boolean
        Get
            Return (Me._Logger IsNot Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Same routing as the HTTP constructor: a KsTcpSvrCommonLogger is stored as the common logger,
    ''' any other implementation in _LoggerH, and all other slots are cleared.
    ''' </summary>
    WriteOnly Property LoggerHttp() As IKsHttpLogger
        Set(ByVal value As IKsHttpLogger)
            If TypeOf value Is KsTcpSvrCommonLogger Then
                Me._Logger = DirectCast(value, KsTcpSvrCommonLogger)
                Me._LoggerD = Nothing
                Me._LoggerD2 = Nothing
                Me._LoggerH = Nothing
            Else
                Me._Logger = Nothing
                Me._LoggerH = value
                Me._LoggerD = Nothing
                Me._LoggerD2 = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tests only _LoggerH, so it is False after assigning an HTTP logger that is a
    ''' KsTcpSvrCommonLogger, because that object is kept in _Logger.
    ''' </summary>
    ReadOnly Property IsValidLoggerHttp() As Boolean
        Get
            Return (Me._LoggerH IsNot Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Same routing for DEX loggers: the common logger type goes to _Logger, anything else to
    ''' _LoggerD.
    ''' </summary>
    WriteOnly Property LoggerDex() As IKsDexLogger
        Set(ByVal value As IKsDexLogger)
            If TypeOf value Is KsTcpSvrCommonLogger Then
                Me._Logger = DirectCast(value, KsTcpSvrCommonLogger)
                Me._LoggerD = Nothing
                Me._LoggerH = Nothing
                Me._LoggerD2 = Nothing
            Else
                Me._Logger = Nothing
                Me._LoggerH = Nothing
                Me._LoggerD = value
                Me._LoggerD2 = Nothing
            End If
        End Set
    End Property

    ReadOnly Property IsValidLoggerDex() As Boolean
        Get
            Return (Me._LoggerD IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Same routing for DX-2 loggers; the previous logger is dropped without being disposed.
    ''' </summary>
    WriteOnly Property LoggerDx2() As IKsDx2Logger
        Set(ByVal value As IKsDx2Logger)
            If TypeOf value Is KsTcpSvrCommonLogger Then
                Me._Logger = DirectCast(value, KsTcpSvrCommonLogger)
                Me._LoggerD = Nothing
                Me._LoggerH = Nothing
                Me._LoggerD2 = Nothing
            Else
                Me._Logger = Nothing
                Me._LoggerH = Nothing
                Me._LoggerD = Nothing
                Me._LoggerD2 = value
            End If
        End Set
    End Property

    ReadOnly Property IsValidLoggerDx2() As Boolean
        Get
            Return (Me._LoggerD2 IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' True when any slot holds a logger. Or does not short-circuit, so all four properties are
    ''' read, which is harmless since they only test fields. True does not mean every Add method can
    ''' write: AddTimeEntry, for instance, needs _Logger specifically.
    ''' </summary>
    ReadOnly Property IsAbleToLog() As Boolean
        Get
            Return Me.IsValidLoggerComm Or Me.IsValidLoggerDex _
                Or Me.IsValidLoggerDx2 Or Me.IsValidLoggerHttp
        End Get

    End Property

    ' ------------------------ DEX-Interface --------------------------
    Public Function AddDataEntry(ByVal Request As ObleZa.Common.Server.DEX.KsDexRequest) As Boolean
        ' Common logger first, then the DEX logger. With only an HTTP or DX-2 logger set, neither
        ' branch runs and the function returns the Boolean default False; an exception from the
        ' logger also yields False. The overloads below follow this pattern with the slot shown in
        ' each.
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddDataEntry(Request)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddDataEntry(Request)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DEX response data entries use the same common-then-DEX fallback; HTTP and DX-2 loggers never
    ''' receive them.
    ''' </summary>
    Public Function AddDataEntry(ByVal Response As ObleZa.Common.Server.DEX.KsDexResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddDataEntry(Response)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddDataEntry(Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntry(ByVal Request As ObleZa.Common.Server.DEX.KsDexRequest) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Request)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraficEntry(Request)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Request and response are handed to the logger together in one call, in this order.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Request As ObleZa.Common.Server.DEX.KsDexRequest, ByVal Response As ObleZa.Common.Server.DEX.KsDexResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Request, Response)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraficEntry(Request, Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntry(ByVal Response As ObleZa.Common.Server.DEX.KsDexResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Response)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraficEntry(Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Falls back to the DEX logger, unlike the field-based overload below.
    ''' </summary>
    Public Function AddUserEntry(ByVal Request As ObleZa.Common.Server.DEX.KsDexRequest, ByVal Response As ObleZa.Common.Server.DEX.KsDexResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddUserEntry(Request, Response)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddUserEntry(Request, Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Login or logout record built from separate fields. Its fallback is the DX-2 logger, not the
    ''' DEX logger, so a wrapper holding only a DEX logger returns False here.
    ''' </summary>
    Public Function AddUserEntry(ByVal UserID As String, ByVal LogIn As Boolean, ByVal LogErrStr As String, ByVal RemEp As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddUserEntry(UserID, LogIn, LogErrStr, RemEp)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddUserEntry(UserID, LogIn, LogErrStr, RemEp)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' ------------------------ HTTP-Interface --------------------------
    Public Function AddDataEntry(ByVal Request As ObleZa.Common.Server.Http.KsHttpRequest) As Boolean
        ' HTTP request data goes only to the common logger or the HTTP logger.
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddDataEntry(Request)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddDataEntry(Request)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DX-2 transmission objects go to the common logger or the DX-2 logger; DEX and HTTP loggers
    ''' are never given them.
    ''' </summary>
    Public Function AddDataEntry(ByVal DataObj As DEX2.KsDx2DataTransmissionBase) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddDataEntry(DataObj)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddDataEntry(DataObj)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntry(ByVal DataObj As DEX2.KsDx2DataTransmissionBase) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(DataObj)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraficEntry(DataObj)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inbound and outbound objects are passed together in one call, inbound first.
    ''' </summary>
    Public Function AddTraficEntry(ByVal DataObjIn As ObleZa.Common.Server.DEX2.KsDx2DataTransmissionBase, ByVal DataObjOut As ObleZa.Common.Server.DEX2.KsDx2DataTransmissionBase) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(DataObjIn, DataObjOut)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraficEntry(DataObjIn, DataObjOut)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' HTTP response data entries use the same common-then-HTTP fallback as requests.
    ''' </summary>
    Public Function AddDataEntry(ByVal Response As ObleZa.Common.Server.Http.KsHttpResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddDataEntry(Response)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddDataEntry(Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntry(ByVal Request As ObleZa.Common.Server.Http.KsHttpRequest) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Request)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraficEntry(Request)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Request and response are logged in one traffic call, request first.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Request As ObleZa.Common.Server.Http.KsHttpRequest, ByVal Response As ObleZa.Common.Server.Http.KsHttpResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Request, Response)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraficEntry(Request, Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntry(ByVal Response As ObleZa.Common.Server.Http.KsHttpResponse) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Response)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraficEntry(Response)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a user event line but does not write it. The line holds the UTC time as dd/MM/yyyy
    ''' HH:mm:ss.fff (the slash is the current culture's date separator), the remote endpoint, an
    ''' arrow (--&gt; for login, &lt;-- otherwise), the quoted user ID, and the response code and
    ''' message. For example, RemEP "ep1", login, user "u1" and message "OK" give "&lt;time&gt; ep1
    ''' --&gt; User: "u1", Status: &lt;code&gt; - OK".
    ''' </summary>
    Function GetEventTextUserEnty(ByVal RemEP As String, ByVal Request As ObleZa.Common.Server.DEX.KsDexRequest, _
                                            ByVal Response As ObleZa.Common.Server.DEX.KsDexResponse, _
                                            ByVal IsLogIn As Boolean) As String
        ' If Request or Response is Nothing, the member access throws and the Catch builds a
        ' fallback line with the exception message, still marked LogIn or LogOut, so callers get
        ' text instead of an exception.
        Try
            If IsLogIn Then
                Return Now.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " --> User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString() _
                    & " - " & Response.ReturnMessage
            Else
                Return Now.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " <-- User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString() _
                    & " - " & Response.ReturnMessage
            End If
        Catch ex As Exception
            If IsLogIn Then
                Return Now.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " LogIn: ""GetEventTextUserEntry-Excpt.: """ & ex.Message
            Else
                Return Now.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " LogOut: ""GetEventTextUserEntry-Excpt.: """ & ex.Message
            End If
        End Try
    End Function

    ' 22.01.2017
    Public Function AddUserEntry(ByVal Data As String) As Boolean
        ' A plain user entry string goes to the common or DEX logger only; HTTP and DX-2 loggers
        ' do not receive it.
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddUserEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddUserEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any slot can take a plain traffic string; slots are tried in the order common, DEX, HTTP,
    ''' DX-2.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraficEntry(Data)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraficEntry(Data)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraficEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Error text is written through AddTraceEntry on whichever logger is present, so error entries
    ''' share the trace output of that logger. The fallback order matches AddTraceEntry below.
    ''' </summary>
    Public Function AddErrorEntry(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraceEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraceEntry(Data)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraceEntry(Data)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraceEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Overload without extra data; passing String.Empty means the composed entry ends with the
    ''' exception text.
    ''' </summary>
    Public Function AddErrorEntry(ByVal Source As String, ByVal Excpt As Exception) As Boolean
        Return AddErrorEntry(Source, Excpt, String.Empty)
    End Function
    ''' <summary>Add an Error entry to the current Logger (inserted by a caller)</summary>
    ''' <param name="Source">Caller - Entity triggering the error</param>
    ''' <param name="Excpt">Exception to be logged (described in the Error entry)</param>
    ''' <param name="Data">Addition data to be logged with the current Error entry</param>
    ''' <returns>true ... Errorentry logged (no guarantee may be provided), false otherwise</returns>
    ''' <remarks></remarks>
    Public Function AddErrorEntry(ByVal Source As String, ByVal Excpt As Exception, ByVal Data As String) As Boolean
        ' Composes one line and hands it to AddErrorEntry(String). For example, Source " Db ", an
        ' InvalidOperationException with message "a"+CrLf+"b" and Data "id=5" give "Db:
        ' [InvalidOperationException] -> a<CrLf>b // ADD. DATA: id=5". With no source, no
        ' exception and no data, the line is "No Source given: [No Exception given] No additional
        ' data given".
        Try
            Dim LogEntry As String = String.Empty
            ' Concatenating with String.Empty turns a Nothing Source into an empty string before
            ' Trim, so a missing source takes the "No Source given" branch instead of throwing.
            Source = (String.Empty & Source).Trim()
            If String.IsNullOrEmpty(Source) Then
                LogEntry = "No Source given: "
            Else
                ' Adds a colon only when one is missing: "Db" becomes "Db:", while "Db:" is left
                ' as it is.
                If Not Source.EndsWith(":") Then
                    Source = Source & ":"
                End If
                LogEntry = Source & " "
            End If
            If Excpt Is Nothing Then
                LogEntry = LogEntry & "[No Exception given] "
            Else
                Dim ExMsg As String = Excpt.Message
                ' Only CR LF pairs are replaced, keeping a multi-line message on one log line; a
                ' lone CR or LF stays in the text.
                ExMsg = ExMsg.Replace(vbCrLf, "<CrLf>")
                LogEntry = LogEntry & "[" & Excpt.GetType().Name & "] -> " & ExMsg
            End If
            ' Without an exception, Data follows the "[No Exception given] " marker directly. With
            ' an exception, Data is appended after " // ADD. DATA: " and left out entirely when
            ' empty.
            If Excpt Is Nothing Then
                If String.IsNullOrEmpty(Data) Then
                    LogEntry = LogEntry & "No additional data given"
                Else
                    LogEntry = LogEntry & Data
                End If
            Else
                If Not String.IsNullOrEmpty(Data) Then
                    LogEntry = LogEntry & " // ADD. DATA: " & Data
                End If
            End If
            Return AddErrorEntry(LogEntry)
        Catch ex As Exception
            ' Any failure while composing the text is reported as False; failures in the logger
            ' itself are already caught by AddErrorEntry(String).
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same fallback order as AddErrorEntry(String): common, DEX, HTTP, DX-2.
    ''' </summary>
    Public Function AddTraceEntry(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraceEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraceEntry(Data)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraceEntry(Data)
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraceEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Time measurements are accepted only by the common logger; with any other slot filled, or
    ''' none, nothing is written and False is returned.
    ''' </summary>
    Public Function AddTimeEntry(ByVal TimeMessureObj As KsTcpSvrMessureClass) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTimeMessure(TimeMessureObj)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' TAGs mit EX (extended) -------------------------
    Public Function AddUserEntryDex(ByVal Data As String) As Boolean
        ' In the extended variants, the common logger receives the entry with a channel tag ("DEX"
        ' here), while a plain DEX logger gets the untagged interface call. HTTP and DX-2 loggers
        ' are not used. The traffic and trace variants below work the same way.
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddUserEntryEX(Data, "DEX")
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddUserEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntryDex(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntryEX(Data, "DEX")
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraficEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraceEntryDex(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraceEntryEX(Data, "DEX")
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraceEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' ------------------------ HTTP-Interface --------------------------
    Public Function AddUserEntryHTTP(ByVal Data As String) As Boolean
        ' Same scheme with the tag "HTTP", falling back only to the HTTP logger.
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddUserEntryEX(Data, "HTTP")
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddUserEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraficEntryHTTP(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntryEX(Data, "HTTP")
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraficEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTraceEntryHTTP(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraceEntryEX(Data, "HTTP")
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraceEntry(Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' ------------------------ DEX2-Interface --------------------------
    Public Function AddTraficEntryDx2(ByVal Data As String) As Boolean
        ' The DX-2 variants fall back further: the common logger is tagged "DX-2", then the DX-2
        ' logger is called untagged, then the DEX or HTTP logger receives the text with a prefix
        ' that marks its origin. For example, Data "sent 12 bytes" with only a DEX logger becomes
        ' "[DX-2] ->sent 12 bytes".
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraficEntryEX(Data, "DX-2")
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraficEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraficEntry("[DX-2] ->" & Data)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraficEntry("[DX-2] ->" & Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same four-step fallback as AddTraficEntryDx2, calling the trace methods.
    ''' </summary>
    Public Function AddTraceEntryDx2(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddTraceEntryEX(Data, "DX-2")
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddTraceEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddTraceEntry("[DX-2] ->" & Data)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddTraceEntry("[DX-2] ->" & Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same four-step fallback, calling the user entry methods; only the DEX and HTTP fallbacks get
    ''' the "[DX-2] -&gt;" prefix.
    ''' </summary>
    Public Function AddUserEntryDx2(ByVal Data As String) As Boolean
        Try
            If Me._Logger IsNot Nothing Then
                Return Me._Logger.AddUserEntryEX(Data, "DX-2")
            ElseIf Me._LoggerD2 IsNot Nothing Then
                Return Me._LoggerD2.AddUserEntry(Data)
            ElseIf Me._LoggerD IsNot Nothing Then
                Return Me._LoggerD.AddUserEntry("[DX-2] ->" & Data)
            ElseIf Me._LoggerH IsNot Nothing Then
                Return Me._LoggerH.AddUserEntry("[DX-2] ->" & Data)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set to True at the end of Dispose(Boolean) so later calls skip the release block. The
    ''' constructors reset it explicitly, although a new Boolean field is already False.
    ''' </summary>
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes each stored logger that implements IDisposable at runtime, including one handed
        ' in by the caller, so a logger shared with other code is disposed for that code as well.
        ' Each one has its own Try so a failing Dispose does not stop the others. The fields keep
        ' their references, so Add calls after disposal still reach the same objects.
        If Not Me.disposedValue Then
            ' With disposing False nothing is released; only the flag below is set.
            If disposing Then
                If Me._Logger IsNot Nothing Then
                    Try
                        If TypeOf Me._Logger Is IDisposable Then
                            Dim o As IDisposable = Me._Logger
                            o.Dispose()
                            o = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                End If

                If Me._LoggerD IsNot Nothing Then
                    Try
                        If TypeOf Me._LoggerD Is IDisposable Then
                            Dim o As IDisposable = Me._LoggerD
                            o.Dispose()
                            o = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                End If

                If Me._LoggerD2 IsNot Nothing Then
                    Try
                        If TypeOf Me._LoggerD2 Is IDisposable Then
                            Dim o As IDisposable = Me._LoggerD2
                            o.Dispose()
                            o = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                End If

                If Me._LoggerH IsNot Nothing Then
                    Try
                        If TypeOf Me._LoggerH Is IDisposable Then
                            Dim o As IDisposable = Me._LoggerH
                            o.Dispose()
                            o = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                End If

            End If

        End If
        ' Set even when disposing was False, so a later Dispose(True) would no longer release the
        ' loggers.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in Dispose(disposing As Boolean) ein.
        Dispose(True)
        ' This class declares no finalizer; the call tells the runtime to skip finalization for
        ' this instance, which matters only if a derived class adds one.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
