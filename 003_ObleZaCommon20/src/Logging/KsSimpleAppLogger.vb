' Formats application, system, transport and error messages into indented, UTC-timestamped text
' blocks and appends them to one log file per UTC day in the directory set through LogDir. Each
' public Add method builds a block, LogWrite adds the timestamp column and AddLogData puts it into
' a queue shared with a background thread. Start launches DoWork, which drains the queue, detects
' a day change, cleans up old files through LogFileCheck, and reopens the file through
' LogStreamOpen. Stop and Dispose set flags that end DoWork, wait up to one second, then abort the
' thread. Failures inside the logger are reported to the wrapped KsSvrLoggerBase engine, never to
' the log file.
Imports System.Text
Imports System.Threading
Imports System.IO
Imports ObleZa.Common20.Logging.Server

Namespace Logging


    ''' <summary>
    ''' Implementation eines einfachen und eigentständigen Datei-Loggers
    ''' </summary>
    Public Class KsSimpleAppLogger
        Implements IDisposable

#Region "Definitinen"

        ''' <summary>
        ''' Sleep step in milliseconds for the wait loops before a reopen or retry; those loops poll
        ''' in 20 ms steps until more than 200 ms have passed, so each wait lasts a little over 200
        ''' ms.
        ''' </summary>
        Private Const cProtEinz As Integer = 20
#End Region

#Region "Felder"
        ''' <summary>
        ''' The separator char is stored as a string so LogStreamOpen can join the directory path
        ''' and the file name by plain concatenation.
        ''' </summary>
        Private _DirSep As String = Path.DirectorySeparatorChar

        ' Threading
        Private _MyThread As Thread
        ''' <summary>
        ''' Set by Stop and Dispose to end DoWork's loops. DoWork resets it to False on exit unless
        ''' disposal is under way, which is what lets Start run again after a Stop; Start refuses
        ''' while it is still True.
        ''' </summary>
        Private _StopWork As Boolean

        ''' <summary>
        ''' Shared between callers, who enqueue in AddLogData, and the worker, which dequeues in
        ''' DoWork and LogStreamClose. Every enqueue and dequeue happens under SyncLock _LogQueue.
        ''' The unlocked Count checks in DoWork only decide whether to enter the locked drain.
        ''' </summary>
        Private _LogQueue As New Queue(Of String)

        ' SyslogEngine - internes Error-Logging
        Private _Logger As New KsSvrLogWrapper
        ' Encoding für Dateiausgabe
        Private _Enc As New UTF8Encoding()
        ' Pfade zu den Logfiles
        Private _ProtDir As DirectoryInfo = Nothing

        ' Stream zum Schreiben des Logs
        Private _ProtStrm As StreamWriter = Nothing
        ''' <summary>
        ''' UTC date of the file currently in use. DoWork compares it with today's UTC date to
        ''' detect a day change, and only LogStreamOpen moves it forward. LogFileCheck still sees
        ''' the previous day at that point, so the file just closed is the one spared from deletion.
        ''' </summary>
        Private _ProtDate As DateTime = DateTime.UtcNow.Date

        ' Error mit Binärdaten ausgeben
        Private _ProtErrorData As Boolean = True
        ''' <summary>
        ''' Number of open attempts in LogStreamOpen; the property clamps it to at least 1.
        ''' </summary>
        Private _OpenTrys As Integer = 5
        ''' <summary>
        ''' In day mode this is the age limit in days for old files; otherwise it is how many old
        ''' files are kept. See LogFileCheck.
        ''' </summary>
        Private _MaxOldLogs As Integer = 10
        ''' <summary>
        ''' Only selects the cleanup rule in LogFileCheck; the file name is date based in both
        ''' modes.
        ''' </summary>
        Private _DayMode As Boolean = True
        ''' <summary>
        ''' True makes DoWork close the file after each drain and throttle drains by _WriteInterv;
        ''' False keeps the file open and writes continuously.
        ''' </summary>
        Private _SharedFile As Boolean = False
        ''' <summary>
        ''' Minimum gap in milliseconds between two drains, consulted only when _SharedFile is True.
        ''' </summary>
        Private _WriteInterv As Integer = 2000
        ''' <summary>
        ''' Gate checked by AddTrace; entries are dropped before any formatting when it is False.
        ''' </summary>
        Private _LogTrace As Boolean = True
        ''' <summary>
        ''' Gate checked by the main AddTrnspMsg overload; every other overload ends there, so all
        ''' transport entries obey it.
        ''' </summary>
        Private _LogTrnsp As Boolean = True

#End Region

        ''' <summary>
        ''' LogDir must still be set before entries are accepted or Start succeeds; the error engine
        ''' can be assigned later through SysLogEngine.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The engine is stored in the wrapper and receives this logger's own warnings and errors.
        ''' </summary>
        Public Sub New(LogEng As KsSvrLoggerBase)
            _Logger.Logger = LogEng
        End Sub

        ''' <summary>
        ''' Verweis zum Log-Verzeichnis
        ''' </summary>
        ''' <value>Setzt oder erhält das Log-Verzeichnis</value>
        ''' <returns>Aktuelles Log-Verzeichnis</returns>
        Public Property LogDir() As DirectoryInfo
            Set(value As DirectoryInfo)
                ' Clearing the directory first stops the worker, which flushes the queue into the
                ' open file and closes it, so nothing is pending against a directory that no
                ' longer exists. After that, AddLogData rejects new entries.
                If value Is Nothing Then
                    ' Dateien schließen
                    [Stop]()
                    _ProtDir = Nothing
                Else
                    ' A new directory is not applied to a file that is already open. Shared mode
                    ' reopens on every drain and picks it up at once; otherwise it takes effect at
                    ' the next reopen, on a day change or after the stream was closed.
                    _ProtDir = value
                End If
            End Set
            Get
                Return _ProtDir
            End Get
        End Property

        ''' <summary>
        ''' Verweis zur Error-Logging-Engine
        ''' </summary>
        ''' <value>Setzt oder erhält die Error-Logging-Engine</value>
        ''' <returns>Instanz der Error-Logging-Engine</returns>
        Public Property SysLogEngine As KsSvrLoggerBase
            Set(value As KsSvrLoggerBase)
                _Logger.Logger = value
            End Set
            Get
                Return _Logger.Logger
            End Get
        End Property

        ''' <summary>
        ''' Anzahl der Versuche die Logdatei zu öffnen
        ''' (1= keine Wiederholung; Min.= 1; Default= 5)
        ''' </summary>
        ''' <value>1 = keine Wiederholung; Min.: 1</value>
        ''' <returns>Versuche die Logdatei zu öffnen</returns>
        ''' <remarks></remarks>
        Public Property LogOpenTries As Integer
            Get
                Return _OpenTrys
            End Get
            Set(value As Integer)
                ' Values below 1 become 1, which means a single attempt with no retry.
                If value < 1 Then value = 1
                _OpenTrys = value
            End Set
        End Property

        ''' <summary>
        ''' Anzahl zu behaltener Logs
        ''' </summary>
        ''' <value>Minimum: 1; Maximum: 366</value>
        ''' <returns>Anzahl zu behaltener Logs</returns>
        ''' <remarks></remarks>
        Public Property MaxOldLogs As Integer
            Get
                Return _MaxOldLogs
            End Get
            Set(value As Integer)
                ' Clamps to 1..366; for example 0 becomes 1 and 500 becomes 366.
                If value < 1 Then
                    value = 1
                ElseIf value > 366 Then
                    value = 366
                End If
                _MaxOldLogs = value
            End Set
        End Property

        ''' <summary>
        ''' Logging täglich in eigene Datei
        ''' </summary>
        ''' <value>TRUE- tägliche Einzeldateien; FALSE- eine Datei für alle Tage</value>
        ''' <returns>TRUE- tägliche Einzeldateien; FALSE- eine Datei für alle Tage</returns>
        ''' <remarks></remarks>
        <Obsolete("Diese Eigenschaft sollte wegen der falschen Schreibweise nicht mehr verwendet werden")>
        Public Property LogDayMoe As Boolean
            Get
                ' Obsolete alias backed by the same _DayMode field as LogDayMode, so both names
                ' always read and write the same value.
                Return _DayMode
            End Get
            Set(value As Boolean)
                _DayMode = value
            End Set
        End Property

        ''' <summary>
        ''' Logging täglich in eigene Datei
        ''' </summary>
        ''' <value>TRUE- tägliche Einzeldateien; FALSE- eine Datei für alle Tage</value>
        ''' <returns>TRUE- tägliche Einzeldateien; FALSE- eine Datei für alle Tage</returns>
        ''' <remarks></remarks>
        Public Property LogDayMode As Boolean
            Get
                Return _DayMode
            End Get
            Set(value As Boolean)
                _DayMode = value
            End Set
        End Property

        ''' <summary>
        ''' soll im Fehlerfalle Fehlerbinärdaten ausgeben
        ''' </summary>
        ''' <value>TRUE- Binäre Fehlerdaten ausgeben; FALSE- nur Text ausgeben</value>
        ''' <returns>TRUE- Binäre Fehlerdaten ausgeben; FALSE- nur Text ausgeben</returns>
        ''' <remarks></remarks>
        Public Property LogErrorData As Boolean
            Get
                Return _ProtErrorData
            End Get
            Set(value As Boolean)
                _ProtErrorData = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt an obs sich um einen Log-Eintrag handelt, der als Meldung zur Applikations-Nachverfolgung gedacht ist
        ''' </summary>
        ''' <value>True- Nachverfolgungseinträge aktivieren; False- Nachverfolgungseinträge verwerfen</value>
        ''' <returns>True- Nachverfolgungseinträge aktiviert; False- Nachverfolgungseinträge verworfen</returns>
        Public Property LogTrace As Boolean
            Get
                Return _LogTrace
            End Get
            Set(value As Boolean)
                _LogTrace = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt an ob sich UMs Nachverfolgungseinträge der Transportmeldungen und -fehler handelt
        ''' </summary>
        ''' <value>True- Transportmeldungen aktivieren; False- Transportmeldungen verwerfen</value>
        ''' <returns>True- Transportmeldungen aktiviert; False- Transportmeldungen verworfen</returns>
        Public Property LogTransport As Boolean
            Get
                Return _LogTrnsp
            End Get
            Set(value As Boolean)
                _LogTrnsp = value
            End Set
        End Property

        ''' <summary>
        ''' Gemeinsam genutzte Logdatei (wird nach jedem Schreiben geschlossen)
        ''' </summary>
        ''' <value>TRUE- Datei nach dem Schreiben schließen; FALSE- Datei offen halten</value>
        ''' <returns>TRUE- Datei nach dem Schreiben schließen; FALSE- Datei offen halten</returns>
        ''' <remarks></remarks>
        Public Property SharedLog As Boolean
            Get
                Return _SharedFile
            End Get
            Set(value As Boolean)
                _SharedFile = value
            End Set
        End Property

        ''' <summary>
        ''' Interval in dem maximal ins Log-File geschrieben wird
        ''' </summary>
        ''' <value>Millisekunden; MINIMUM = 100; MAXIMUM = 300.000</value>
        ''' <returns>Millisekunden</returns>
        Public Property WriteInterval As Integer
            Get
                Return _WriteInterv
            End Get
            Set(value As Integer)
                ' Clamps to 100..300000 ms; for example 50 becomes 100. The value only matters
                ' while SharedLog is True.
                If value < 100 Then
                    value = 100
                ElseIf value > 300000 Then
                    value = 300000
                End If
                _WriteInterv = value
            End Set
        End Property

        ''' <summary>
        ''' gibt an, ob der interne Thread läuft
        ''' </summary>
        ''' <returns>TRUE=Läuft/ FALSE=Läuft nicht</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsWorking() As Boolean
            Get
                ' Each side is mapped to 1 or 0 and combined with And. The result is True only if
                ' a thread exists whose state has neither the Unstarted nor the Stopped bit and no
                ' stop or disposal is pending. Right after Stop sets _StopWork this already reads
                ' False, even while the thread may still be finishing.
                Return (If((_MyThread IsNot Nothing) AndAlso
                    ((_MyThread.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped)) = 0), 1, 0) And
                    If(Not _StopWork And Not _disposedValue And Not _Disposing, 1, 0)) <> 0
            End Get
        End Property

#Region "unmanaged"
        Public ReadOnly Property DoDispose As Boolean
            Get
                ' True as soon as Dispose has begun, unlike IsDisposed, which turns True only when
                ' Dispose has finished.
                Return _disposedValue Or _Disposing
            End Get
        End Property
#End Region

#Region "Daten in Logfile schreiben"
        ''' <summary>
        ''' Startet das Ausgabe-Thread
        ''' </summary>
        ''' <returns>True- Thread konnte gestartet werden; False- Konnte nicht gestartet werden</returns>
        Public Function Start() As Boolean
            Try
                ' Defaults to success; only the guard below and the catch change it.
                Start = True
                ' Wurde Stop aufgerufen? ==> Warten bis Beendet ist
                If _disposedValue Or _Disposing Or _StopWork Or (_ProtDir Is Nothing) Then
                    ' Refused while disposing, while a previous Stop has not yet finished (DoWork
                    ' clears _StopWork on exit), or while no directory is set.
                    Start = False
                    Exit Function
                End If

                ' Läuft schon? ==> ENDE
                If _MyThread IsNot Nothing Then
                    ' An existing thread counts as running, so repeated Start calls never create a
                    ' second worker.
                    Start = True
                    Exit Function
                End If

                ' Neuen Thread erzeugen
                _MyThread = New Thread(AddressOf DoWork)
                With _MyThread
                    ' As a background thread it does not keep the process alive. Entries still
                    ' queued at process exit are written only if Stop or Dispose ran first.
                    .IsBackground = True
                    .Name = "Cmn20AppLog"
                    .Start()
                End With
            Catch ex As Exception
                ' Any failure, for example while creating or starting the thread, is reported to
                ' the engine and turns the result to False.
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.Start")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stoppt das Ausgabe-Thread
        ''' </summary>
        ''' <returns>True- Thread konnte gestoppt werden; False- Konnte nicht gestoppt werden</returns>
        Public Function [Stop]() As Boolean
            Try
                [Stop] = True
                ' Läuft schon? ==> ENDE
                If _disposedValue Or _Disposing Or _StopWork Or (_MyThread Is Nothing) Then
                    ' Nothing to stop, or a stop or disposal is already in progress; this counts
                    ' as success.
                    [Stop] = True
                    Exit Function
                End If
                ' DoWork sees this flag in its loop conditions and in its drain loops, then sets
                ' _MyThread to Nothing on exit; the polling below waits for exactly that.
                _StopWork = True
                Dim _StartZeit As DateTime = DateTime.UtcNow
                Dim _Ende As Boolean = False
                Do
                    ' Polls every 10 ms; after a little over one second without DoWork finishing,
                    ' the loop ends anyway.
                    _Ende = DateTime.UtcNow.Subtract(_StartZeit).TotalMilliseconds > 1000
                    System.Threading.Thread.Sleep(10)
                Loop Until (_MyThread Is Nothing) Or _Ende
                ' The thread did not finish within the grace period. It is aborted, followed by a
                ' second wait of about one second. If Abort throws, the catch logs it and Stop
                ' returns False.
                If (_MyThread IsNot Nothing) Then
                    ' Thread beenden
                    _MyThread.Abort()

                    _StartZeit = DateTime.UtcNow
                    _Ende = False
                    Do
                        _Ende = DateTime.UtcNow.Subtract(_StartZeit).TotalMilliseconds > 1000
                        System.Threading.Thread.Sleep(10)
                    Loop Until (_MyThread Is Nothing) Or _Ende
                End If
                ' The result is True only if DoWork actually cleared _MyThread, not merely because
                ' the waits ran out.
                [Stop] = (_MyThread Is Nothing)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.Stop")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Synchronized locks on the instance, so all Add methods of one logger run one at a time.
        ''' This overload supplies no exception and no source.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String)
            AddTrnspMsg(Message, Link, Nothing, "")
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String, Source As String)
            ' Same as the two-argument form, with a source line added.
            AddTrnspMsg(Message, Link, Nothing, Source)
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String, Excpt As Exception)
            ' An exception switches the header to the error variant and adds the exception
            ' details.
            AddTrnspMsg(Message, Link, Excpt, "")
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String, Excpt As Exception, Source As String)
            ' Empty endpoints are passed on so the main overload leaves out both endpoint lines.
            AddTrnspMsg(Message, Link, Excpt, Source, String.Empty, String.Empty)
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String, Source As String, LocalEP As String, RemoteEP As String)
            ' Endpoint variant without exception; it ends in the main overload like every other
            ' transport overload.
            AddTrnspMsg(Message, Link, Nothing, Source, LocalEP, RemoteEP)
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String, Excpt As Exception, LocalEP As String, RemoteEP As String)
            ' Endpoint variant without a source, so no Quelle (A) line is written.
            AddTrnspMsg(Message, Link, Excpt, "", LocalEP, RemoteEP)
        End Sub

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(Message As String, Link As String, Excpt As Exception, Source As String, LocalEP As String, RemoteEP As String)
            Try
                ' Disabled transport logging drops the entry before anything is formatted.
                If Not _LogTrnsp Then Exit Sub

                ' The timestamp is taken before formatting, so the entry shows the call time, not
                ' the time it was queued or written.
                Dim _EntryZeit As DateTime = DateTime.UtcNow
                ' Concatenating with String.Empty turns Nothing into an empty string, so Trim
                ' cannot throw and the IsNullOrEmpty checks below drop blank endpoints.
                LocalEP = (String.Empty & LocalEP).Trim
                RemoteEP = (String.Empty & RemoteEP).Trim

                Dim sb As New StringBuilder
                If Excpt IsNot Nothing Then
                    sb.AppendLine("FEHLER - Transport")
                    sb.AppendLine("------------------")
                Else
                    sb.AppendLine("MELDUNG - Transport")
                    sb.AppendLine("-------------------")
                End If
                If Not String.IsNullOrEmpty(Source) Then
                    ' Each label is padded with dots to 23 chars, and ": " brings the value to
                    ' column 25, which is why GetMLString gets an indent of 25. For example,
                    ' "Link" becomes "Link" plus 19 dots, and continuation lines of a value line
                    ' up under its first character.
                    sb.AppendLine("Quelle (A)".PadRight(23, "."c) & ": " & Source)
                End If
                ' The Link line is written even when Link is empty or Nothing, unlike the optional
                ' lines around it.
                sb.AppendLine("Link".PadRight(23, "."c) & ": " & Link)
                If Not String.IsNullOrEmpty(LocalEP) Then
                    sb.AppendLine("Lokaler Endpunkt".PadRight(23, "."c) & ": " & LocalEP)
                End If
                If Not String.IsNullOrEmpty(RemoteEP) Then
                    sb.AppendLine("Entfernter Endpunkt".PadRight(23, "."c) & ": " & RemoteEP)
                End If
                ' A multi-line message keeps its first line after the label and indents the rest
                ' by 25 spaces; LogWrite later adds its 35-char time column in front of every
                ' line.
                sb.AppendLine("Meldung:".PadRight(23, "."c) & ": " & GetMLString(25, Message))
                If Excpt IsNot Nothing Then
                    sb.AppendLine("Fehlerinformation".PadRight(23, "."c) & ": " & GetErrString(25, Excpt, _ProtErrorData))
                End If

                ' The result of LogWrite is ignored; if no directory is set, the entry is silently
                ' dropped.
                Call LogWrite(sb.ToString, _EntryZeit)
            Catch ex As Exception
                ' Errors go to the engine instead of this logger's own queue, so a failing entry
                ' cannot feed back into the same file.
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.AddTrnspMsg")
            End Try
        End Sub

        ''' <summary>
        ''' Versucht Trace-Eintrag (Applikationsmeldung) in Logfile zu sichern
        ''' </summary>
        ''' <param name="Message">Zu sichernde Nachricht</param>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrace(Message As String, Source As String)
            Try
                ' With tracing disabled nothing is formatted or queued.
                If Not _LogTrace Then Exit Sub

                ' Captured before formatting so the logged time is the moment of the call.
                Dim _EntryZeit As DateTime = DateTime.UtcNow
                Dim sb As New StringBuilder
                sb.AppendLine("MELDUNG - Allgemein")
                sb.AppendLine("-------------------")
                If Not String.IsNullOrEmpty(Source) Then
                    sb.AppendLine("Quelle (A)".PadRight(23, "."c) & ": " & Source)
                End If
                ' Same 23+2 column layout as the transport entries, so continuation lines start at
                ' column 25.
                sb.AppendLine("Meldung:".PadRight(23, "."c) & ": " & GetMLString(25, Message))

                ' Like the other Add methods, this accepts the entry even if the worker is not
                ' running; it waits in the queue until Start drains it.
                Call LogWrite(sb.ToString, _EntryZeit)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.AddTrace")
            End Try
        End Sub

        ''' <summary>
        ''' Versucht Trace-Eintrag (Applikationsmeldung) ohne Quellangabe in Logfile zu sichern
        ''' </summary>
        ''' <param name="Message">Zu sichernde Nachricht</param>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddTrace(Message As String)
            Try
                ' Checks the gate here too, so a disabled trace skips the call to the other
                ' overload entirely.
                If Not _LogTrace Then Exit Sub
                AddTrace(Message, "")
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' System messages have no enable flag and are always queued while a directory is set.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddSysMsg(Message As String, Source As String)
            Try
                Dim _EntryZeit As DateTime = DateTime.UtcNow
                Dim sb As New StringBuilder
                sb.AppendLine("MELDUNG - System")
                sb.AppendLine("----------------")
                If Not String.IsNullOrEmpty(Source) Then
                    sb.AppendLine("Quelle (A)".PadRight(23, "."c) & ": " & Source)
                End If
                sb.AppendLine("Meldung:".PadRight(23, "."c) & ": " & GetMLString(25, Message))
                ' Same path as the other entry types: LogWrite adds the timestamp, then AddLogData
                ' enqueues the block.
                Call LogWrite(sb.ToString, _EntryZeit)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.AddSysMsg")
            End Try
        End Sub
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddSysMsg(Message As String)
            Try
                ' An empty source makes the other overload leave out the Quelle (A) line;
                ' exceptions are swallowed without a report.
                AddSysMsg(Message, "")
            Catch ex As Exception

            End Try
        End Sub
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddError(Message As String)
            ' Goes to the three-argument overload with no exception, so only the placeholder rules
            ' for source and message apply.
            AddError(Nothing, Message, "")
        End Sub
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddError(Message As String, Source As String)
            ' Same as above with a source; a Nothing message leaves out the Meldung line.
            AddError(Nothing, Message, Source)
        End Sub
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddError(Excpt As Exception)
            ' Calls the three-argument overload, not AddError(Exception, String), so an empty
            ' source becomes "./." and no message line is written.
            AddError(Excpt, "", "")
        End Sub
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddError(Excpt As Exception, Source As String)
            Try
                Dim _EntryZeit As DateTime = DateTime.UtcNow
                Dim sb As New StringBuilder
                sb.AppendLine("FEHLER - allgemein")
                sb.AppendLine("------------------")
                ' After this step Source is never empty. No source and no exception gives "keine
                ' Angabe", no source with an exception gives "./.", so the Quelle (A) line below
                ' is always present.
                If String.IsNullOrEmpty(Source) And Excpt Is Nothing Then
                    Source = "keine Angabe"
                ElseIf String.IsNullOrEmpty(Source) Then
                    Source = "./."
                End If
                If Not String.IsNullOrEmpty(Source) Then
                    sb.AppendLine("Quelle (A)".PadRight(23, "."c) & ": " & Source)
                End If
                If Excpt IsNot Nothing Then
                    ' Quelle (A) is the caller's source and Quelle (B) the exception's own Source
                    ' property; a Nothing Source just leaves the value empty.
                    sb.AppendLine("Quelle (B)".PadRight(23, "."c) & ": " & Excpt.Source)
                    ' Error details use an indent of 25 like the other values; if LogErrorData is
                    ' True, a base64 block follows.
                    sb.AppendLine("Fehlerinformation".PadRight(23, "."c) & ": " & GetErrString(25, Excpt, _ProtErrorData))
                End If
                Call LogWrite(sb.ToString, _EntryZeit)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.AddError")
            End Try
        End Sub
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Sub AddError(Excpt As Exception, Message As String, Source As String)
            Try
                Dim _EntryZeit As DateTime = DateTime.UtcNow
                Dim sb As New StringBuilder
                sb.AppendLine("FEHLER - allgemein")
                sb.AppendLine("------------------")
                ' Only when all three inputs are empty do both placeholders appear. Otherwise an
                ' empty source alone becomes "./.", so the source line is always written and the
                ' message line only if there is text.
                If (String.IsNullOrEmpty(Source)) And (String.IsNullOrEmpty(Message)) And (Excpt Is Nothing) Then
                    Source = "keine Angabe"
                    Message = "keine Meldung, kein Fehlerobjekt!"
                ElseIf String.IsNullOrEmpty(Source) Then
                    Source = "./."
                End If
                If Not String.IsNullOrEmpty(Source) Then
                    sb.AppendLine("Quelle (A)".PadRight(23, "."c) & ": " & Source)
                End If
                If Not String.IsNullOrEmpty(Message) Then
                    sb.AppendLine("Meldung:".PadRight(23, "."c) & ": " & GetMLString(25, Message))
                End If
                If Excpt IsNot Nothing Then
                    sb.AppendLine("Quelle (B)".PadRight(23, "."c) & ": " & Excpt.Source)
                    sb.AppendLine("Fehlerinformation".PadRight(23, "."c) & ": " & GetErrString(25, Excpt, _ProtErrorData))
                End If
                ' The block always holds at least the header and the source line, even if message
                ' and exception are missing.
                Call LogWrite(sb.ToString, _EntryZeit)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.AddError")
            End Try
        End Sub

        ''' <summary>
        ''' Thread - Methode zur Abarbeitung der Sendungen
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DoWork()
            ' The outer Try/Finally makes sure the file is closed and the thread state reset even
            ' if the inner catch fails, and also when the thread is aborted.
            Try
                Try
                    ' The mode is read once at thread start; changing SharedLog while running
                    ' takes effect only after Stop and Start.
                    If _SharedFile Then
                        ' Nothing here means DateTime.MinValue, so the first drain passes the
                        ' interval check at once.
                        Dim _LastLog As DateTime = Nothing
                        Do
                            ' Throttle: with WriteInterval 2000, entries logged within two seconds
                            ' of a drain wait and are written together in the next file open.
                            If (_LogQueue.Count > 0) And DateTime.UtcNow.Subtract(_LastLog).TotalMilliseconds > _WriteInterv Then
                                Dim _Counter As Integer = 0
                                Dim _CheckLogOldZeit As DateTime

                                ' Gehört das Log-File zum aktuellen Tag?
                                If _ProtDate <> DateTime.UtcNow.Date Then
                                    ' Stream wieder schließen
                                    LogStreamClose()
                                    ' Marks the start of the wait of just over 200 ms that runs
                                    ' between cleanup and reopen.
                                    _CheckLogOldZeit = DateTime.UtcNow

                                    ' Dateien tauschen und bisherige löschen
                                    LogFileCheck(_DayMode)

                                    ' Warten
                                    Do
                                        ' Polls in 20 ms steps until more than 200 ms have passed.
                                        Threading.Thread.Sleep(cProtEinz)
                                    Loop Until DateTime.UtcNow.Subtract(_CheckLogOldZeit).TotalMilliseconds > 200

                                    ' Stream neu öffnen
                                    _Logger.AddEntryTrace("Will open application-log (day-change)!", "KsSimpleAppLogger.DoWork")
                                    ' Reopening moves _ProtDate to the new day, so the next pass
                                    ' no longer sees a day change.
                                    Call LogStreamOpen()
                                ElseIf _ProtStrm Is Nothing Then
                                    ' The file is normally closed between drains in this mode, so
                                    ' almost every drain opens it here first.
                                    Call LogStreamOpen()
                                End If

                                ' Schreiben
                                SyncLock _LogQueue
                                    ' Alle Daten in Loggerdatei aus Array libertragen
                                    Do While (_LogQueue.Count > 0) And (_ProtStrm IsNot Nothing) And Not (_disposedValue Or _Disposing Or _StopWork)
                                        ' Gelesenen Block in Logdatei kopieren (schreiben)
                                        _Counter += 1
                                        ' The writer is locked while it is used. Both locks are
                                        ' re-entrant, so LogStreamClose can lock them again on
                                        ' this thread.
                                        SyncLock _ProtStrm
                                            ' The block already ends with a line break from
                                            ' LogWrite; WriteLine adds one more, so entries are
                                            ' separated by an empty line.
                                            _ProtStrm.WriteLine(_LogQueue.Dequeue)
                                            ' LogStreamClose drains every remaining entry into the
                                            ' still-open file before it closes it and sets
                                            ' _ProtStrm to Nothing. So the loop runs only once and
                                            ' a whole batch shares one open/close cycle.
                                            _ProtStrm.Flush()
                                            ' Log-Stream schließen
                                            Call LogStreamClose()
                                        End SyncLock
                                    Loop
                                    ' Taken after the drain, so the interval counts from the end
                                    ' of this write.
                                    _LastLog = DateTime.UtcNow
                                End SyncLock
                            Else
                                ' Short sleep when there is nothing to write or the interval has
                                ' not passed.
                                System.Threading.Thread.Sleep(10)
                            End If
                        Loop Until _StopWork Or _disposedValue Or _Disposing
                    Else
                        ' Non-shared mode keeps the file open between writes and has no write
                        ' throttle.
                        Do
                            ' Schreiben
                            If _LogQueue.Count > 0 Then
                                ' Limits a pass to 10 entries, so the day-change check runs again
                                ' after at most 10 writes.
                                Dim _Counter As Integer = 0
                                Dim _CheckLogOldZeit As DateTime
                                ' Gehört das Log-File zum aktuellen Tag?
                                If _ProtDate <> DateTime.UtcNow.Date Then
                                    ' Stream wieder schließen
                                    LogStreamClose()
                                    ' Marks the start of the wait of just over 200 ms before the
                                    ' new file is opened.
                                    _CheckLogOldZeit = DateTime.UtcNow

                                    ' Dateien tauschen und bisherige löschen
                                    LogFileCheck(_DayMode)

                                    ' Warten
                                    Do
                                        ' Same 20 ms polling as in the shared branch.
                                        Threading.Thread.Sleep(cProtEinz)
                                    Loop Until DateTime.UtcNow.Subtract(_CheckLogOldZeit).TotalMilliseconds > 200

                                    ' Stream neu öffnen
                                    _Logger.AddEntryTrace("Will open application-log (day-change)!", "KsSimpleAppLogger.DoWork")
                                    ' If opening fails, _ProtStrm stays Nothing, the drain below
                                    ' is skipped, and the entries stay queued for the next pass.
                                    Call LogStreamOpen()
                                ElseIf _ProtStrm Is Nothing Then
                                    _Logger.AddEntryTrace("Will open application-log (log is closed)!", "KsSimpleAppLogger.DoWork")
                                    ' Also reached after a failed open or when the base stream was
                                    ' not writable, so each pass with queued entries makes a new
                                    ' open attempt.
                                    Call LogStreamOpen()
                                End If

                                ' Schreiben
                                SyncLock _LogQueue
                                    ' Alle Daten in Loggerdatei aus Array libertragen
                                    Do While (_LogQueue.Count > 0) And (_Counter < 10) And (_ProtStrm IsNot Nothing) And Not (_disposedValue Or _Disposing Or _StopWork)
                                        ' Gelesenen Block in Logdatei kopieren (schreiben)
                                        _Counter += 1
                                        ' Stop, Dispose and the 10-entry limit are all checked
                                        ' before each write, so a stop request ends the batch
                                        ' early.
                                        SyncLock _ProtStrm
                                            _ProtStrm.WriteLine(_LogQueue.Dequeue)
                                            ' Flushing after each entry puts the data into the
                                            ' file at once, since the writer stays open for long
                                            ' periods.
                                            _ProtStrm.Flush()
                                        End SyncLock
                                    Loop
                                End SyncLock
                            Else
                                ' Idle polling every 10 ms while the queue is empty.
                                System.Threading.Thread.Sleep(10)
                            End If
                        Loop Until _StopWork Or _disposedValue Or _Disposing
                    End If
                Catch ex As Exception
                    ' An unexpected error ends the worker; after the cleanup below, Start is
                    ' needed to run it again.
                    _Logger.AddEntryErr(ex, "KsSimpleAppLogger.DoWork")
                End Try
            Finally
                ' During Dispose, closing is left to Dispose itself, which calls LogStreamClose
                ' after the thread has ended.
                If Not (_disposedValue Or _Disposing) Then
                    Call LogStreamClose()
                End If
            End Try
            ' Clearing this is the signal that Stop and Dispose poll for, and it lets a later
            ' Start create a new thread.
            _MyThread = Nothing
            ' Not reset during disposal, so Start keeps refusing on a disposed logger.
            If Not (_disposedValue Or _Disposing) Then _StopWork = False
        End Sub

        ''' <summary>
        ''' Komplette Daten noch speichern und schließen
        ''' </summary>
        ''' <returns>TRUE=Erfolg; FALSE= Fehler beim Schließen</returns>
        ''' <remarks></remarks>
        Private Function LogStreamClose() As Boolean
            Try
                ' Defaults to success, including when there is no open stream.
                LogStreamClose = True

                ' LogfileStream existent und kann geschrieben werden?
                If (_ProtStrm IsNot Nothing) AndAlso (_ProtStrm.BaseStream.CanWrite) Then
                    ' Alle Daten in Loggerdatei aus Array libertragen
                    SyncLock _LogQueue
                        ' Everything still queued goes into the current file first. Closing is
                        ' therefore also the flush on stop, and on a day change queued entries
                        ' land in the old day's file.
                        Do While _LogQueue.Count > 0
                            ' Gelesenen Block in Logdatei kopieren (schreiben)
                            SyncLock _ProtStrm
                                _ProtStrm.WriteLine(_LogQueue.Dequeue)
                                _ProtStrm.Flush()
                            End SyncLock
                        Loop
                    End SyncLock
                    Try
                        ' Each flush, close and dispose step has its own Try, so a failure in one
                        ' is logged and the remaining steps still run.
                        _ProtStrm.Flush()
                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose[Flush]")
                    End Try
                    Try
                        _ProtStrm.BaseStream.Flush()
                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose[Flush BS]")
                    End Try
                    Try
                        _ProtStrm.Close()
                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose[Close]")
                    End Try
                    Try
                        If _ProtStrm.BaseStream IsNot Nothing Then _ProtStrm.BaseStream.Close()
                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose[Close BS]")
                    End Try
                    Try
                        _ProtStrm.Dispose()
                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose[Dispose]")
                    End Try
                    Try
                        If _ProtStrm.BaseStream IsNot Nothing Then _ProtStrm.BaseStream.Dispose()
                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose[Dispose BS]")
                    End Try
                    ' Cleared only when the close path ran; a stream whose base stream was not
                    ' writable stays assigned.
                    _ProtStrm = Nothing
                End If
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamClose")
                ' Only a failure outside the individual steps reaches here, for example while
                ' draining the queue.
                Return False
            End Try
            ' Reached when the stream existed but its base stream could not write: the steps were
            ' skipped, the result is still True, and the engine gets an error that the stream is
            ' still open.
            If LogStreamClose AndAlso (_ProtStrm IsNot Nothing) Then _Logger.AddEntryErr("Closing applicationlog failed. Stream still open!")
        End Function

        ''' <summary>
        ''' Logfile  öffnen
        ''' </summary>
        ''' <returns>TRUE= geöffnet und frei (für alles) / FALSE - kann nicht geöffnet werden</returns>
        ''' <remarks></remarks>
        Private Function LogStreamOpen() As Boolean
            Try
                ' Defaults to success; only the missing directory and the final failed attempt
                ' turn it to False.
                LogStreamOpen = True
                If _disposedValue Or _Disposing Then
                    ' During disposal no file is opened; the result stays True so the Finally
                    ' block issues no warning.
                    LogStreamOpen = True
                    Exit Function
                End If

                ' Prüfen ob schon offen
                If _ProtStrm IsNot Nothing Then
                    ' Geöffnet ==> Schließen
                    _Logger.AddEntryTrace("Will close stream before reopen!", "KsSimpleAppLogger.LogStreamOpen")
                    ' An open stream is closed first, which also drains the queue into the old
                    ' file, and the loop below waits just over 200 ms before the new open.
                    Call LogStreamClose()
                    Dim _CheckLogTmZeit As DateTime = DateTime.UtcNow
                    Do
                        Threading.Thread.Sleep(cProtEinz)
                    Loop Until DateTime.UtcNow.Subtract(_CheckLogTmZeit).TotalMilliseconds > 200
                End If

                ' Verzeichnis ok?
                If _ProtDir Is Nothing Then
                    _Logger.AddEntryWarn("No valid application-log-directory!", "KsSimpleAppLogger.LogStreamOpen")
                    ' Without a directory the stream stays Nothing and DoWork keeps the entries
                    ' queued.
                    Return False
                End If

                ' Prüfen ob es sich noch um das aktuelle Datum handelt
                If _ProtDate <> DateTime.UtcNow.Date Then
                    ' This is the only place where _ProtDate moves forward, so the day-change
                    ' check in DoWork ends only after a reopen.
                    _ProtDate = DateTime.UtcNow.Date
                End If

                ' The file name is the UTC date in the pattern yyyy_MM_dd_LOG.TXT; LogFileCheck
                ' depends on this pattern for its search mask, its sorting and its date parsing.
                Dim _FilePrt As New FileInfo(_ProtDir.FullName & _DirSep & _ProtDate.ToString("yyyy_MM_dd_LOG.TXT"))

                With _FilePrt
                    ' Log-Verzeichnis erzeugen
                    If Not .Directory.Exists Then
                        ' Creates the directory with any missing parents; Refresh updates the
                        ' cached FileInfo state afterwards.
                        .Directory.Create()
                        .Refresh()
                    End If

                    ' Log-Strom öffnen
                    Dim _Trys As Integer = _OpenTrys
                    ' Runs at most _OpenTrys times and stops as soon as a writer exists.
                    Do While (_Trys > 0) And (_ProtStrm Is Nothing)
                        _Trys -= 1
                        Try
                            .Refresh()
                            ' Append mode adds to an existing file of the same day. FileShare.Read
                            ' lets other processes read the file while it is open, but not write
                            ' to it.
                            _ProtStrm = New StreamWriter(.Open(FileMode.Append, FileAccess.Write, FileShare.Read), New UTF8Encoding())
                        Catch ex As Exception
                            ' The last failure is passed on to the outer catch, which logs it and
                            ' returns False.
                            If _Trys < 1 Then Throw ex
                            ' Example: with LogOpenTries 5, the first failure reports "try 1 of
                            ' 5".
                            _Logger.AddEntryWarn("Can not open log (try " & (_OpenTrys - _Trys).ToString & " of " & _OpenTrys.ToString & ")", "KsSimpleAppLogger.LogStreamOpen")

                            ' Ein wenig warten
                            Dim _CheckLogTmZeit As DateTime = DateTime.UtcNow
                            Do
                                Threading.Thread.Sleep(cProtEinz)
                            Loop Until DateTime.UtcNow.Subtract(_CheckLogTmZeit).TotalMilliseconds > 200
                        End Try
                    Loop
                End With
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogStreamOpen")
                Return False
            Finally
                ' Warnings are issued only for a False result; they tell apart a stream that is
                ' still missing from one that unexpectedly exists.
                If Not LogStreamOpen Then
                    If (_ProtStrm Is Nothing) And Not (_Disposing Or _disposedValue) Then
                        _Logger.AddEntryWarn("Could not open application-log!", "KsSimpleAppLogger.LogStreamOpen")
                    End If
                    If (_ProtStrm IsNot Nothing) Then
                        _Logger.AddEntryWarn("Open application-log, failed, stream is (already) existing!", "KsSimpleAppLogger.LogStreamOpen")
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Vorhandene Logdateien anhand der Kriterien prüfen und bei Fehlern bereinigen
        ''' </summary>
        ''' <param name="DayMode">TRUE- eine Datei pro Tag</param>
        ''' <returns>Erfolgsstatus</returns>
        Private Function LogFileCheck(DayMode As Boolean) As Boolean
            Try
                ' Built from _ProtDate, which during a day change still holds the previous day, so
                ' the file that was just closed is never deleted.
                Dim _Today As String = _ProtDate.ToString("yyyy_MM_dd_LOG.TXT")
                ' Cutoff date: today's UTC date minus _MaxOldLogs days; for example, with 10 it
                ' lies ten days back.
                Dim _FilKillStd As DateTime = DateTime.UtcNow.Date.AddDays(_MaxOldLogs * (-1))

                ' Only the top level of the log directory is searched, and only names ending in
                ' _LOG.TXT.
                Dim _LogFiles As FileInfo() = _ProtDir.GetFiles("*_LOG.TXT", SearchOption.TopDirectoryOnly)
                Dim _LogLs As New ArrayList
                For Each _Fil As FileInfo In _LogFiles
                    ' Dateien des aktuellen Datums nicht hinzufügen
                    If Not _Fil.Name.ToUpper.Equals(_Today) Then _LogLs.Add(_Fil)
                Next
                ' Sorted by name; for names in the date pattern this is also oldest-first order,
                ' which the non-day branch depends on.
                _LogLs.Sort(New FileComparer)

                ' Dateien ermitteln die gelöscht werdenmüssen
                Dim _Dat As DateTime = New DateTime(2100, 1, 1)
                If DayMode Then
                    For i = 0 To _LogLs.Count - 1
                        Dim _CheckFil As FileInfo = DirectCast(_LogLs(i), FileInfo)
                        Try
                            ' The first 10 chars are parsed as yyyy_MM_dd. A name that is too
                            ' short or not a date throws, and the catch sets the far-future date,
                            ' so such files are never deleted.
                            _Dat = DateTime.ParseExact(_CheckFil.Name.Substring(0, 10), "yyyy_MM_dd", Globalization.CultureInfo.InvariantCulture)
                        Catch ex As Exception
                            _Dat = New DateTime(2100, 1, 1)
                        End Try
                        ' Strict comparison: with 10 days, a file dated eleven days back is
                        ' deleted, one dated exactly ten days back is kept.
                        If _Dat < _FilKillStd Then _CheckFil.Delete()
                    Next
                Else
                    ' Die ältesten Dateien löschen, die neuesten behalten
                    For i = 0 To _LogLs.Count - 1 - _MaxOldLogs
                        DirectCast(_LogLs(i), FileInfo).Delete()
                    Next
                End If

            Catch ex As Exception
                ' A failed delete, for example of a locked file, ends the whole cleanup, and the
                ' remaining files are not checked.
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogFileCheck")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The first line stays as it is and every further line gets Intent leading spaces, so it
        ''' lines up after a label of the same width.
        ''' </summary>
        Private Function GetMLString(Intent As Integer, Data As String) As String
            Try
                ' A negative indent is treated as no indent.
                If Intent < 0 Then Intent = 0
                ' A Nothing input makes the StringReader constructor throw; the catch returns Data
                ' unchanged, so the value is left empty in the entry.
                Dim _LineReader As New StringReader(Data)
                Dim _Line As String = Nothing
                Dim _First As Boolean = True

                Dim _SB As New StringBuilder
                Do
                    _Line = _LineReader.ReadLine
                    If Not _Line Is Nothing Then
                        If _First Then
                            _SB.AppendLine(_Line)
                            _First = False
                        Else
                            ' Example: "a" CRLF "b" with Intent 25 becomes "a", a line break, 25
                            ' spaces and "b".
                            _SB.AppendLine("".PadRight(Intent) & _Line)
                        End If
                    End If
                Loop Until _Line Is Nothing
                ' Removes all trailing CR and LF chars, including blank lines at the end, so the
                ' caller's AppendLine ends the value with exactly one line break.
                Return _SB.ToString.TrimEnd(ControlChars.CrLf.ToCharArray)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.GetMLString")
                Return Data
            End Try
        End Function
        ''' <summary>
        ''' Fehlerinformation ausgeben
        ''' </summary>
        ''' <param name="Intent">Einrücken (mehrzeilige Einträge)</param>
        ''' <param name="Excpt">Fehler der geloggt werden soll</param>
        ''' <param name="WithBinData">Binärdaten des Fehlers ausgeben (True/ False)</param>
        ''' <returns>Information als String</returns>
        ''' <remarks></remarks>
        Private Function GetErrString(Intent As Integer, Excpt As Exception, WithBinData As Boolean) As String
            Try
                ' Without an exception the result is empty; the callers check for Nothing anyway.
                If Excpt Is Nothing Then Return String.Empty

                Dim _FormBin As Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim _MemS As MemoryStream

                Dim sb As New StringBuilder
                ' Exception type in brackets on the first line, then the message; the whole text
                ' is indented through GetMLString.
                sb.AppendLine("[" & Excpt.GetType.Name & "]")
                sb.AppendLine(Excpt.Message)
                ' The binary block is the BinaryFormatter serialization of the exception. Base64
                ' with InsertLineBreaks splits it into lines of 76 chars, which GetMLString then
                ' indents.
                If WithBinData Then
                    _FormBin = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    _MemS = New MemoryStream
                    _FormBin.Serialize(_MemS, Excpt)
                    sb.AppendLine("---")
                    sb.AppendLine("--- Binärdaten des Fehlers ---")
                    sb.AppendLine("---")
                    sb.AppendLine(System.Convert.ToBase64String(_MemS.ToArray, Base64FormattingOptions.InsertLineBreaks))
                End If
                Return GetMLString(Intent, sb.ToString)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.GetErrString")
                ' If the serialization or anything else fails, the entire error text is replaced
                ' by this marker, not just the binary part.
                Return "INTERNER FEHLER!!!"
            End Try
        End Function

        ''' <summary>
        ''' Versucht einen Datensatz in den Nachrichtendatensatz zu übertragen
        ''' </summary>
        ''' <param name="LogEntry"></param>
        ''' <returns>True- Zurodnung war erfolgreich / False- Fehler bei der Zuordnung</returns>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Private Function AddLogData(LogEntry As String) As Boolean
            Try
                ' Defaults to success; an empty entry also counts as success.
                AddLogData = True
                If _ProtDir Is Nothing Then
                    ' Without a directory the entry is rejected and never queued, even though the
                    ' worker might still be running.
                    AddLogData = False
                    Exit Function
                End If

                ' Concatenating with String.Empty turns Nothing into an empty string, which the
                ' check below then skips.
                LogEntry = String.Empty & LogEntry

                ' Keine Daten ==> Keine Zuordnung Ende
                If String.IsNullOrEmpty(LogEntry) Then
                    AddLogData = True
                    Exit Function
                End If
                ' Locked because the worker dequeues under the same lock; entries are accepted
                ' even when no worker is running and stay queued until Start.
                SyncLock _LogQueue
                    _LogQueue.Enqueue(LogEntry)
                End SyncLock
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.AddLogData")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Schreibt Daten in die Loggerdatei (Enkoder einen String aus seinen Parts)
        ''' </summary>
        ''' <param name="LogDate">Zeitstempel</param>
        ''' <param name="Data">Daten die ausgegeben werden sollen</param>
        ''' <returns>True- Schreiben erfolgreich; False- Fehler beim Schreiben</returns>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Private Function LogWrite(Data As String, LogDate As DateTime) As Boolean
            ' Adds the time column to every line of an entry and passes the result to AddLogData.
            Try
                LogWrite = True
                ' Checked here as well as in AddLogData, so no formatting is done while logging is
                ' disabled.
                If _ProtDir Is Nothing Then
                    LogWrite = False
                    Exit Function
                End If

                ' Zeit mit einrücken und in String konvertieren
                Dim _SB As New StringBuilder

                Dim _Line As String = Nothing
                Dim _First As Boolean = True
                ' Splitting into lines lets the continuation lines get the same 35-char indent as
                ' the timestamp column.
                Dim _Reader As New StringReader(Data)

                Do
                    _Line = _Reader.ReadLine
                    If Not _Line Is Nothing Then
                        If _First Then
                            ' The timestamp is 27 chars (date, time with milliseconds, literal UTC
                            ' from the escaped letters) padded to 35. The "/" is the current
                            ' culture's date separator, so its char can differ from one machine to
                            ' another.
                            _SB.AppendLine(LogDate.ToString("dd/MM/yyyy HH:mm:ss.fff \U\T\C").PadRight(35) & _Line)
                            _First = False
                        Else
                            _SB.AppendLine("".PadRight(35) & _Line)
                        End If
                    End If
                Loop Until _Line Is Nothing
                ' The block ends with a line break from AppendLine; its result decides the return
                ' value.
                LogWrite = AddLogData(_SB.ToString)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsSimpleAppLogger.LogWrite")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Orders the collected log files for LogFileCheck, oldest first by name.
        ''' </summary>
        Private Class FileComparer
            Implements IComparer
            ''' <summary>
            ''' Follows the untyped IComparer contract because ArrayList.Sort passes its elements as
            ''' Object.
            ''' </summary>
            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                Dim _LogXl As FileInfo = Nothing
                Dim _LogYl As FileInfo = Nothing

                Try
                    ' DirectCast throws on a non-FileInfo element; the catch treats such an
                    ' element like Nothing.
                    _LogXl = DirectCast(x, FileInfo)
                Catch ex As Exception
                    _LogXl = Nothing
                End Try
                Try
                    _LogYl = DirectCast(y, FileInfo)
                Catch ex As Exception
                    _LogYl = Nothing
                End Try

                Select Case True
                    ' Elements without a FileInfo sort before all real files and are equal to each
                    ' other.
                    Case (_LogXl Is Nothing) And (_LogYl Is Nothing)
                        Return 0
                    Case (_LogXl IsNot Nothing) And (_LogYl Is Nothing)
                        Return 1
                    Case (_LogXl Is Nothing) And (_LogYl IsNot Nothing)
                        Return -1
                    Case Else
                        ' Upper-case names are compared culture-sensitively; for digits and
                        ' underscores this gives the same order as the dates.
                        Return String.Compare(_LogXl.Name.ToUpper, _LogYl.Name.ToUpper)
                End Select
            End Function

        End Class

#End Region

#Region "IDisposable Support"
        ''' <summary>
        ''' Set only at the end of Dispose; IsDisposed returns this flag.
        ''' </summary>
        Private _disposedValue As Boolean = False ' So ermitteln Sie überflüssige Aufrufe.
        ''' <summary>
        ''' Set first in Dispose. From then on DoWork, Start, Stop, IsWorking and LogStreamOpen
        ''' treat the logger as shutting down.
        ''' </summary>
        Private _Disposing As Boolean = False
        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Setting this before the check ends DoWork's loops, and its Finally leaves closing
            ' the file to Dispose.
            _Disposing = True
            ' A second call finds _disposedValue already set and skips the whole cleanup. The
            ' disposing parameter is not consulted.
            If Not Me._disposedValue Then
                ' Dispose Ihres privaten verwalteten und nicht verwalteten Status (wie in Dispose(disposing As Boolean) aufgerufen) durchführen.

                ' Aus Sicherheitsgründen hier die Logik implementieren und sicherstellen, dass alle Eigenschaften selbst dann zurückgesetzt werden, wenn von verschiedenen Threads aufgerufen wird
                Dim _Now As DateTime = DateTime.UtcNow
                ' Same stop sequence as Stop: signal, wait about one second, abort, and wait about
                ' one second more.
                If (_MyThread IsNot Nothing) Then
                    Try
                        _StopWork = True
                        ' Prüfen ob Task noch existiert
                        Dim _StartZeit = DateTime.UtcNow
                        Do
                            Threading.Thread.Sleep(10)
                        Loop Until (_MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(_StartZeit).TotalMilliseconds > 1000)
                        If (_MyThread IsNot Nothing) Then
                            ' The thread did not end within the first grace period, so it is
                            ' aborted.
                            _Logger.AddEntryWarn("Can't stop thread after 1 second! Try to abort!", "KsSimpleAppLogger.Dispose")
                            Try
                                _MyThread.Abort()
                                _StartZeit = DateTime.UtcNow
                                Do
                                    Threading.Thread.Sleep(10)
                                Loop Until (_MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(_StartZeit).TotalMilliseconds > 1000)
                                If (_MyThread Is Nothing) Then
                                    _Logger.AddEntryTrace("Connection stopped at second try!", "KsSimpleAppLogger.Dispose")
                                Else
                                    _Logger.AddEntryWarn("Not able to stop connection at second try (abort!)!", "KsSimpleAppLogger.Dispose")
                                End If
                            Catch Ex As Exception
                                ' Errors from the abort step are reported to the engine; the close
                                ' below still runs.
                                _Logger.AddEntryErr(Ex, 0, "KsSimpleAppLogger.Dispose.StopThread2", True)
                            End Try
                        Else
                            _Logger.AddEntryTrace("connection stopped!", "KsSimpleAppLogger.Dispose")
                        End If
                    Catch Ex As Exception
                        _Logger.AddEntryErr(Ex, 0, "KsSimpleAppLogger.Dispose.StopThread", True)
                    End Try
                End If
                ' Passes the start and end times of the shutdown to the engine.
                _Logger.AddEntryTime(_Now, DateTime.UtcNow, Me.GetType.Name, "KsSimpleAppLogger.Dispose", True)
                ' Drains any queued entries into the file if it is still open, then closes it.
                LogStreamClose()
            End If
            ' Set even if stopping or closing failed, so Dispose never tries again.
            Me._disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            ' Called after the cleanup has run; this is the usual finalizer suppression of the
            ' IDisposable pattern.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' True only after Dispose has finished; DoDispose is already True while it runs.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposedValue
            End Get
        End Property
#End Region

    End Class

End Namespace
