' Fans each logging call out to up to three sinks: a KsSimpleAppLogWrapper, a KsSvrLogWrapper and
' an optional KsStandardLogger. Callers pick the sinks through the constructors or properties and
' set the local and remote endpoints. Those endpoints are pushed into both wrappers and also
' decide the connection flag sent with server warnings, errors and timings. Every public method
' runs the sinks in a fixed order: app wrapper, then server wrapper, then standard logger. Each
' method catches and drops every exception, so logging never throws into the caller. The app
' wrapper starts with no engine, so app logging stays silent until LogEngine is assigned.
Imports System.Runtime.CompilerServices
Imports ObleZa.Common20.Logging.Server

Namespace Logging
    Public Class KsCombinedLogWrapper
        ' Konstruktoren
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Each constructor sets only the sinks it receives. The others keep their field defaults:
        ''' an app wrapper with no engine, a newly created server wrapper, and no standard logger.
        ''' </summary>
        Public Sub New(ByVal LogEngine As KsSimpleAppLogger)
            _WrpApp.LogEngine = LogEngine
        End Sub
        Public Sub New(ByVal LogServer As KsSvrLoggerBase)
            _WrpSvr.Logger = LogServer
        End Sub
        Public Sub New(ByVal LogStdnd As KsStandardLogger)
            _StdLog = LogStdnd
        End Sub
        Public Sub New(ByVal LogEngine As KsSimpleAppLogger, ByVal LogServer As KsSvrLoggerBase)
            _WrpApp.LogEngine = LogEngine
            _WrpSvr.Logger = LogServer
        End Sub
        Public Sub New(ByVal LogEngine As KsSimpleAppLogger, ByVal LogServer As KsSvrLoggerBase, ByVal LogStdnd As KsStandardLogger)
            _WrpApp.LogEngine = LogEngine
            _WrpSvr.Logger = LogServer
            _StdLog = LogStdnd
        End Sub
        ' Properties
        Public Property LogEngine() As KsSimpleAppLogger
            Get
                Return _WrpApp.LogEngine
            End Get
            Set(ByVal value As KsSimpleAppLogger)
                _WrpApp.LogEngine = value
            End Set
        End Property
        Public Property LogServer() As KsSvrLoggerBase
            Get
                Return _WrpSvr.Logger
            End Get
            Set(ByVal value As KsSvrLoggerBase)
                _WrpSvr.Logger = value
            End Set
        End Property
        Public Property LogStandard() As KsStandardLogger
            Get
                Return _StdLog
            End Get
            Set(ByVal value As KsStandardLogger)
                _StdLog = value
            End Set
        End Property
        Public Property EndpointLocal() As String
            Get
                Return _LocEP
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so the
                ' endpoint is never Nothing. Pushing it into both wrappers keeps their entries in
                ' step, and it also feeds HasConnData.
                _LocEP = (String.Empty & value).Trim
                _WrpSvr.AddrLoc = _LocEP
                _WrpApp.EndpointLocal = _LocEP
            End Set
        End Property
        Public Property EndpointRemote() As String
            Get
                Return _RemEP
            End Get
            Set(ByVal value As String)
                _RemEP = (String.Empty & value).Trim
                _WrpSvr.AddrRem = _RemEP
                _WrpApp.EndpointRemote = _RemEP
            End Set
        End Property
        Public Property ConnectionProtocol() As String
            Get
                Return _CnnPrt
            End Get
            Set(ByVal value As String)
                _CnnPrt = (String.Empty & value).Trim
                ' Only the server wrapper receives the protocol; the app wrapper has no such
                ' setting.
                _WrpSvr.ConnProt = _CnnPrt
            End Set
        End Property
        ' Methoden
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String)
            ' Synchronized locks this instance, so one call reaches all sinks before another call
            ' on the same wrapper starts. If an earlier sink throws, the catch below also skips
            ' the later sinks for this message.
            Try
                _WrpApp.AddTrnspMsg(Message, Link)
                _WrpSvr.AddEntryConn(Message, Link, "")
                If _StdLog IsNot Nothing Then
                    If Not String.IsNullOrEmpty(Link) Then
                        ' The standard logger has no link parameter, so the link is appended to
                        ' the text, e.g. "Sent" with link "abc" becomes Sent --> Link: "abc". An
                        ' empty or Nothing link leaves the text unchanged.
                        Message &= " --> Link: """ & Link & """"
                    End If
                    _StdLog.AddTrace(Message)
                End If
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String, ByVal Source As String)
            Try
                _WrpApp.AddTrnspMsg(Message, Link, Source)
                _WrpSvr.AddEntryConn(Message, Link, Source)
                If _StdLog IsNot Nothing Then
                    If Not String.IsNullOrEmpty(Link) Then
                        Message &= " --> Link: """ & Link & """"
                    End If
                    _StdLog.AddTrace(Source, Message)
                End If
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String, ByVal Excpt As Exception)
            Try
                _WrpApp.AddTrnspMsg(Message, Link, Excpt)
                ' With an exception, the server gets an error entry built from the exception, code
                ' 0 and the link, and the standard logger gets only the exception. In that case
                ' Message reaches the app wrapper alone.
                If Excpt IsNot Nothing Then
                    _WrpSvr.AddEntryErr(Excpt, 0, Link, "")
                Else
                    _WrpSvr.AddEntryConn(Message, Link, "")
                End If
                If _StdLog IsNot Nothing Then
                    If Excpt IsNot Nothing Then
                        _StdLog.AddException(Excpt)
                    Else
                        If Not String.IsNullOrEmpty(Link) Then Message &= " --> Link: """ & Link & """"
                        _StdLog.AddTrace(Message)
                    End If
                End If
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String, ByVal Excpt As Exception, ByVal Source As String)
            Try
                _WrpApp.AddTrnspMsg(Message, Link, Excpt, Source)
                If Excpt IsNot Nothing Then
                    _WrpSvr.AddEntryErr(Excpt, 0, Link, Source)
                Else
                    _WrpSvr.AddEntryConn(Message, Link, Source)
                End If
                If _StdLog IsNot Nothing Then
                    If Excpt IsNot Nothing Then
                        _StdLog.AddException(Source, Excpt)
                    Else
                        If Not String.IsNullOrEmpty(Link) Then Message &= " --> Link: """ & Link & """"
                        _StdLog.AddTrace(Source, Message)
                    End If
                End If
            Catch ex As Exception
            End Try

        End Sub

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrace(ByVal Message As String, ByVal Source As String)
            Try
                _WrpApp.AddTrace(Message, Source)
                _WrpSvr.AddEntryTrace(Message, Source)
                If _StdLog IsNot Nothing Then _StdLog.AddTrace(Source, Message)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrace(ByVal Message As String)
            Try
                _WrpApp.AddTrace(Message)
                _WrpSvr.AddEntryTrace(Message)
                If _StdLog IsNot Nothing Then _StdLog.AddTrace(Message)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddSysMsg(ByVal Message As String, ByVal Source As String)
            Try
                _WrpApp.AddSysMsg(Message, Source)
                ' System messages become server warnings carrying the current connection flag,
                ' while the standard logger records them as plain traces.
                _WrpSvr.AddEntryWarn(Message, Source, HasConnData)
                If _StdLog IsNot Nothing Then _StdLog.AddTrace(Source, Message)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddSysMsg(ByVal Message As String)
            Try
                _WrpApp.AddSysMsg(Message)
                _WrpSvr.AddEntryWarn(Message, String.Empty, HasConnData)
                If _StdLog IsNot Nothing Then _StdLog.AddTrace(Message)
            Catch ex As Exception
            End Try

        End Sub
        Public Sub AddTimeMeasure(ByVal Start As DateTime, ByVal [End] As DateTime, ByVal Task As String)
            Try
                ' Delegates with an empty source, so both overloads share the UTC handling and
                ' formatting below.
                AddTimeMeasure(Start, [End], Task, "")
            Catch ex As Exception
            End Try

        End Sub
        Public Sub AddTimeMeasure(ByVal Start As DateTime, ByVal [End] As DateTime, ByVal Task As String, ByVal Source As String)
            Dim Msg As String
            Try
                ' Both times are normalised to UTC. Local times are converted; Unspecified times
                ' keep their ticks and are only relabelled, so an unspecified 10:00 is logged as
                ' 10:00 UTC. The duration changes only when the two inputs have different kinds.
                Select Case Start.Kind
                    Case DateTimeKind.Local
                        Start = Start.ToUniversalTime
                    Case DateTimeKind.Unspecified
                        Start = New DateTime(Start.Ticks, DateTimeKind.Utc)
                End Select
                Select Case [End].Kind
                    Case DateTimeKind.Local
                        [End] = [End].ToUniversalTime
                    Case DateTimeKind.Unspecified
                        [End] = New DateTime([End].Ticks, DateTimeKind.Utc)
                End Select
                _WrpSvr.AddEntryTime(Start, [End], Task, Source, HasConnData)
                ' The app log gets a multi-line block with German labels. The duration is
                ' formatted with the current culture and padded to 23 characters, e.g. 1.5 s apart
                ' gives "1,500.000" right-aligned under an en-US culture.
                Msg = "Aufgabe ......:" & Task & vbCrLf _
                    & "Beginn .......: " & Start.ToString("dd/MM/yyyy HH:mm:ss.fff") & vbCrLf _
                    & "Ende .........: " & [End].ToString("dd/MM/yyyy HH:mm:ss.fff") & vbCrLf _
                    & "Dauer (ms) ...: " & [End].Subtract(Start).TotalMilliseconds.ToString("#,##0.000").PadLeft(23)
                _WrpApp.AddTrace(Msg, Source)
                If _StdLog IsNot Nothing Then
                    ' The standard logger gets a shorter English form, with the source appended
                    ' only when it is non-empty.
                    Msg = "Task: """ & Task & """, Duration (ms): " & [End].Subtract(Start).TotalMilliseconds.ToString("#,##0.000") & vbCrLf _
                        & "Begin: " & Start.ToString("dd/MM/yyyy HH:mm:ss.fff") _
                        & ", End: " & [End].ToString("dd/MM/yyyy HH:mm:ss.fff")
                    If Not String.IsNullOrEmpty(Source) _
                    Then Msg &= ", Source: """ & Source & """"
                    _StdLog.AddTrace(Source, Msg)
                End If
            Catch ex As Exception
            End Try

        End Sub

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Message As String)
            Try
                _WrpApp.AddError(Message)
                ' String errors go to the server with code 0 and the source text (empty here),
                ' plus the connection flag.
                _WrpSvr.AddEntryErr(Message, 0, String.Empty, HasConnData)
                If _StdLog IsNot Nothing Then _StdLog.AddException("", Message, "")
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Message As String, ByVal Source As String)
            Try
                _WrpApp.AddError(Message, Source)
                _WrpSvr.AddEntryErr(Message, 0, Source, HasConnData)
                If _StdLog IsNot Nothing Then _StdLog.AddException(Source, Message, "")
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Excpt As Exception)
            Try
                _WrpApp.AddError(Excpt)
                _WrpSvr.AddEntryErr(Excpt, 0, String.Empty, HasConnData)
                If _StdLog IsNot Nothing Then _StdLog.AddException("", Excpt)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Excpt As Exception, ByVal Source As String)
            Try
                _WrpApp.AddError(Excpt, Source)
                _WrpSvr.AddEntryErr(Excpt, 0, Source, HasConnData)
                If _StdLog IsNot Nothing Then _StdLog.AddException(Source, Excpt)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Excpt As Exception, ByVal Message As String, ByVal Source As String)
            Try
                _WrpApp.AddError(Excpt, Message, Source)
                ' The branch depends on whether an exception is given. Without one, the message is
                ' logged as a string error. With one, the server receives both the exception and
                ' the message, while the standard logger receives only the exception.
                If Excpt Is Nothing Then
                    _WrpSvr.AddEntryErr(Message, 0, Source, HasConnData)
                    _StdLog.AddException(Source, Message, "")
                Else
                    _WrpSvr.AddEntryErr(Excpt, Message, Source, HasConnData)
                    _StdLog.AddException(Source, Excpt)
                End If
            Catch ex As Exception
            End Try

        End Sub
        ' Hilfsfunktionen
        Private ReadOnly Property HasConnData() As Boolean
            Get
                ' True when at least one endpoint is non-empty, e.g. local "" and remote "host"
                ' gives True; both empty gives False.
                Return Not (String.IsNullOrEmpty(_LocEP) And String.IsNullOrEmpty(_RemEP))
            End Get
        End Property
        ' Variable
        Private _WrpSvr As New KsSvrLogWrapper
        ''' <summary>
        ''' Created with no engine, so every app-side call is skipped until LogEngine is set.
        ''' </summary>
        Private _WrpApp As New KsSimpleAppLogWrapper(Nothing)
        Private _StdLog As KsStandardLogger = Nothing
        Private _LocEP As String = String.Empty, _RemEP As String = String.Empty
        ''' <summary>
        ''' ConnectionProtocol returns "HTTP" until it is set; the server wrapper receives a
        ''' protocol only through that setter.
        ''' </summary>
        Private _CnnPrt As String = "HTTP"
    End Class
End Namespace
