Imports System.Web

Imports ObleZa.Common20
Imports ObleZa.Common20.Common
Imports ObleZa.Common20.Logging.Server
Imports ObleZa.Net.Data.Http

Namespace Forwarding

    ''' <summary>
    ''' Basisklasse für ein KS-Weiterleiter 2.0
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Partial Public Class KsHttpForwarder20 : Implements IDisposable

        ' *******************************************************************************************************
        ' ***** Konstanten
        ' *******************************************************************************************************
        ' === Name des Senden-Verzeichnisses ===
        Private Const cDirSend As String = "Senden"
        ' === Name des Sendeerfolg-Verzeichnisses ===
        Private Const cDirFail As String = "Erfolglos"
        ' === Name des Protokoll-Verzeichnisses ===
        Private Const cDirProt As String = "Protokoll"
        ' === Name des Transport-Verzeichnisses ===
        Private Const cDirTrns As String = "Transport"
        ' === Name des System-Verzeichnisses ===
        Private Const cDirSyst As String = "System"

        ' *******************************************************************************************************
        ' ***** Variablen/Properties - Grundwerte
        ' *******************************************************************************************************
        ' === Standardwerte für die Überwachung und Behandlung der Sendedateien ===
        Private _cINstID As String = Guid.NewGuid.ToString
        ' === Erweiterungsname der Sendedateien ===
        Private Const cFleExt As String = ".KFWD"
        ' === Länge der Dateierweiterung ===
        Private _cFleExtLen As Integer = cFleExt.Length
        ' === Anzahl der Einzelbefehle ===
        Private Const cProtEinz As Integer = 20
        ' === Standard Useragent ===
        Private _cUsrAgent As String = _
            "OBLEZA Weiterleiter, 1.0.0 (KS-TCP-HLP, Vers.: " & _
            Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(4) & ")"

        ' *******************************************************************************************************
        ' ***** Variablen/Properties - Threadhandling
        ' *******************************************************************************************************
        ' === Die Threadklasse ===
        Private _MyThread As System.Threading.Thread = Nothing

        ' *******************************************************************************************************
        ' ***** Variablen/Properties - Statistik
        ' *******************************************************************************************************
        ' === Startdatum Statistik (0-Gesamt, 1-Thread) ===
        Private _StatStart(1) As Date
        ' === Stoppdatum Statistik (0-Gesamt, 1-Thread) ===
        Private _StatStop(1) As Date
        ' === Anzahl Sendeobjekte Total (0-Gesamt, 1-Thread) ===
        Private _StatItmsTotl(1) As Long
        ' === Anzahl Sendeobjekte Sendeerfolgreich (0-Gesamt, 1-Thread) ===
        Private _StatItmsErfg(1) As Long
        ' === Anzahl Sendeobjekte Sendefehlerhaft (0-Gesamt, 1-Thread) ===
        Private _StatItmsFehl(1) As Long
        ' === Anzahl Sendeobjekte Empfangen (0-Gesamt, 1-Thread) ===
        Private _StatItmsEmpf(1) As Long
        ' === Anzahl gesendeter Bytes (0-Gesamt, 1-Thread) ===
        Private _StatBytsSndn(1) As Long
        ' === Anzahl verbrauchte Bytes (0-Gesamt, 1-Thread) ===
        Private _StatBytsEmpf(1) As Long
        ' === Anzahl Sendungen Erfolgreich (0-Gesamt, 1-Thread) ===
        Private _StatSndgErfg(1) As Long
        ' === Anzahl Sendungen NICHT Erfolgreich (0-Gesamt, 1-Thread) ===
        Private _StatSndgFehl(1) As Long
        ' === Anzahl Sendungen TOTAL (0-Gesamt, 1-Thread) ===
        Private _StatSndgTotl(1) As Long

        ' *******************************************************************************************************
        ' ***** Variable/Properties - Logging
        ' *******************************************************************************************************
        Private _StopWork As Boolean = False
        ''' <summary>
        ''' All system messages go through this wrapper. It is never Nothing: constructors may
        ''' replace it or its engine, and InitSysLogger may set the own engine into it.
        ''' </summary>
        Private _Logger As New KsSvrLogWrapper
        ''' <summary>
        ''' Own engine created by InitSysLogger. It is disposed with the instance only while it is
        ''' the wrapper's active logger.
        ''' </summary>
        Private _LogEng As KsSvrLoggerBase
        Private _BaseDir As System.IO.DirectoryInfo = Nothing
        Private _SendDir As System.IO.DirectoryInfo = Nothing
        Private _FailDir As System.IO.DirectoryInfo = Nothing
        Private _ProtTrnsDir As System.IO.DirectoryInfo = Nothing
        Private _ProtSystDir As System.IO.DirectoryInfo = Nothing
        Private _ProtStrm As System.IO.StreamWriter = Nothing
        Private _ProtDate As Date = Date.UtcNow.Date
        Private _ProtErrorData As Boolean = True
        Private _DirSep As String = System.IO.Path.DirectorySeparatorChar

        ' *******************************************************************************************************
        ' ***** Variable/Properties - Arbeitswerte
        ' *******************************************************************************************************
        Private _CheckInterv As Integer = 500
        ''' <summary>
        ''' Minimum age in ms of a send file's last write before DoWork reads it.
        ''' </summary>
        Private _FileUpdateSpan As Integer = 500
        Private _RestartSpan As Integer = 5000
        ''' <summary>
        ''' In seconds; the delay after a send to an unreachable server.
        ''' </summary>
        Private _NotReachWait As Integer = 60
        ''' <summary>
        ''' In seconds; the delay after a failed send to a reachable server.
        ''' </summary>
        Private _NoSendWait As Integer = 60
        Private _OpenTrys As Integer = 5
        Private _UserAgent As String = _cUsrAgent
        ''' <summary>
        ''' Shared by all sends of the worker thread. It is replaced after socket errors and
        ''' discarded when a handled file leaves it with an exception.
        ''' </summary>
        Private _HttpConn As KsHttpClient2
        Private _StartLogger As Boolean = False
        Private _TrnspLog As KsHttpFwdTrnspLogger

        ' *******************************************************************************************************
        ' ***** Konstruktor
        ' *******************************************************************************************************
        Public Sub New()
            ' === Instanz => Stopwert ===
            InitStat(True)
        End Sub
        ''' <summary>
        ''' An engine passed here counts as external. StartLogger never starts it, and it is not
        ''' disposed with the instance.
        ''' </summary>
        Public Sub New(ByVal LogEng As KsSvrLoggerBase)
            ' === Instanz => Stopwert ===
            InitStat(True)
            ' === Logger ändern ===
            _Logger.Logger = LogEng
        End Sub
        ''' <summary>
        ''' A wrapper of Nothing keeps the default wrapper.
        ''' </summary>
        Public Sub New(ByVal Logger As KsSvrLogWrapper)
            ' === Instanz => Stopwert ===
            InitStat(True)
            ' === Logger ändern ===
            If Logger Is Nothing Then
            Else
                _Logger = Logger
            End If
        End Sub
        ''' <summary>
        ''' Setting BaseDir here creates the folders at once and writes the init block. Errors are
        ''' logged, not raised.
        ''' </summary>
        Public Sub New(ByVal xBaseDir As System.IO.DirectoryInfo)
            ' === Instanz => Stopwert ===
            InitStat(True)
            ' === Set the base-dir ===
            Me.BaseDir = xBaseDir
        End Sub
        Public Sub New(ByVal LogEng As KsSvrLoggerBase, ByVal xBaseDir As System.IO.DirectoryInfo)
            ' === Instanz => Stopwert ===
            InitStat(True)
            ' === Logger ändern ===
            _Logger.Logger = LogEng
            ' === Set the base-dir ===
            Me.BaseDir = xBaseDir
        End Sub
        Public Sub New(ByVal Logger As KsSvrLogWrapper, ByVal xBaseDir As System.IO.DirectoryInfo)
            ' === Instanz => Stopwert ===
            InitStat(True)
            ' === Logger ändern ===
            If Logger Is Nothing Then
            Else
                _Logger = Logger
            End If
            ' === Set the base-dir ===
            Me.BaseDir = xBaseDir
        End Sub

        ' *******************************************************************************************************
        ' ***** Methoden - Public
        ' *******************************************************************************************************

        ''' <summary>
        ''' Das Basisdirectory. Hier werden unterverzeichnisse für Speicherung etc. angelegt (GET, SET)
        ''' </summary>
        Public Property BaseDir() As System.IO.DirectoryInfo
            Get
                Return _BaseDir
            End Get
            Set(ByVal value As System.IO.DirectoryInfo)
                ' === Override Protection Level ===
                If value Is Nothing Then
                    ' === There is no return => no sessions => value is nothing ===
                    _BaseDir = Nothing
                    ' Setting Nothing drops every derived folder and disposes the transport log
                    ' under its lock. The system logger engine is kept.
                    _SendDir = Nothing
                    _FailDir = Nothing
                    _ProtTrnsDir = Nothing
                    _ProtSystDir = Nothing
                    If Not _TrnspLog Is Nothing Then
                        ' === Dispose transport log ===
                        SyncLock _TrnspLog
                            _TrnspLog.Dispose()
                        End SyncLock
                        _TrnspLog = Nothing
                    End If
                Else
                    ' === Save EntryState ===
                    Dim isFirstDir As Boolean = (_BaseDir Is Nothing)
                    ' === Set new value as basedir ===
                    _BaseDir = value
                    ' === Check if basedir is ok ===
                    Try
                        ' Folders are created at once. An error is logged, not raised, so an
                        ' unusable base is accepted and later calls report failure. The init block
                        ' is written only for the first base after construction or after Nothing,
                        ' because it has to precede every other transport entry.
                        DirectoriesOk()
                        ' === Test ob das Start/Stop Logging durchgeführt werden muss (oder ob das bereits mit dem ersten Abruf erfolgt ist) ===
                        If isFirstDir Then LogAddStartStop(True, False)
                    Catch ex As Exception
                        ' === Log ===
                        _Logger.AddEntryErr(ex, "KsHttpForwarder20.BaseDir[GET]")
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Das Prüfintervall für den Dateinamenszeiger auf neue Sendeobjekte (GET, SET)
        ''' </summary>
        ''' <value>In Millisekunden, minimal 100 / maximal 30000</value>
        Public Property CheckIntervall() As Integer
            Get
                Return _CheckInterv
            End Get
            Set(ByVal value As Integer)
                ' Clamped to 100–30000 ms; for example, 50 becomes 100. The interval is measured
                ' from the end of the previous scan, and DoWork checks every 50 ms. A scan
                ' therefore starts between CheckIntervall and CheckIntervall + 50 ms after the
                ' last one ended.
                Select Case value
                    Case Is < 100 : value = 100
                    Case Is > 30000 : value = 30000
                End Select
                _CheckInterv = value
            End Set
        End Property

        ''' <summary>
        ''' Das Intervall um die Sendeobjekte zu öffnen um gegebenenfalls die Attribute (z.B. Bearer Key) zu aktualisieren
        ''' </summary>
        ''' <value>In Millisekunden, minimal 0 / maximal 30000</value>
        ''' <remarks>
        ''' Dieser Wert regelt den Abstand zwischen zwei Öffnungsversuchen des selben Sendeobjektes
        ''' </remarks>
        Public Property FileUpdateSpan() As Integer
            Get
                Return _FileUpdateSpan
            End Get
            Set(ByVal value As Integer)
                ' Values under 200 become 0, which lets DoWork take a file regardless of its last
                ' write time. Values above 30000 are capped.
                Select Case value
                    Case Is < 200 : value = 0
                    Case Is > 30000 : value = 30000
                End Select
                _FileUpdateSpan = value
            End Set
        End Property

        ''' <summary>
        ''' Die Zeit die das verarbeitende Objekt warten muss bevor es den Sendeprozess neu startet (falls es beendet wurde) (GET, SET)
        ''' </summary>
        ''' <value>In Millisekunden (ms, 1000 ms = 1 sec), minimal 1000 ms / maximal 30000 ms</value>
        Public Property RestartSpan() As Integer
            Get
                Return _RestartSpan
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 1000 : value = 0
                    Case Is > 30000 : value = 30000
                End Select
                _RestartSpan = value
            End Set
        End Property

        ''' <summary>
        ''' Die Wartezeit die beim Auftreten eines Serverfehlers gewartet wird (GET, SET)
        ''' </summary>
        ''' <value>In Sekunden, minimal 0 Sekunden / maximal 3.600 Sekunden (1 Stunde)</value>
        Public Property ServerWaitTime() As Integer
            Get
                Return _NotReachWait
            End Get
            Set(ByVal value As Integer)
                ' Clamped to 0–3600 s. This is the delay after a send to an unreachable server,
                ' which does not use up an attempt.
                Select Case value
                    Case Is < 0 : value = 0
                    Case Is > 3600 : value = 3600
                End Select
                _NotReachWait = value
            End Set
        End Property

        ''' <summary>
        ''' Die Wartezeit die gewartet wird wenn keine Sendung abgesetzt wird (z.B. wegen fehlender Authentifizierung) (GET, SET)
        ''' </summary>
        ''' <value>In Sekunden, minimal 0 Sekunden / maximal 3.600 Sekunden (1 Stunde)</value>
        Public Property NoSendWaitTime() As Integer
            Get
                Return _NoSendWait
            End Get
            Set(ByVal value As Integer)
                ' Clamped to 0–3600 s. This is the delay after a failed send to a reachable
                ' server, which uses up one attempt.
                Select Case value
                    Case Is < 0 : value = 0
                    Case Is > 3600 : value = 3600
                End Select
                _NoSendWait = value
            End Set
        End Property

        ''' <summary>
        ''' Der Kennsatz des Systemes "OBLEZA Weiterleiter, 1.0.0 (KS-TCP-HLP, Vers.: 1.x.x.x)"
        ''' </summary>
        Public Property UserAgent() As String
            Get
                Return _UserAgent
            End Get
            Set(ByVal value As String)
                ' Nothing and blank values both restore the default agent string.
                value = (String.Empty & value).Trim
                If String.IsNullOrEmpty(value) Then value = _cUsrAgent
                _UserAgent = value
            End Set
        End Property

        ''' <summary>
        ''' Zeigt an ob die Instanz momentan aktiv ist (wenn eine laufende Verbindung besteht) (ReadOnly)
        ''' </summary>
        Public ReadOnly Property IsWorking() As Boolean
            Get
                ' True only while a worker thread exists and no stop or dispose is under way.
                ' During Stop's wait it is already False although the thread still runs.
                Return (Not _MyThread Is Nothing) And Not (_StopWork Or _disposedValue Or _Disposing)
            End Get
        End Property

        ''' <summary>
        ''' Zeigt an ob die komplette Fehlerinformation aufgezeichnet werden soll (inkl. allfälliger Binärdaten)
        ''' </summary>
        ''' <value>Standard ist <c>True</c> (auch binäre Information aufzeichnen)</value>
        Public Property LogErrorData() As Boolean
            Get
                Return _ProtErrorData
            End Get
            Set(ByVal value As Boolean)
                _ProtErrorData = value
            End Set
        End Property

        ''' <summary>
        ''' Soll der Logger (und der Logfile-Loop) ebenfalls gestartet werden (bzw. ein neuer Logger inkl. Logfile-Loop erzeugt werden)
        ''' </summary>
        ''' <value>Standard ist <c>False</c> (nicht starten, nur zuordnen)</value>
        Public Property StartLoggerThread() As Boolean
            Get
                Return _StartLogger
            End Get
            Set(ByVal value As Boolean)
                _StartLogger = value
            End Set
        End Property

        ''' <summary>
        ''' Die Anzahl der Öffnungsversuche (GET, SET)
        ''' </summary>
        ''' <value>Anzahl, minimal 1</value>
        ''' <remarks>
        ''' Es handelt sich um die Anzahl der Leseversuche (Start A + (A*2) + (A*2) + ...)
        ''' </remarks>
        Public Property LogOpenTries() As Integer
            Get
                Return _OpenTrys
            End Get
            Set(ByVal value As Integer)
                ' At least 1. Passed to ReadFromFile as the number of read attempts per file.
                If value < 1 Then value = 1
                _OpenTrys = value
            End Set
        End Property

        ''' <summary>
        ''' Fügt ein neues Sendereignis der Weiterleitung hinzu (innerhalb der Sendedateien)
        ''' </summary>
        ''' <param name="Item">Das Forwarder-Item welches weitergeleitet werden soll</param>
        ''' <returns>Sollte false zurückgeliefert werden so ist ein Fehler aufgetreten (z.B. Verzeichnis etc. nicht verfügbar)</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function AddForwardItem(ByVal Item As KsHttpFwd20Item) As Boolean
            ' Writes the item into the send folder, where DoWork picks it up after CheckIntervall
            ' and FileUpdateSpan. An item of Nothing or an unusable base folder gives False.
            Try
                ' === Return-Value ===
                AddForwardItem = True
                ' === Test ob Item gefüllt wurde ===
                If Item Is Nothing Then Throw New ArgumentException("No valid forwarding-item", "Item")
                ' === Test ob die Datei-Pfade verfügbar sind ===
                If Not DirectoriesOk() Then
                    ' === Dateipfad voraussichtlich nicht verfügbar ===
                    AddForwardItem = False : Exit Function
                End If
                ' === Schreiben Item auf Festplatte ===
                If Not Item.WriteToFile(_SendDir) Then
                    ' === Item konnte nicht geschrieben werden ===
                    If Item.HasLastException Then Throw Item.LastException
                    _Logger.AddEntryErr("Forward-item not written!", "KsHttpForwarder20.AddForwardItem")
                    AddForwardItem = False
                Else
                    ' === Item konnte geschrieben werden => Statistik ===
                    _StatItmsEmpf(0) += 1
                    ' The thread column counts received items only while the worker thread is
                    ' running.
                    If IsWorking Then _StatItmsEmpf(1) += 1
                    ' === Return-Value und Exit ===
                    AddForwardItem = True : Exit Function
                End If
            Catch ex As Exception
                ' === Log ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.AddForwardItem")
                ' === Return-Value ===
                AddForwardItem = False
            End Try
        End Function

        ''' <summary>
        ''' Startet die Bearbeitung in der Weiterleitung
        ''' </summary>
        ''' <returns>Rückgabewert ob der Start erfolgreich war (oder bereits gestartet war)</returns>
        Public Function Start() As Boolean
            ' Refuses to start while disposing, after disposal, or while a Stop is still running.
            ' A second call with a running thread returns True without starting another one. The
            ' thread is a background thread, so it does not keep the process alive.
            Try
                ' === Aussteigen wenn class schon erstellt wurde ===
                If _Disposing Or _disposedValue Then
                    _Logger.AddEntryWarn("Instance is disposed!", "KsHttpForwarder20.Start")
                    Start = False : Exit Function
                End If
                If _StopWork Then
                    _Logger.AddEntryWarn("Instance will stop soon!", "KsHttpForwarder20.Start")
                    Start = False : Exit Function
                End If
                ' === Aussteigen wenn thread schon besteht ===
                If _MyThread IsNot Nothing Then
                    _Logger.AddEntryTrace("Thread is allready working!", "KsHttpForwarder20.Start")
                    Start = True : Exit Function
                End If
                ' === Create new thread ===
                _MyThread = New System.Threading.Thread(AddressOf DoWork)
                SyncLock _MyThread
                    _MyThread.Name = "HttpFwd20Thrd"
                    _MyThread.IsBackground = True
                    ' === Start logger eng ===
                    If _Logger.Logger IsNot Nothing Then
                        ' A logger owned by the caller is left alone. Only this instance's own
                        ' engine is started here, and only when it is neither running nor
                        ' disposed.
                        If _LogEng Is Nothing Then
                            ' === Do nothing if _LogEng = _Logger.Logger = Nothing ===
                        ElseIf _LogEng.Equals(_Logger.Logger) And Not (_LogEng.IsWorking Or _LogEng.IsDisposed) Then
                            ' === Start LoggerEngine if available and needs to be started ===
                            _LogEng.StartLogger()
                        End If
                    Else
                        ' Without any logger, an own engine is created in the System log folder,
                        ' when that folder exists, and started before the thread begins.
                        InitSysLogger()
                        If _LogEng IsNot Nothing Then _LogEng.StartLogger()
                    End If
                    _MyThread.Start()
                End SyncLock
                ' === Thread instanced ===
                Start = True
            Catch ex As Exception
                ' === Protokollieren ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.Start")
                ' === Aussteigen ===
                Start = False
            End Try
        End Function

        ''' <summary>
        ''' Beendet die Arbeit in der Weiterleitung
        ''' </summary>
        ''' <returns>Rückgabewert ob das Schliessen erfolgreich war (oder bereits geschlossen war)</returns>
        Public Function [Stop]() As Boolean
            ' Asks DoWork to end by setting _StopWork, then checks every 10 ms for up to 3000 ms
            ' until DoWork clears _MyThread. After that it aborts the thread and waits up to 1000
            ' ms more. Returns True when the thread is gone or none was running, and False when it
            ' is still alive after about 4 s. The Finally clears _StopWork on every path so that
            ' Start can run again.
            Try
                Try
                    ' === Aussteigen wenn class schon erstellt wurde ===
                    If _Disposing Or _disposedValue Then
                        _Logger.AddEntryWarn("Instance is disposed!", "KsHttpForwarder20.Start")
                        [Stop] = True : Exit Function
                    End If
                    If _StopWork Then
                        _Logger.AddEntryWarn("Instance allready handle stoprequest!", "KsHttpForwarder20.Start")
                        [Stop] = True : Exit Function
                    End If
                    ' === Aussteigen wenn thread schon beendet ist (oder wird) ===
                    If _MyThread Is Nothing Then
                        _Logger.AddEntryWarn("Instance is stopped!", "KsHttpForwarder20.Start")
                        [Stop] = True : Exit Function
                    End If
                    ' === Stoppen des Threads (max. 3 Sekunden Wartezeit) ===
                    _StopWork = True : Dim StoppStart = Date.UtcNow : Dim StoppTimeout As Boolean = False
                    Do
                        StoppTimeout = Date.UtcNow.Subtract(StoppStart).TotalMilliseconds > 3000
                        System.Threading.Thread.Sleep(10)
                    Loop Until (_MyThread Is Nothing Or StoppTimeout)
                    ' === Prüfung auf timeout - In diesem Fall den Thread gewaltsam versuchen zu beenden ===
                    If _MyThread IsNot Nothing Then
                        ' === Thread ist immer noch nicht gestoppt => Gewaltsames Beenden versuchen (max. 1 Sekunde) ===
                        _Logger.AddEntryWarn("Not able to stop thread after 3.000 ms! Try to abort!", "KsHttpForwarder20.Start")
                        If Not _MyThread Is Nothing Then
                            ' Abort raises ThreadAbortException inside DoWork, where it is caught
                            ' and logged.
                            _MyThread.Abort()
                            StoppStart = Date.UtcNow : StoppTimeout = False
                            Do
                                StoppTimeout = Date.UtcNow.Subtract(StoppStart).TotalMilliseconds > 1000
                                System.Threading.Thread.Sleep(10)
                            Loop Until (_MyThread Is Nothing Or StoppTimeout)
                            ' === Exception-Protokollierung wenn notwendig ===
                            If Not _MyThread Is Nothing Then _Logger.AddEntryErr("Can not abort thread after 1.000 ms!", "KsHttpForwarder20.Start")
                        End If
                    End If
                    ' === Rückgabewert ermitteln & Sub verlassen ===
                    [Stop] = _MyThread Is Nothing
                Catch ex As Exception
                    ' === Protokollieren ===
                    _Logger.AddEntryErr(ex, "KsHttpForwarder20.Start")
                    ' === Aussteigen ===
                    [Stop] = False
                End Try
            Finally
                ' Auf Sicherheit sicher setzen
                _StopWork = False
            End Try
        End Function

        ''' <summary>
        ''' Startet das Logging
        ''' </summary>
        ''' <returns>Rückgabewert ob der Start erfolgreich war (oder bereits gestartet war)</returns>        
        Public Function StartLogger() As Boolean
            ' Acts only on this instance's own engine. With none, it returns True. With no logger
            ' assigned, it recreates a disposed engine, starts it and makes it the logger. When
            ' the own engine is the active logger, it starts it unless it is already running. An
            ' external logger is never started here.
            Try
                ' === Grundwert ===
                StartLogger = True
                ' === Test - Vorprüfung ===
                If _LogEng Is Nothing Then
                    StartLogger = True : Exit Function
                End If
                ' === Start der Protokollmaschine (eigene) ===
                If _Logger.Logger Is Nothing Then
                    If _LogEng.IsDisposed Then InitSysLogger()
                    _LogEng.StartLogger()
                    _Logger.Logger = _LogEng
                    StartLogger = _LogEng.IsWorking
                ElseIf _LogEng.Equals(_Logger.Logger) Then
                    If _LogEng.IsWorking Then StartLogger = True : Exit Function
                    If _LogEng.IsDisposed Then StartLogger = False : Exit Function
                    _LogEng.StartLogger()
                    StartLogger = _LogEng.IsWorking
                End If
            Catch ex As Exception
                LogAddMsg(cDirSyst, "StartLogger", "Fehler beim Starten der Protokollmaschine!", ex)
                StartLogger = False
            End Try
        End Function

        ''' <summary>
        ''' Hält das Logging an
        ''' </summary>
        ''' <returns>Rückgabewert ob das Anhalten erfolgreich war (oder bereits gestoppt war)</returns>
        Public Function StopLogger() As Boolean
            ' Stops only the own engine. Returns True when that engine no longer runs or none
            ' exists.
            Try
                StopLogger = True
                ' === Test - Vorprüfung ===
                If _LogEng Is Nothing Then
                    StopLogger = True : Exit Function
                Else
                    _LogEng.StopLogger()
                    StopLogger = Not _LogEng.IsWorking
                End If
            Catch ex As Exception
                LogAddMsg(cDirSyst, "StopLogger", "Fehler beim Anhalten der Protokollmaschine!", ex)
                StopLogger = False
            End Try
        End Function

        ''' <summary>
        ''' Ermittelt die Anzahl der zu versendenden Objekte
        ''' </summary>
        ''' <returns>Anzahl der Sendeobjekte, -1 bei Fehler</returns>
        ''' <remarks>
        ''' Welche Objekte zu den Sendeobjekten zählen muss von der Folgeklasse ermittelt werden
        ''' </remarks>
        Public Function GetSendItemCount() As Integer
            ' -1 means the folders are unavailable, including when BaseDir is Nothing, because
            ' DirectoriesOk then throws. The mask matches the .KFWD extension because Windows file
            ' name matching ignores case.
            Try
                ' === Directories OK ===
                If DirectoriesOk() Then
                    ' === Grundequipment ===
                    Dim fltstr As String = "*.KFwd"
                    ' === Anzahl ermitteln und zurückliefern ===
                    Return _SendDir.GetFiles(fltstr, System.IO.SearchOption.TopDirectoryOnly).Length
                Else
                    ' === Directories not OK ===
                    Return -1
                End If
            Catch ex As Exception
                ' === Log ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.GetSendItemCount")
                ' === Retunr value ===
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Ermittelt die Anzahl der beim Senden fehlerhaft ausgelaufenen Objekte
        ''' </summary>
        ''' <returns>Anzahl der Sendeobjekte die sendefehlerhaft sind, -1 bei Fehler</returns>
        ''' <remarks>
        ''' Welche Objekte zu den Sendeobjekten zählen muss von der Folgeklasse ermittelt werden
        ''' </remarks>
        Public Function GetFailedItemCount() As Integer
            ' Same rules as GetSendItemCount, applied to the fail folder.
            Try
                ' === Directories OK ===
                If DirectoriesOk() Then
                    ' === Grundequipment ===
                    Dim fltstr As String = "*.KFwd"
                    ' === Anzahl ermitteln und zurückliefern ===
                    Return _FailDir.GetFiles(fltstr, System.IO.SearchOption.TopDirectoryOnly).Length
                Else
                    ' === Directories not OK ===
                    Return -1
                End If
            Catch ex As Exception
                ' === Log ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.GetFailedItemCount")
                ' === Retunr value ===
                Return -1
            End Try
        End Function

        ' *******************************************************************************************************
        ' ***** Methoden - Privat
        ' *******************************************************************************************************
        ''' <summary>
        ''' Führt den Code des Threads aus
        ''' </summary>
        ''' <remarks>
        ''' Sollte ein Fehler auftreten so wird die Verbindung verworfen
        ''' und 5 Sekunden Wartezeit gibt es bis zum neuerlichen Durchlauf
        ''' </remarks>
        Private Sub DoWork()
            ' Body of the worker thread. The outer loop sets up the HTTP connection and runs the
            ' inner scan loop. After any exception it waits 5 s and starts over. Every loop checks
            ' _StopWork, _Disposing and _disposedValue, so Stop and Dispose end the thread within
            ' one short pause plus the file currently being handled.
            Try
                ' === Init statistic ===
                _StatStart(1) = Date.UtcNow
                ' _StatStart(1) is set before this call so that the later stop block can compute
                ' the thread duration from it.
                LogAddStartStop(False, True)

                ' === Abbruchsvariable ===
                Dim Escape As Boolean = False

                ' === Erstellen der temporären Arbeitsinstanzen ===
                Dim fileMask As String = "*.KFwd"
                ' Starting at now delays the first scan by CheckIntervall, for example 500 ms
                ' after the thread starts.
                Dim fStart As Date = Date.UtcNow

                ' === Die Verarbeitungsschleife ===
                Do
                    Try
                        ' === Initialisierung Http-Conn ===
                        If _HttpConn Is Nothing Then _HttpConn = New KsHttpClient2
                        ' The timeouts in ms are set on every outer pass, even for a kept
                        ' connection. HandleItemFile uses the same values for the connection it
                        ' builds after a socket error.
                        With _HttpConn
                            ' === Parameterisieren der Http-Verbindungsparameter ===
                            .ConnTimeOut = 3000
                            .DataTimeOut = 2000
                            .RecvTimeOut = 3000
                            .SendTimeOut = 3000
                        End With
                        ' === Hide in sub ===
                        Do
                            ' === Kontrolle der Plugin-Tätigkeit ===
                            If Date.UtcNow.Subtract(fStart).TotalMilliseconds >= _CheckInterv Then
                                ' === Directories ok ===
                                If DirectoriesOk() Then
                                    ' === Laden der Distributionsdateien in einen Array ===
                                    _SendDir.Refresh()
                                    ' Only top-level *.KFwd files are taken, in whatever order
                                    ' GetFiles returns them. The list is fixed for this pass, so
                                    ' files added meanwhile wait for the next one. Each file must
                                    ' also be unchanged for FileUpdateSpan ms. With 500, a file
                                    ' last written at time t is taken from t + 0.5 s on.
                                    Dim FA As System.IO.FileInfo() = _SendDir.GetFiles(fileMask, System.IO.SearchOption.TopDirectoryOnly)
                                    ' === Bearbeiten der jeweiligen Dateien ===
                                    For Each FI In FA
                                        ' === Soll Datei bearbeitet werden (länge Zeit gelesen) ===
                                        If Date.UtcNow.Subtract(FI.LastWriteTimeUtc).TotalMilliseconds >= _FileUpdateSpan Then
                                            ' === Handle file ===
                                            If HandleItemFile(FI, _HttpConn) Then
                                                ' A handled file that leaves the connection with an
                                                ' exception ends this scan. Traffic is booked, the
                                                ' connection is discarded and the inner loop is
                                                ' left, so the remaining files wait for the 5 s
                                                ' pause and a new connection.
                                                If _HttpConn.HasException Then
                                                    ' === Im Fehlerfalle den erzeugt verbrauchten Traffic protollieren ===
                                                    _StatBytsEmpf(0) += _HttpConn.DataTotalReceive
                                                    _StatBytsEmpf(1) += _HttpConn.DataTotalReceive
                                                    _StatBytsSndn(0) += _HttpConn.DataTotalSent
                                                    _StatBytsSndn(1) += _HttpConn.DataTotalSent
                                                    ' === Destroy current connection ===
                                                    _HttpConn.Dispose() : _HttpConn = Nothing
                                                    _Logger.AddEntryWarn( _
                                                        "Forward-Filehandling not successful", _
                                                        "KsHttpForwarder20.DoWork(i)")
                                                    Exit Do
                                                End If
                                            Else
                                                ' === Fehler aufgetreten ===
                                                _Logger.AddEntryWarn( _
                                                    "Forward-Filehandling not successful", _
                                                    "KsHttpForwarder20.DoWork(i)")
                                            End If
                                        End If
                                    Next
                                End If
                                ' === Neuer Startwert ===
                                fStart = Date.UtcNow
                            End If
                            ' === Pause ===
                            System.Threading.Thread.Sleep(50)
                        Loop Until _StopWork Or Escape Or _disposedValue Or _Disposing
                        ' === Catch ThreadAbort ===
                    Catch tae As System.Threading.ThreadAbortException
                        ' === Logging ===
                        _Logger.AddEntryErr(tae, "KsHttpForwarder20.DoWork(i)")
                        ' === Abort is used to unload da app-domain => Escape ===
                        Escape = True
                    Catch ex As Exception
                        ' === Logging ===
                        _Logger.AddEntryErr(ex, "KsHttpForwarder20.DoWork(i)")
                    End Try
                    ' === 5 Sekunden Wartezeit (wenn kein stoppauftrag vorliegt) ===
                    If Not (_StopWork Or Escape Or _disposedValue Or _Disposing) Then
                        ' Pause between outer passes: 5000 ms, checked every cProtEinz ms (20), so
                        ' a stop request is noticed within about 20 ms.
                        Dim wstart As Date = Date.UtcNow
                        Dim timeOut As Boolean = False
                        Do
                            timeOut = Date.UtcNow.Subtract(wstart).TotalMilliseconds > 5000
                            System.Threading.Thread.Sleep(cProtEinz)
                        Loop Until (_StopWork Or Escape Or _disposedValue Or _Disposing Or timeOut)
                    End If
                Loop Until (_StopWork Or Escape Or _disposedValue Or _Disposing)
            Catch tae As System.Threading.ThreadAbortException
                ' === Logging ===
                _Logger.AddEntryErr(tae, "KsHttpForwarder20.DoWork")
                System.Threading.Thread.ResetAbort()
            Catch ex As Exception
                ' === Logging ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.DoWork")
            End Try

            ' === Innere Connection dispose ===
            If Not _HttpConn Is Nothing Then
                ' === Im Fehlerfalle den erzeugt verbrauchten Traffic protollieren ===
                _HttpConn.Dispose()
                ' Traffic of the last connection goes into both the instance and the thread
                ' totals.
                _StatBytsEmpf(0) += _HttpConn.DataTotalReceive
                _StatBytsEmpf(1) += _HttpConn.DataTotalReceive
                _StatBytsSndn(0) += _HttpConn.DataTotalSent
                _StatBytsSndn(1) += _HttpConn.DataTotalSent
                _HttpConn = Nothing
            End If

            ' === Finalize statistic ===
            _StatStop(1) = Date.UtcNow
            ' Written before _MyThread is cleared below, so Stop and Dispose keep waiting while
            ' the stop block is logged. Clearing _MyThread is the signal they poll for. _StopWork
            ' is reset afterwards only when no Dispose is running, so a disposed instance stays
            ' stopped.
            LogAddStartStop(False, False)

            ' === Delete the thread-instance ===
            _MyThread = Nothing


            ' === Stoppen der Funktion ===
            If Not _disposedValue And Not _Disposing Then _StopWork = False
        End Sub

        ''' <summary>
        ''' Bearbeitet die Sendeobjekte der Weiterleitung
        ''' </summary>
        ''' <param name="FI">Die Datei die bearbeitet werden kann</param>
        ''' <returns>Werden alle Links erfolgreich versendet und kann die Datei verschoben werden kann der Rückgabewert <c>True</c> sein</returns>
        ''' <remarks>
        ''' Link = Das Element (das Ziel) das versendet wird und dem der/die Sender zuzuordnen sind
        ''' </remarks>
        Private Function HandleItemFile(ByVal FI As System.IO.FileInfo, ByRef HttpConn As KsHttpClient2) As Boolean
            ' Handles one queued file in a single pass over its links. Tryings holds each link's
            ' state: above zero means attempts are left, zero means the link was given up, and
            ' below zero means it was delivered. Returns True when the file was handled or had
            ' already vanished. Returns False when the file could not be read (it is then moved to
            ' the fail folder) or when anything threw. DoWork treats True together with a
            ' connection exception as the signal to drop the connection.
            Try
                ' === Result-Value ===
                HandleItemFile = True
                ' === Grundobjekte erstellen ===
                Dim FwdItm As New KsHttpFwd20Item
                Dim FwdSndTime As Date = Nothing
                ' Collects the 1-based indexes of links that were not eligible in this pass
                ' because their Tryings was already 0 or below. A link that is delivered or given
                ' up during this pass is therefore collected only on the next scan, after the item
                ' has been written back with its new Tryings value.
                Dim FwdSndList As Collection = Nothing
                Dim FwdSndRem As Boolean = False
                Dim FwdSndRemS As Boolean = False
                Dim SndResult As KsHttpResponse = Nothing
                Dim SndRequest As KsHttpRequest = Nothing
                Dim SndRetTime As Date = Nothing
                Dim SndRetryTime As Date = Nothing
                Dim SndLatency As TimeSpan = Nothing
                Dim SndException As Exception = Nothing
                Dim SndReachable As Boolean = False

                ' === Datei aktualisieren ===
                FI.Refresh()

                ' === Existiert die Datei ===
                If Not FI.Exists Then
                    ' A file removed between the directory listing and now is not an error. True
                    ' keeps DoWork from logging a failed handling.
                    _Logger.AddEntryWarn( _
                        "File """ & FI.Name & """ does not exits, seems to be removed before!", _
                        "KsHttpForwarder20.HandleItemFile")
                    HandleItemFile = True
                    Exit Function
                End If

                ' === Einlesen der Datendatei ===
                If Not FwdItm.ReadFromFile(FI, _OpenTrys) Then
                    ' === Die Einleseroutine ist fehlgeschlagen ===
                    LogAddMsg(FI.Name, "./.", _
                        "Öffnen oder dekodieren der Daten nicht möglich!" & vbCrLf & _
                        "Objekt wird in den Fehlerordner verschoben", FwdItm.LastException)
                    ' Unreadable files are not retried. They go to the fail folder at once, after
                    ' ReadFromFile has had OpenTries attempts to read them.
                    _Logger.AddEntryWarn( _
                        "Can not open or decode forwarditem """ & FI.Name & """", _
                        "KsHttpForwarder20.HandleItemFile")
                    If FwdItm.HasLastException Then _Logger.AddEntryErr( _
                        FwdItm.LastException, "KsHttpForwarder20.HandleItemFile//" & FwdItm.LastExcptSource)
                    ' === Verschieben der Datei ===
                    FI.MoveTo(_FailDir.FullName & _DirSep & FI.Name)
                    ' MoveTo throws when the fail folder already holds this name. The file then
                    ' stays in place and the catch returns False.
                    _Logger.AddEntryTrace( _
                        "Forwarditem """ & FI.Name & """ moved to ""fail""-directory", _
                        "KsHttpForwarder20.HandleItemFile")
                    ' === Aussteigen ===
                    HandleItemFile = False
                    Exit Function
                End If

                ' === Erstellen der Auflistungsvariable ===
                FwdSndList = New Collection
                ' === Schleife über alle Items ===
                For I As Integer = 1 To FwdItm.LinkCount
                    ' === Element laden ===
                    With FwdItm.Link(I)
                        ' === Prüfung ob dieses Element versendet werden kann ===
                        If .NextTry <= Date.UtcNow And .Tryings > 0 Then
                            ' === Zeitstart festhalten ===
                            SndRetTime = Date.UtcNow
                            ' === Sendeobjekte erstellen ===
                            SndRequest = New KsHttpRequest
                            SndResult = New KsHttpResponse
                            ' === Füllen der SndObjs ===
                            If .UseItemBinData Then
                                ' UseItemBinData is read per link, so one item can go to one
                                ' target as raw bytes and to another as UTF-8 text.
                                SndRequest.AddPayLoad(FwdItm.BinData, True)
                            Else
                                SndRequest.AddPayLoadAsUTF8(FwdItm.Payload, True)
                            End If
                            ' Content type, encoding and ETag come from the item and are the same
                            ' for every link. Authorization, method, transfer encoding and URI
                            ' come from the link.
                            SndRequest.ContentType = FwdItm.ContentType
                            SndRequest.HeaderValue(KsHttpHeaderFields.ContentEncoding) = FwdItm.ContentEncoding
                            SndRequest.HeaderValue(KsHttpHeaderFields.ETag) = FwdItm.ContentETAG
                            ' Read through the property, so a blank setting has already been
                            ' replaced by the default agent string.
                            SndRequest.HeaderValue(KsHttpHeaderFields.UserAgent) = UserAgent
                            SndRequest.HeaderValue(KsHttpHeaderFields.Authorization) = .Auth
                            SndRequest.Method = .HttpMethod
                            SndRequest.HeaderValue(KsHttpHeaderFields.TransferEncoding) = .TransferEncoding
                            SndRequest.TotalURI = .Link
                            ' === Do statistic ===
                            _StatSndgTotl(0) += 1
                            ' Counted before sending, so every attempt is included whether or not
                            ' it gets an answer. The resend after a socket error is not counted
                            ' here again.
                            _StatSndgTotl(1) += 1
                            ' === Senden ===
                            If HttpConn.SendRequest(SndRequest, SndResult) Then
                                ' === Sende-Verbindung erfolgreich ===
                                If Not SndResult Is Nothing Then
                                    ' === Daten-Sendung mit Antwort erledigt ===
                                    LogAddTransm(FI.Name, .Link, SndResult.StatusCode, SndResult.StatusMsg, _
                                        SndResult.HeaderValue(KsHttpHeaderFields.Server), SndRequest.ContentLenI64, _
                                        Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                    ' Outcome per status code. For example, Tryings 3 and a 404
                                    ' answer give 2 attempts left and a next try 15 s later. Two
                                    ' more such answers bring it to 0, and the link is then given
                                    ' up.
                                    Select Case SndResult.StatusCode
                                        ' -1 marks the link as delivered; it is removed from the
                                        ' item on a later pass.
                                        Case 200 To 299
                                            ' === Erfolgreich übermittelt ===
                                            .LastError = String.Empty
                                            .Tryings = -1
                                            _StatSndgErfg(0) += 1
                                            _StatSndgErfg(1) += 1
                                        ' These codes are retried. One attempt is used and the
                                        ' link waits a fixed 15 s, independent of ServerWaitTime
                                        ' and NoSendWaitTime.
                                        Case 401, 403, 404, 408, 504
                                            ' === Probleme mit der Verbindung => Für ein weiteres Senden zugänglich machen ===
                                            .NextTry = Date.UtcNow.AddSeconds(15)
                                            .Tryings -= 1 : If .Tryings < 0 Then .Tryings = 0
                                            .LastError = SndResult.StatusCode.ToString & " - " & SndResult.StatusMsg
                                            _StatSndgFehl(0) += 1
                                            _StatSndgFehl(1) += 1
                                        ' A 500 ends the link after this one answer and leaves
                                        ' LastError as it was.
                                        Case Is = 500
                                            ' === Internal Server Error ===
                                            .Tryings = 0
                                            _StatSndgFehl(0) += 1
                                            _StatSndgFehl(1) += 1
                                        ' When Retry-After yields a time, only NextTry moves and
                                        ' no attempt is used.
                                        Case Is = 503
                                            ' === Service Unavailable ===
                                            If GetRetryTime(SndResult.HeaderValue(KsHttpHeaderFields.RetryAfter), SndRetryTime) Then
                                                .NextTry = SndRetryTime
                                            Else
                                                .NextTry = SndRetryTime
                                                .Tryings -= 1
                                                If .Tryings < 0 Then .Tryings = 0
                                            End If
                                            _StatSndgFehl(0) += 1
                                            _StatSndgFehl(1) += 1
                                        ' Any other status, including 1xx and 3xx answers, gives
                                        ' up the link after this single answer.
                                        Case Else
                                            ' === Alle anderen Fehler => Fehlersendung nach 1 Versuch ===
                                            .Tryings = 0
                                            .LastError = SndResult.StatusCode.ToString & " - " & SndResult.StatusMsg
                                            _StatSndgFehl(0) += 1
                                            _StatSndgFehl(1) += 1
                                    End Select
                                Else
                                    ' === No response at all ===
                                    LogAddTransm(FI.Name, .Link & " - (verbl. Versuche: " & .Tryings.ToString & ")", -9999999, _
                                        "Senden nicht erfolgreich", "./.", -1, Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                    ' A send reported as successful but without a response object
                                    ' counts as failed. Tryings and NextTry stay unchanged, so the
                                    ' link is sent again on the next scan.
                                    _StatSndgFehl(0) += 1
                                    _StatSndgFehl(1) += 1
                                End If
                            Else
                                ' === Die Verbindung konnte JETZT nicht hergestellt werden ===
                                SndReachable = _HttpConn.IsServerReachable
                                If SndReachable Then
                                    ' === Server reachable => Reconnection-Error => Versuchen einen neuen Versuch zu starten ===
                                    .Tryings -= 1 : If .Tryings < 0 Then .Tryings = 0
                                    ' A server that is reachable but whose send failed uses up one
                                    ' attempt and waits NoSendWaitTime seconds. An unreachable
                                    ' server only waits ServerWaitTime seconds and keeps all its
                                    ' attempts, so an offline target alone never drives an item
                                    ' into the fail folder.
                                    .NextTry = Date.UtcNow.AddSeconds(_NoSendWait)
                                Else
                                    ' === Server unreachable => Versuchen einen neuen Versuch zu starten ===
                                    .NextTry = Date.UtcNow.AddSeconds(_NotReachWait)
                                End If

                                ' === Bei Socketfehler die Verbindung neu aufbauen und einen 2ten Versuch starten ===
                                If _HttpConn.HasException AndAlso TypeOf _HttpConn.LastException Is System.IO.IOException AndAlso _
                                    Not _HttpConn.LastException.InnerException Is Nothing AndAlso _
                                    TypeOf _HttpConn.LastException.InnerException Is System.Net.Sockets.SocketException Then


                                    ' === Fehlerdaten registrieren ===
                                    SndLatency = Date.UtcNow.Subtract(SndRetTime)
                                    ' The latency and exception of the first attempt are saved
                                    ' now, because the connection holding them is disposed below.
                                    ' Both attempts are logged only after the resend.
                                    SndException = _HttpConn.LastException

                                    ' === Traffic statistic update ===
                                    _StatBytsEmpf(0) += _HttpConn.DataTotalReceive
                                    ' Traffic of the discarded connection is booked here. The
                                    ' replacement is a new object with counts of its own.
                                    _StatBytsEmpf(1) += _HttpConn.DataTotalReceive
                                    _StatBytsSndn(0) += _HttpConn.DataTotalSent
                                    _StatBytsSndn(1) += _HttpConn.DataTotalSent

                                    ' === Destroy current connection ===
                                    _HttpConn.Dispose() : _HttpConn = Nothing

                                    ' === Kurz abwarte für Threadwechsel so der Datenverkehr sehr hoch ist ===
                                    Dim abwart As Date = Date.UtcNow
                                    ' This takes at least 250 ms, so every link that hits a socket
                                    ' error adds that much to the current scan.
                                    Do : System.Threading.Thread.Sleep(10) : Loop Until Date.UtcNow.Subtract(abwart).TotalMilliseconds > 250

                                    ' === Create new connection ===
                                    _HttpConn = New KsHttpClient2
                                    ' These are the same timeouts in ms as in DoWork; keep both
                                    ' places in step when changing them.
                                    With _HttpConn
                                        ' === Parameterisieren der Http-Verbindungsparameter ===
                                        .ConnTimeOut = 3000
                                        .DataTimeOut = 2000
                                        .RecvTimeOut = 3000
                                        .SendTimeOut = 3000
                                    End With

                                    ' === Retry the try ===
                                    SndResult = New KsHttpResponse
                                    If SndReachable Then .Tryings += 1
                                    ' HttpConn was passed ByRef with _HttpConn, so this resend
                                    ' already uses the connection just created above.
                                    If HttpConn.SendRequest(SndRequest, SndResult) Then
                                        ' === Sende-Verbindung erfolgreich ===
                                        If Not SndResult Is Nothing Then
                                            ' === Daten-Sendung mit Antwort erledigt ===
                                            LogAddTransm(FI.Name, .Link, SndResult.StatusCode, SndResult.StatusMsg, _
                                                SndResult.HeaderValue(KsHttpHeaderFields.Server), SndRequest.ContentLenI64, _
                                                Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                            ' The same outcome rules apply as for the first
                                            ' attempt.
                                            Select Case SndResult.StatusCode
                                                Case 200 To 299
                                                    ' === Erfolgreich übermittelt ===
                                                    .LastError = String.Empty
                                                    .Tryings = -1
                                                    _StatSndgErfg(0) += 1
                                                    _StatSndgErfg(1) += 1
                                                Case 401, 403, 404, 408, 504
                                                    ' === Probleme mit der Verbindung => Für ein weiteres Senden zugänglich machen ===
                                                    .NextTry = Date.UtcNow.AddSeconds(15)
                                                    .Tryings -= 1 : If .Tryings < 0 Then .Tryings = 0
                                                    .LastError = SndResult.StatusCode.ToString & " - " & SndResult.StatusMsg
                                                    _StatSndgFehl(0) += 1
                                                    _StatSndgFehl(1) += 1
                                                Case Is = 500
                                                    ' === Internal Server Error ===
                                                    .Tryings = 0
                                                    _StatSndgFehl(0) += 1
                                                    _StatSndgFehl(1) += 1
                                                Case Is = 503
                                                    ' === Service Unavailable ===
                                                    If GetRetryTime(SndResult.HeaderValue(KsHttpHeaderFields.RetryAfter), FwdSndTime) Then
                                                        .NextTry = FwdSndTime
                                                    Else
                                                        .NextTry = FwdSndTime
                                                        .Tryings -= 1
                                                        If .Tryings < 0 Then .Tryings = 0
                                                    End If
                                                    _StatSndgFehl(0) += 1
                                                    _StatSndgFehl(1) += 1
                                                Case Else
                                                    ' === Alle anderen Fehler => Fehlersendung nach 1 Versuch ===
                                                    .Tryings = 0
                                                    .LastError = SndResult.StatusCode.ToString & " - " & SndResult.StatusMsg
                                                    _StatSndgFehl(0) += 1
                                                    _StatSndgFehl(1) += 1
                                            End Select
                                        Else
                                            ' === No response at all ===
                                            LogAddTransm(FI.Name, .Link & " - (verbl. Versuche: " & .Tryings.ToString & ")", -9999998, _
                                                "Senden nicht erfolgreich (2ter Versuch)", "./.", -1, Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                            _StatSndgFehl(0) += 1
                                            _StatSndgFehl(1) += 1
                                        End If
                                    Else
                                        ' === Die Verbindung konnte JETZT nicht hergestellt werden (abermals) ===
                                        If _HttpConn.IsServerReachable Then
                                            ' === Server reachable => Reconnection-Error => Versuchen einen neuen Versuch zu starten ===
                                            .Tryings -= 1 : If .Tryings < 0 Then .Tryings = 0
                                            .NextTry = Date.UtcNow.AddSeconds(_NoSendWait)
                                        Else
                                            ' === Server unreachable => Versuchen einen neuen Versuch zu starten ===
                                            .NextTry = Date.UtcNow.AddSeconds(_NotReachWait)
                                        End If
                                        ' Both attempts are logged here, each with its own
                                        ' negative code, so the transport log tells a reachable
                                        ' from an unreachable server and the first attempt from
                                        ' the second.
                                        If _HttpConn.IsServerReachable Then
                                            LogAddTransm(FI.Name, .Link, -9999997, _
                                                "Senden nicht erfolgreich (1ter Versuch)", "./.", -1, SndLatency, SndException)
                                            LogAddTransm(FI.Name, .Link & " - (verbl. Versuche: " & .Tryings.ToString & ")", -9999996, _
                                                "Senden nicht erfolgreich (2ter Versuch)", "./.", -1, Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                        Else
                                            LogAddTransm(FI.Name, .Link, -9999995, _
                                                "Senden nicht erfolgreich (1ter Versuch)", "./.", -1, SndLatency, SndException)
                                            LogAddTransm(FI.Name, .Link & " - (verbl. Versuche: " & .Tryings.ToString & ")", -9999994, _
                                                "Senden nicht erfolgreich (2ter Versuch)", "./.", -1, Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                        End If
                                        _StatSndgFehl(0) += 2
                                        _StatSndgFehl(1) += 2
                                    End If
                                Else
                                    ' === The server is unreachable => no retry but a longer wait-time ===
                                    LogAddTransm(FI.Name, .Link, -9999990, _
                                        "Senden nicht erfolgreich", "./.", -1, Date.UtcNow.Subtract(SndRetTime), HttpConn.LastException)
                                    ' This branch covers every failure that is not a socket error
                                    ' wrapped in an IOException. There is no resend, and the
                                    ' attempt is logged once.
                                    _StatSndgFehl(0) += 1
                                    _StatSndgFehl(1) += 1
                                End If
                            End If
                        Else
                            ' === Element ist für einen neuerlichen Sendeversuch nicht geeignet => Löschvormerkung wenn ===
                            If .Tryings < 1 Then FwdSndList.Add(I)
                        End If
                    End With
                Next I

                ' === Löschen der positiv abgespeicherten Links (im Loop um Exceptionsichere Löschung zu haben) ===
                FwdSndRem = False : FwdSndRemS = False
                ' Runs after all sends, over the indexes collected above. Delivered links are
                ' removed by their link text. A link that used up its attempts only marks the file
                ' for the fail folder. A removal that fails is logged and leaves that link in the
                ' item.
                For uPos As Integer = FwdSndList.Count To 1 Step -1
                    Dim uID As Integer = CInt(FwdSndList(uPos))
                    If FwdItm.Link(uID).Tryings < 0 Then
                        ' === Sendeversuch erfolgreich ===
                        If Not FwdItm.RemoveLink(FwdItm.Link(uID).Link) Then
                            ' The exception is thrown and caught on the spot so that it carries a
                            ' stack trace when it is logged.
                            Try
                                Throw New ApplicationException("Could not remove link (""" & FwdItm.Link(uID).Link & """)", FwdItm.LastException)
                            Catch exLR As Exception
                                _Logger.AddEntryErr(exLR)
                                LogAddMsg(FI.Name, FwdItm.Link(uID).Link, "Link konnte nicht gelöscht werden", exLR)
                            End Try
                        End If
                    ElseIf FwdItm.Link(uID).Tryings = 0 Then
                        ' === Alle Versuche am Element verbraucht => Datei in den Fehlerordner verschieben (Vormerkung) ===
                        FwdSndRem = True
                    End If
                Next

                ' === Statistik aufzeichnen zum Behalten oder Verschieben ===
                If FwdItm.LinkCount = 0 Then
                    ' === Statistik ===
                    _StatItmsErfg(0) += 1
                    ' No links left means every target was served, so the item counts as
                    ' forwarded.
                    _StatItmsErfg(1) += 1
                    _StatItmsTotl(0) += 1
                    _StatItmsTotl(1) += 1
                Else
                    ' === Ablegen des Items auf die Festplatte um Partialerfüllung zu erlauben und keine Doppelbelastung bei PartialRetry durchzuführen ===
                    FwdItm.ActualizeFile()
                    ' === Gibt es einen Link der versucht werden kann ===
                    For I As Integer = 1 To FwdItm.LinkCount
                        ' The file stays in the send folder while any link still has attempts
                        ' left, even if another link has already been given up.
                        FwdSndRemS = FwdSndRemS Or (FwdItm.Link(I).Tryings > 0)
                    Next
                End If

                ' === Überprüfen ob die Datei verschoben werden soll ===
                If Not FwdSndRemS And FwdSndRem Then
                    ' === Alle Links sind verbraucht und zumindest einer konnte nicht versendet werden (keine Erfolgsmeldung) => Fehlerordner verschieben ===
                    FI.MoveTo(_FailDir.FullName & _DirSep & FI.Name)
                    ' The move above throws when a file of the same name is already in the fail
                    ' folder. The catch below then returns False and the file stays in the send
                    ' folder, so it is handled again on the next scan. A file is moved only when
                    ' at least one link reached 0 and no link has attempts left.
                    LogAddMsg(FI.Name, "./.", "Verschoben da nicht alle Links verarbeitet wurden!", Nothing)
                    _StatItmsFehl(0) += 1
                    _StatItmsFehl(1) += 1
                    _StatItmsTotl(0) += 1
                    _StatItmsTotl(1) += 1
                End If
            Catch ex As Exception
                ' === Fehler protokollieren ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.HandleItemFile")
                ' === Result-Value ===
                HandleItemFile = False
            End Try
        End Function

        ''' <summary>
        ''' Stellt sicher dass alle benötigten Unterdirectories eingestellt wurden und bestehen - erstellt diese wenn diese nicht bestehen
        ''' </summary>
        ''' <returns>
        ''' Rückgabewert ob die Grundverzeichnisstrukturen zur Verfügung stehen (false bedeutet es konnte nicht erstellt werden)
        ''' </returns>
        Private Function DirectoriesOk() As Boolean
            ' === Result-Value ===
            DirectoriesOk = True
            ' === Überprüfen der Directories ===
            If _BaseDir Is Nothing Then
                ' Without a base folder, all derived folders and the transport log are dropped and
                ' an ApplicationException is thrown; False is never returned. Every caller relies
                ' on its own catch. DoWork therefore logs an error and waits 5 s on each pass
                ' until BaseDir is set.
                _SendDir = Nothing : _FailDir = Nothing
                _ProtTrnsDir = Nothing : _ProtSystDir = Nothing
                If Not _TrnspLog Is Nothing Then
                    ' === Dispose transport log ===
                    SyncLock _TrnspLog
                        _TrnspLog.Dispose()
                    End SyncLock
                    _TrnspLog = Nothing
                End If
                Throw New ApplicationException("No valid target-directory!")
            Else
                ' === Base-Directory aktualisieren ===
                _BaseDir.Refresh()
                ' === Prüfung auf existenz des BaseDirs ===
                If Not _BaseDir.Exists Then _BaseDir.Create()
                ' === Neuerstellung der Verzeichnisse - unter Annahme einer Verzeichnisunabhängigkeit ===
                If _SendDir Is Nothing Then
                    ' Layout under the base folder: for example, C:\Fwd gives C:\Fwd\Senden,
                    ' C:\Fwd\Erfolglos, C:\Fwd\Protokoll\Transport and C:\Fwd\Protokoll\System. A
                    ' cached folder is rebuilt when its path no longer starts with the base path
                    ' (compared upper-cased). That is how a changed BaseDir carries all folders
                    ' along.
                    _SendDir = New System.IO.DirectoryInfo(_BaseDir.FullName & _DirSep & cDirSend)
                ElseIf Not _SendDir.FullName.ToUpper.StartsWith(_BaseDir.FullName.ToUpper) Then
                    ' === .NET geht bei der Verzeichnispfadangabe intern immer vom BaseDir aus! ===
                    _SendDir = New System.IO.DirectoryInfo(_BaseDir.FullName & _DirSep & cDirSend)
                End If
                ' === Senden-Directory refresh & check ===
                _SendDir.Refresh() : If Not _SendDir.Exists Then _SendDir.Create()
                ' === Sendefehler-Directory erstellen ===
                If _FailDir Is Nothing Then
                    _FailDir = New System.IO.DirectoryInfo(_BaseDir.FullName & _DirSep & cDirFail)
                ElseIf Not _FailDir.FullName.ToUpper.StartsWith(_BaseDir.FullName.ToUpper) Then
                    ' === .NET geht bei der Verzeichnispfadangabe intern immer vom BaseDir aus! ===
                    _FailDir = New System.IO.DirectoryInfo(_BaseDir.FullName & _DirSep & cDirFail)
                End If
                ' === Sendefehler-Directory refresh & check ===
                _FailDir.Refresh() : If Not _FailDir.Exists Then _FailDir.Create()
                ' === Protokoll-Directory erstellen ===
                If _ProtTrnsDir Is Nothing Then
                    _ProtTrnsDir = New System.IO.DirectoryInfo( _
                        _BaseDir.FullName & _DirSep & cDirProt & _DirSep & cDirTrns)
                ElseIf Not _ProtTrnsDir.FullName.ToUpper.StartsWith(_BaseDir.FullName.ToUpper) Then
                    ' === .NET geht bei der Verzeichnispfadangabe intern immer vom BaseDir aus! ===
                    _ProtTrnsDir = New System.IO.DirectoryInfo( _
                        _BaseDir.FullName & _DirSep & cDirProt & _DirSep & cDirTrns)
                End If
                ' === Transport-Protokoll-Directory refresh & check ===
                _ProtTrnsDir.Refresh() : If Not _ProtTrnsDir.Exists Then _ProtTrnsDir.Create()

                ' === System-Protokoll-Directory erstellen ===
                Dim CheckProtSystExists As Boolean = False
                ' CheckProtSystExists lets InitSysLogger run only when the system log folder was
                ' newly assigned or had to be created. InitSysLogger disposes and replaces the own
                ' engine, so running it on every check would restart system logging each time.
                If _ProtSystDir Is Nothing Then
                    _ProtSystDir = New System.IO.DirectoryInfo( _
                        _BaseDir.FullName & _DirSep & cDirProt & _DirSep & cDirSyst)
                    CheckProtSystExists = True
                ElseIf Not _ProtSystDir.FullName.ToUpper.StartsWith(_BaseDir.FullName.ToUpper) Then
                    ' === .NET geht bei der Verzeichnispfadangabe intern immer vom BaseDir aus! ===
                    _ProtSystDir = New System.IO.DirectoryInfo( _
                        _BaseDir.FullName & _DirSep & cDirProt & _DirSep & cDirSyst)
                    CheckProtSystExists = True
                End If
                ' === System-Protokoll-Directory refresh & check ===
                _ProtSystDir.Refresh()
                ' === Logdir erstellen und Generator starten falls muss ===
                If Not _ProtSystDir.Exists Then
                    _ProtSystDir.Create()
                    _ProtSystDir.Refresh()
                    CheckProtSystExists = True
                End If
                If _ProtSystDir.Exists And CheckProtSystExists Then
                    ' === FileLogging starten falls notwendig ===
                    InitSysLogger()
                End If
            End If
        End Function

        ''' <summary>
        ''' Schreibt die Daten auf die Festplatte
        ''' </summary>
        ''' <returns>True wenn schreiben funktioniert, false wenn nicht</returns>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
        Private Function LogWrite(ByVal Data As String, ByVal LogDate As Date) As Boolean
            ' Synchronized locks on the instance for the whole call, so entries written from
            ' different threads do not interleave. Returns False only when no transport folder is
            ' set or when something throws. It returns True even when the transport log is not
            ' working and the entry is dropped.
            Try
                ' === Grundwert ===
                LogWrite = True
                ' === LogEng Null ===
                If _ProtTrnsDir Is Nothing Then
                    LogWrite = False : Exit Function
                End If
                ' === Datenstring aufbereiten ===
                Dim DataBld As New System.Text.StringBuilder
                Dim ReadString As String = Nothing
                Dim FrstLine As Boolean = True
                Dim dataStrm As New System.IO.StringReader(Data)
                Do
                    ReadString = dataStrm.ReadLine
                    If Not ReadString Is Nothing Then
                        If FrstLine Then
                            ' "dd/MM/yyyy HH:mm:ss.fff UTC" is 27 characters and is padded to 35.
                            ' Later lines get 35 spaces, so all text of an entry starts in the
                            ' same column. The slash is the current culture's date separator,
                            ' since no culture is given.
                            DataBld.AppendLine(LogDate.ToString("dd/MM/yyyy HH:mm:ss.fff \U\T\C").PadRight(35) & ReadString)
                            FrstLine = False
                        Else
                            DataBld.AppendLine("".PadRight(35) & ReadString)
                        End If
                    End If
                Loop Until ReadString Is Nothing
                ' === Prüfung ob Transportlogging eingestellt wurde ===
                If _TrnspLog Is Nothing Then
                    ' === Starten der Instanz ===
                    _TrnspLog = New KsHttpFwdTrnspLogger(_Logger.Logger)
                    ' The transport logger is created on first use and replaced when it has
                    ' stopped working. It writes into the Transport log folder and reports through
                    ' the current system logger.
                    With _TrnspLog
                        .LogDir = _ProtTrnsDir
                        If Not _TrnspLog.Start() Then
                            ' === Instanz konnte nicht gestartet werden ===
                            _Logger.AddEntryWarn("Can not start transport-log!", "KsHttpForwarder20.LogWrite")
                        ElseIf Not _TrnspLog.IsWorking Then
                            ' === Instanz nicht funktionsfähig ===
                            _Logger.AddEntryWarn("Transport-log started but doesn't work!", "KsHttpForwarder20.LogWrite")
                        End If
                    End With
                ElseIf Not _TrnspLog.IsWorking Then
                    ' === Bereinigen der Instanz ===
                    _TrnspLog.Dispose()
                    ' === Starten der Instanz ===
                    _TrnspLog = New KsHttpFwdTrnspLogger(_Logger.Logger)
                    With _TrnspLog
                        .LogDir = _ProtTrnsDir
                        If Not _TrnspLog.Start() Then
                            ' === Instanz konnte nicht gestartet werden ===
                            _Logger.AddEntryWarn("Can not RESTART transport-log!", "KsHttpForwarder20.LogWrite")
                        ElseIf Not _TrnspLog.IsWorking Then
                            ' === Instanz nicht funktionsfähig ===
                            _Logger.AddEntryWarn("Transport-log RESTARTED but doesn't work!", "KsHttpForwarder20.LogWrite")
                        End If
                    End With
                End If
                ' === Daten einlesen ===
                If Not _TrnspLog Is Nothing AndAlso _TrnspLog.IsWorking Then _TrnspLog.AddLogData(DataBld.ToString)
            Catch ex As Exception
                ' === Fehler protokollieren ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.LogWrite")
                LogWrite = False
            End Try
        End Function

        ''' <summary>
        ''' Das Transmitting ins Protokoll aufnehmen (also der eigentliche Sendeversuch)
        ''' </summary>
        ''' <param name="Name">Der Name des Sendeobjektes</param>
        ''' <param name="Link">Der aktuell angesteuerte Link</param>
        ''' <param name="RetCode">Ergebniscode der Verbindung</param>
        ''' <param name="RetMsg">Message der Verbindung</param>
        ''' <param name="Server">Das Antwortende System</param>
        ''' <param name="DataLen">Anzahl der übermittelten Bytes</param>
        ''' <param name="Duration">Dauer der Antwort</param>
        ''' <param name="Excpt">Allfällige Fehlermeldung</param>
        ''' <remarks></remarks>
        Private Sub LogAddTransm(ByVal Name As String, ByVal Link As String, ByVal RetCode As Integer, _
                                 ByVal RetMsg As String, ByVal Server As String, ByVal DataLen As Long, _
                                 ByVal Duration As TimeSpan, ByVal Excpt As Exception)
            ' Builds one transport log entry. Labels are padded with dots to 23 characters plus ":
            ' ", so values start in column 25. That is the indent GetMLString and GetErrString use
            ' for continuation lines.
            Try
                ' === Aktuelles Datum ein für allemale definieren ===
                Dim LogNow As Date = Date.UtcNow

                ' === Korrigieren der Übergabeparameter ===
                If String.IsNullOrEmpty((String.Empty & Server).Trim) Then Server = "Keine Angabe"
                ' Drops the .KFWD extension in any letter case; for example, abc.kfwd is logged as
                ' abc. A Name of Nothing throws here, and the entry is then only reported to the
                ' system logger.
                If Name.Trim.ToUpper.EndsWith(cFleExt.ToUpper) Then
                    Name = Name.Substring(0, Name.Length - _cFleExtLen)
                End If

                ' ***********************************************************************************************
                ' ***** Datenpakete zusammenstellen
                ' ***********************************************************************************************

                ' === Datenobjekt erstellen ===
                Dim LogStr As New System.Text.StringBuilder

                ' === Kopfteil erstellen ===
                Select Case RetCode
                    ' Negative codes come from HandleItemFile for sends without an HTTP answer. 0
                    ' and values above 599 are shown as unknown.
                    Case Is < 0
                        LogStr.AppendLine("FEHLER - Tcp/Client")
                        LogStr.AppendLine("-------------------")
                    Case Is = 0
                        LogStr.AppendLine("Unbekannter Status")
                        LogStr.AppendLine("------------------")
                    Case 1 To 199
                        LogStr.AppendLine("NICHT UNTERSTÜTZTE HTTP-FUNKTIONEN")
                        LogStr.AppendLine("----------------------------------")
                    Case 200 To 299
                        LogStr.AppendLine("Erfolgreich")
                        LogStr.AppendLine("-----------")
                    Case 300 To 399
                        LogStr.AppendLine("UMLEITUNGEN - NICHT UNTERSTÜTZT")
                        LogStr.AppendLine("-------------------------------")
                    Case 400 To 499
                        LogStr.AppendLine("FEHLER - DATEN UND ZURGRIFF (HTTP)")
                        LogStr.AppendLine("----------------------------------")
                    Case 500 To 599
                        LogStr.AppendLine("FEHLER - SERVER")
                        LogStr.AppendLine("---------------")
                    Case Else
                        LogStr.AppendLine("Unbekannter Status")
                        LogStr.AppendLine("------------------")
                End Select
                ' === Datenobjekt fertigstellen ===
                LogStr.AppendLine("Name".PadRight(23, "."c) & ": " & Name)
                ' Milliseconds with three decimals, right-aligned to 10 characters. For example,
                ' 12.3 ms becomes "12.300 ms" with one leading space.
                LogStr.AppendLine("Dauer".PadRight(23, "."c) & ": " & _
                            Duration.TotalMilliseconds.ToString("#,##0.000 \m\s").PadLeft(10))
                LogStr.AppendLine("Link".PadRight(23, "."c) & ": " & Link)
                LogStr.AppendLine("Serverrückgabe".PadRight(23, "."c) & ": " & _
                                  GetMLString(25, RetCode.ToString & " - " & RetMsg))
                LogStr.AppendLine("Server".PadRight(23, "."c) & ": " & Server)
                ' -1 is passed when no HTTP answer was received.
                LogStr.AppendLine("Datenlänge".PadRight(23, "."c) & ": " & DataLen.ToString("#,##0"))
                ' === ggf. Fehlerinformation dazustellen ===
                If Not Excpt Is Nothing Then
                    ' With LogErrorData set, the exception is also stored in binary form.
                    LogStr.AppendLine("Fehlerinformation".PadRight(23, "."c) & ": " & GetErrString(25, Excpt, _ProtErrorData))
                End If

                ' *************************************
                ' *** Schreiben der Meldung
                ' *************************************
                LogWrite(LogStr.ToString, LogNow)
                LogStr = Nothing
            Catch ex As Exception
                ' === Fehler protokollieren ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.LogAddTransm")
            End Try
        End Sub

        ''' <summary>
        ''' Eine Allgemeine Meldung
        ''' </summary>
        ''' <param name="Name">Der Name des Sendeobjektes</param>
        ''' <param name="Link">Der aktuell angesteuerte Link</param>
        ''' <param name="Msg">Die Meldung</param>
        ''' <param name="Excpt">Allfällige Fehlermeldung</param>
        ''' <remarks></remarks>
        Private Sub LogAddMsg(ByVal Name As String, ByVal Link As String, ByVal Msg As String, ByVal Excpt As Exception)
            ' Same layout as LogAddTransm without status, server and duration. The header says
            ' FEHLER whenever an exception is passed.
            Try
                ' === Aktuelles Datum ein für allemale definieren ===
                Dim LogNow As Date = Date.UtcNow

                ' === Korrigieren der Übergabeparameter ===
                If Name.Trim.ToUpper.EndsWith(cFleExt.ToUpper) Then
                    Name = Name.Substring(0, Name.Length - _cFleExtLen)
                End If

                ' ***********************************************************************************************
                ' ***** Datenpakete zusammenstellen
                ' ***********************************************************************************************

                ' === Datenobjekt erstellen ===
                Dim LogStr As New System.Text.StringBuilder

                ' === Kopfteil erstellen ===
                If Not Excpt Is Nothing Then
                    LogStr.AppendLine("FEHLER - Allgemein")
                    LogStr.AppendLine("------------------")
                Else
                    LogStr.AppendLine("MELDUNG - Allgemein")
                    LogStr.AppendLine("-------------------")
                End If
                ' === Datenobjekt fertigstellen ===
                LogStr.AppendLine("Name".PadRight(23, "."c) & ": " & Name)
                LogStr.AppendLine("Link".PadRight(23, "."c) & ": " & Link)
                LogStr.AppendLine("Meldung:".PadRight(23, "."c) & ": " & GetMLString(25, Msg))
                ' === ggf. Fehlerinformation dazustellen ===
                If Not Excpt Is Nothing Then
                    LogStr.AppendLine("Fehlerinformation".PadRight(23, "."c) & ": " & GetErrString(25, Excpt, _ProtErrorData))
                End If

                ' *************************************
                ' *** Schreiben der Meldung
                ' *************************************
                LogWrite(LogStr.ToString, LogNow)
                LogStr = Nothing
            Catch ex As Exception
                ' === Fehler protokollieren ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.LogAddTransm")
            End Try
        End Sub

        ''' <summary>
        ''' Start/Stop des Logging eintragen
        ''' </summary>
        ''' <param name="Init">Handelt es sich um eine Initialiserungsmeldung</param>
        ''' <param name="Start">Den Thread starten lt. True - Stoppen lt. false</param>            
        ''' <remarks>
        ''' Die Initialisierungsmeldung muss zuerst kommen
        ''' </remarks>
        Private Sub LogAddStartStop(ByVal Init As Boolean, ByVal Start As Boolean)
            ' Writes one of four blocks: the init block, the final summary while disposing, or the
            ' thread start or stop block. The disposing check comes before Start, so any call made
            ' during Dispose writes the summary.
            Try
                ' === Aktuelles Datum ein für allemale definieren ===
                Dim LogNow As Date = Date.UtcNow

                ' === Bestimmung des allgemeinen Infostrings ===
                Dim SndrLogInfo As String = "nicht gesetzt"
                ' Describes the system logger: "intern" when the wrapper's logger is this
                ' instance's own engine, "extern" otherwise.
                If _LogEng Is Nothing Then
                    If Not _Logger.Logger Is Nothing Then
                        SndrLogInfo = "extern"
                        If True = _Logger.Logger.IsWorking Then
                            SndrLogInfo &= ", arbeitet"
                        ElseIf True = _Logger.Logger.IsDisposed Then
                            SndrLogInfo &= ", ist abgeräumt"
                        End If
                    End If
                Else
                    If _Logger.Logger Is Nothing Then
                        SndrLogInfo = "intern, nicht zugeordnet"
                    Else
                        If _Logger.Logger.Equals(_LogEng) Then
                            SndrLogInfo = "intern"
                        Else
                            SndrLogInfo = "extern (intern nicht zugeordnet)"
                        End If
                        If True = _Logger.Logger.IsWorking Then
                            SndrLogInfo &= ", arbeitet"
                        ElseIf True = _Logger.Logger.IsDisposed Then
                            SndrLogInfo &= ", ist abgeräumt"
                        End If
                    End If
                End If

                ' ***********************************************************************************************
                ' ***** Datenpakete zusammenstellen
                ' ***********************************************************************************************

                ' === Datenobjekt erstellen ===
                Dim LogStr As New System.Text.StringBuilder
                ' === Initialisierung, Beginn oder Stop des Transportlogging ablegen ===
                If Init Then
                    LogStr.AppendLine("INITIALISIERUNG")
                    LogStr.AppendLine("+--------------------------------------------------------------------------------")
                    LogStr.AppendLine("|")
                    LogStr.AppendLine("|    Die Weiterleitung wurde soeben initialisiert")
                    LogStr.AppendLine("|")
                    LogStr.AppendLine("+--------------------------------------------------------------------------------")
                    LogStr.AppendLine("")
                    LogStr.AppendLine("System-Protokoll".PadRight(23, "."c) & ": " & SndrLogInfo)
                    LogStr.AppendLine()
                ElseIf _disposedValue Or _Disposing Then
                    LogStr.AppendLine("DER ABRÄUMER")
                    LogStr.AppendLine("------------")
                    LogStr.AppendLine("Start Instanz".PadRight(23, "."c) & ": " & _
                                      _StatStart(0).ToString("dd/MM/yyyy HH:mm:ss.fff U\T\C"))
                    LogStr.AppendLine("Ende Instanz".PadRight(23, "."c) & ": " & _
                                      _StatStop(0).ToString("dd/MM/yyyy HH:mm:ss.fff U\T\C"))
                    LogStr.AppendLine("Dauer Instanz".PadRight(23, "."c) & ": " & _
                                      _StatStop(0).Subtract(_StatStart(0)).TotalSeconds.ToString("#,##0.000 \s"))
                    LogStr.AppendLine("Start Thread".PadRight(23, "."c) & ": " & _
                                      _StatStart(1).ToString("dd/MM/yyyy HH:mm:ss.fff U\T\C"))
                    LogStr.AppendLine("Ende Thread".PadRight(23, "."c) & ": " & _
                                      _StatStop(1).ToString("dd/MM/yyyy HH:mm:ss.fff U\T\C"))
                    LogStr.AppendLine("Dauer Thread".PadRight(23, "."c) & ": " & _
                                      _StatStop(1).Subtract(_StatStart(1)).TotalSeconds.ToString("#,##0.000 \s"))
                    LogStr.AppendLine("System-Protokoll".PadRight(23, "."c) & ": " & SndrLogInfo)
                    LogStr.AppendLine()
                    ' === Statistic part ===
                    LogStr.AppendLine("Posten".PadRight(30) & " | " & "Total".PadLeft(15) & " | " & "Thread".PadLeft(15))
                    LogStr.AppendLine("Objekte gesamt".PadRight(30) & " | " & _StatItmsTotl(0).ToString("#,##0").PadLeft(15) & " | " & _StatItmsTotl(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Objekte empfangen".PadRight(30) & " | " & _StatItmsEmpf(0).ToString("#,##0").PadLeft(15) & " | " & _StatItmsEmpf(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Objekte weitergel.".PadRight(30) & " | " & _StatItmsErfg(0).ToString("#,##0").PadLeft(15) & " | " & _StatItmsErfg(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Objekte fehlerhaft".PadRight(30) & " | " & _StatItmsFehl(0).ToString("#,##0").PadLeft(15) & " | " & _StatItmsFehl(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Sendungen gesamt".PadRight(30) & " | " & _StatSndgTotl(0).ToString("#,##0").PadLeft(15) & " | " & _StatSndgTotl(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Sendungen erfolgreich".PadRight(30) & " | " & _StatSndgErfg(0).ToString("#,##0").PadLeft(15) & " | " & _StatSndgErfg(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Sendungen fehlerhaft".PadRight(30) & " | " & _StatSndgFehl(0).ToString("#,##0").PadLeft(15) & " | " & _StatSndgFehl(1).ToString("#,##0").PadLeft(15))
                ElseIf Start Then
                    LogStr.AppendLine("START THREAD")
                    LogStr.AppendLine("------------")
                    LogStr.AppendLine("System-Protokoll".PadRight(23, "."c) & ": " & SndrLogInfo)
                    LogStr.AppendLine()
                Else
                    LogStr.AppendLine("STOP THREAD")
                    LogStr.AppendLine("-----------")
                    LogStr.AppendLine("Start Thread".PadRight(23, "."c) & ": " & _
                                      _StatStart(1).ToString("dd/MM/yyyy HH:mm:ss.fff U\T\C"))
                    LogStr.AppendLine("Ende Thread".PadRight(23, "."c) & ": " & _
                                      _StatStop(1).ToString("dd/MM/yyyy HH:mm:ss.fff U\T\C"))
                    LogStr.AppendLine("Dauer Thread".PadRight(23, "."c) & ": " & _
                                      _StatStop(1).Subtract(_StatStart(1)).TotalSeconds.ToString("#,##0.000 \s"))
                    LogStr.AppendLine("System-Protokoll".PadRight(23, "."c) & ": " & SndrLogInfo)
                    LogStr.AppendLine()
                    ' === Statistic part ===
                    LogStr.AppendLine("Posten".PadRight(30) & " | " & "Thread".PadLeft(15))
                    LogStr.AppendLine("Objekte gesamt".PadRight(30) & " | " & _StatItmsTotl(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Objekte empfangen".PadRight(30) & " | " & _StatItmsEmpf(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Objekte weitergel.".PadRight(30) & " | " & _StatItmsErfg(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Objekte fehlerhaft".PadRight(30) & " | " & _StatItmsFehl(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Sendungen gesamt".PadRight(30) & " | " & _StatSndgTotl(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Sendungen erfolgreich".PadRight(30) & " | " & _StatSndgErfg(1).ToString("#,##0").PadLeft(15))
                    LogStr.AppendLine("Sendungen fehlerhaft".PadRight(30) & " | " & _StatSndgFehl(1).ToString("#,##0").PadLeft(15))
                End If

                ' *************************************
                ' *** Schreiben der Meldung
                ' *************************************
                LogWrite(LogStr.ToString, LogNow)
                LogStr = Nothing
            Catch ex As Exception
                ' === Fehler protokollieren ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.LogAddStart")
            End Try
        End Sub

        ''' <summary>
        ''' Mehrzeilige Protokollausgabe bereit machen
        ''' </summary>
        ''' <param name="Intent">Grundversatz</param>
        ''' <param name="Data">Anzuhängende Zeichenfolge</param>
        ''' <returns>Aufbereitete Zeichenfolge</returns>
        ''' <remarks>
        ''' </remarks>
        Private Function GetMLString(ByVal Intent As Integer, ByVal Data As String) As String
            ' The first line is returned unindented because it follows a label. Later lines get
            ' Intent spaces. For example, Intent 25 and "a", "b" give "a", a line break, 25 spaces
            ' and "b". Trailing line breaks are trimmed so the caller's AppendLine adds exactly
            ' one. Data of Nothing makes StringReader throw, and Nothing is returned.
            Try
                ' === Grundvesatz aufbereiten ===
                If Intent < 0 Then Intent = 0
                ' === Grundaufbau der Zeichenfolge ===
                Dim reader As IO.StringReader = New IO.StringReader(Data)
                Dim readSinle As String = Nothing
                Dim frstln As Boolean = True
                Dim msgdat As New System.Text.StringBuilder
                ' === Aufbereiten der Zeichenfolge ===
                Do
                    readSinle = reader.ReadLine
                    If Not readSinle Is Nothing Then
                        If frstln Then
                            msgdat.AppendLine(readSinle)
                            frstln = False
                        Else
                            msgdat.AppendLine("".PadRight(Intent) & readSinle)
                        End If
                    End If
                Loop Until readSinle Is Nothing
                ' === Aufbereiten der Zeichenfolge und retunr ablegen ===
                Return msgdat.ToString.TrimEnd(vbCrLf.ToCharArray)
            Catch ex As Exception
                ' === Fehlerprotokoll ablegen ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.GetMLString")
                ' === Daten so zurückliefern wie sie waren ===
                Return Data
            End Try
        End Function

        ''' <summary>
        ''' Erstellen einer Fehlerdarstellung und dessen Verpackung (auch binär)
        ''' </summary>
        ''' <param name="Intent">Einrückungswerst für den Prefix</param>
        ''' <param name="Excpt">Der Fehler der aufbereitet werden muss</param>
        ''' <param name="WithBinData">Müssen die Binärdaten des Fehlers ebenfalls protokolliert werden</param>
        ''' <returns>String-Pack oder Nothing w. Achtung: Bei <c>WithBinData = True</c> könnte es zu einem Nicht dekodierbaren Stringteil der Binärdaten des Fehlers kommen</returns>
        ''' <remarks></remarks>
        Private Function GetErrString(ByVal Intent As Integer, ByVal Excpt As Exception, ByVal WithBinData As Boolean) As String
            ' Nothing gives an empty string. With WithBinData, the exception is serialized with
            ' BinaryFormatter and Base64-encoded in lines of 76 characters. An exception that
            ' cannot be serialized makes the whole result "INTERNER FEHLER!!!", type and message
            ' included.
            Try
                ' === Test auf Nothing - Rückgabe ===
                If Excpt Is Nothing Then Return String.Empty

                ' === Error-Infopart bereitstellen ===
                Dim msgdat As New System.Text.StringBuilder
                msgdat.AppendLine("[" & Excpt.GetType.Name & "]")
                msgdat.AppendLine(Excpt.Message)

                ' === Mit Binärdaten ===
                If WithBinData Then
                    ' === Serialisierung durchführen ===
                    Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim BinStream As New System.IO.MemoryStream
                    BinForm.Serialize(BinStream, Excpt)
                    msgdat.AppendLine("---")
                    msgdat.AppendLine("--- Binärdaten des Fehlers ---")
                    msgdat.AppendLine("---")
                    msgdat.AppendLine( _
                        System.Convert.ToBase64String(BinStream.ToArray, _
                        System.Base64FormattingOptions.InsertLineBreaks))
                End If

                ' === Rückgabewert bereitstellen ===
                Return GetMLString(Intent, msgdat.ToString)

            Catch ex As Exception
                ' === Fehlerprotokoll ablegen ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.GetErrString")
                ' === Nur den Fehlertext als Rückgabe liefern ===
                Return "INTERNER FEHLER!!!"
            End Try
        End Function

        ''' <summary>
        ''' Ermittelt die nächstmögliche Wartezeit für eine Sendung
        ''' </summary>
        ''' <param name="HdrData">Wert aus dem Header</param>
        ''' <param name="Result">Nächstmögliches Datum für eine Sendung</param>
        ''' <returns>Ob der Wert aus dem Header übernommen werden konnte</returns>
        Private Function GetRetryTime(ByVal HdrData As String, ByRef Result As Date) As Boolean
            ' Reads Retry-After either as whole seconds or as an HTTP date in the "R" format.
            ' Empty gives now + 120 s and False. An integer gives now + that many seconds and
            ' True; for example, "30" gives now + 30 s. A value that fits neither ends in the
            ' catch with now + 60 s and False. A date already in the past also gives now + 60 s
            ' and False.
            Try
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim.
                HdrData = (String.Empty & HdrData).Trim

                If String.IsNullOrEmpty(HdrData) Then
                    ' === Mindestens 2 Minuten Wartezeit vorsehen ===
                    Result = Date.UtcNow.AddSeconds(120)
                    GetRetryTime = False : Exit Function
                End If

                Dim GetSeconds As Integer = 0
                If Integer.TryParse(HdrData, GetSeconds) Then
                    ' === Wartezeit vorsehen ===
                    Result = Date.UtcNow.AddSeconds(GetSeconds)
                    GetRetryTime = True : Exit Function
                End If

                ' === Resultdatum und Reformatierung durchführen ===
                Dim cFormat As String = "R"
                Dim rsltDate As Date = Date.ParseExact(HdrData, cFormat, _
                    System.Globalization.CultureInfo.InvariantCulture)
                ' === Umwandeln in UTC ===
                If Not rsltDate.Kind = DateTimeKind.Utc Then
                    rsltDate = Date.SpecifyKind(rsltDate, DateTimeKind.Utc)
                    ' === Test ob Datum in der Vergangenheit liegt ===
                    If rsltDate < Date.UtcNow Then
                        ' === Mindestens 60 Sekunden in der Zukunft ablegen ===
                        Result = Date.UtcNow.AddSeconds(60)
                        GetRetryTime = False : Exit Function
                    End If
                    Result = rsltDate
                    GetRetryTime = True : Exit Function
                End If
            Catch ex As Exception
                ' === Messages absetzen ===
                _Logger.AddEntryErr(ex, "KsHttpForwarder20.GetRetryTime")
                ' === Vorsichtshalber 1 Minute Wartezeit auferlegen ===
                Result = Date.UtcNow.AddSeconds(60)
                ' === Aussteigen ===
                GetRetryTime = False
            End Try
        End Function

        ''' <summary>
        ''' Initialisiert den Protokoll-Logger
        ''' </summary>
        ''' <remarks>
        ''' In Abhängigkeit der verschiedenen Direkte und sonstiger Parameter wird der
        ''' Logger eigenverantwortlich festgelegt und gestartet (wenn dies notwendig ist)
        ''' </remarks>
        Private Sub InitSysLogger()
            ' Replaces the own engine. The old one is disposed, and the new one writes FwdSys_
            ' files with UTC times every 5000 ms into the System log folder. It becomes the active
            ' logger only when no logger was set or the old own engine was the active one, so an
            ' external logger keeps its place. The engine is started only when StartLoggerThread
            ' is True. Any exception ends the method without a message.
            Try
                ' === Logging-Status festlegen ===
                Dim InitStartLogger As Boolean = False
                ' === Logger intern/extern festlegen ===
                If Not _LogEng Is Nothing And Not _Logger.Logger Is Nothing Then
                    InitStartLogger = _LogEng.Equals(_Logger.Logger)
                ElseIf _Logger.Logger Is Nothing Then
                    InitStartLogger = True
                End If
                ' === Kann _LogEng bereinigt werden? ===
                If Not _LogEng Is Nothing AndAlso Not _LogEng.IsDisposed Then _LogEng.Dispose()
                _LogEng = Nothing
                ' === InitLoggerEngine ===
                If _ProtSystDir IsNot Nothing AndAlso _ProtSystDir.Exists Then
                    _LogEng = New KsSvrLoggerBase
                    With _LogEng
                        .Directory = _ProtSystDir.FullName
                        .FileBaseName = "FwdSys_"
                        .LoggerName = "FwdLogger"
                        .UseUTC = True
                        .WriteIntervall = 5000
                    End With
                End If
                ' === Wenn neue logeng => Als Logger setzen! ===
                If InitStartLogger Then
                    If _StartLogger AndAlso _LogEng IsNot Nothing AndAlso Not _LogEng.IsWorking AndAlso Not _LogEng.IsDisposed Then _LogEng.StartLogger()
                    ' === Logger setzen - Intern ===
                    _Logger.Logger = _LogEng
                End If
                ' === Greeting message ===
                _Logger.AddEntryInfo("INIT - KS-Forwarder (" & _cINstID & ")")
            Catch ex As Exception
            End Try
        End Sub

        ' *******************************************************************************************************
        ' ***** Entsorgen der Instanz
        ' *******************************************************************************************************
        ' === for detecting redundant calls ===
        Private _disposedValue As Boolean = False
        ''' <summary>
        ''' Set at the very start of Dispose, before the thread is asked to stop. DoWork, IsWorking,
        ''' Start and Stop treat it like the disposed flag.
        ''' </summary>
        Private _Disposing As Boolean = False

        ' === IDisposable ===
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' === Disposing ===
            _Disposing = True
            ' === Test auf erfolgten Abbau ===
            If Not Me._disposedValue Then
                ' === Protkollierung ===
                Dim LogNow As Date = Date.UtcNow
                ' === Assume disposed ===
                If disposing Then
                    ' === Free managed resources when explicitly called ===
                End If
                ' ***********************************************************************************************
                ' *** Unmanaged ressources - calling the destruction sub of the current thread
                ' ***********************************************************************************************
                ' === Das System gewaltsam anhalten (falls es noch nicht gestoppt wurde) ===
                If Not _MyThread Is Nothing Then
                    ' Same stop sequence as Stop, but with 1000 ms before and after the abort.
                    ' _Disposing already ends DoWork's loops, and _StopWork stays True afterwards.
                    Try
                        ' === Das System anhalten ===
                        _StopWork = True : Dim StoppStart = Date.UtcNow : Dim StoppTimeout As Boolean = False
                        Do
                            System.Threading.Thread.Sleep(10)
                            StoppTimeout = Date.UtcNow.Subtract(StoppStart).TotalMilliseconds > 1000
                        Loop Until (_MyThread Is Nothing Or StoppTimeout)
                        ' === Prüfung auf timeout - In diesem Fall den Thread gewaltsam versuchen zu beenden ===
                        If Not _MyThread Is Nothing Then
                            ' === 2ter Stoppversuch - danach von verlorenen Threads ausgehen ===
                            _Logger.AddEntryWarn("Can't stop thread after 1 second! Try to abort!", "KsHttpForwarder20.Dispose")
                            Try
                                _MyThread.Abort()
                                StoppStart = Date.UtcNow : StoppTimeout = False
                                Do
                                    System.Threading.Thread.Sleep(10)
                                    StoppTimeout = Date.UtcNow.Subtract(StoppStart).TotalMilliseconds > 1000
                                Loop Until (_MyThread Is Nothing Or StoppTimeout)

                                ' === Prüfung auf Timeout 2 ===
                                If _MyThread Is Nothing Then
                                    _Logger.AddEntryTrace("Connection stopped at second try!", "KsHttpForwarder20.Dispose")
                                Else
                                    _Logger.AddEntryWarn("Not able to stop connection at second try (abort!)!", "KsHttpForwarder20.Dispose")
                                End If
                            Catch exSt2 As Exception
                                ' === Fehler protkollieren jedoch keinen Usereingriff oder Exit Sub! ===
                                _Logger.AddEntryErr(exSt2, 0, "KsHttpForwarder20.Dispose.StopThread2", True)
                            End Try
                        Else
                            _Logger.AddEntryTrace("connection stopped!", "KsHttpForwarder20.Dispose")
                        End If
                    Catch exSt As Exception
                        ' === Fehler protkollieren jedoch keinen Usereingriff oder Exit Sub! ===
                        _Logger.AddEntryErr(exSt, 0, "KsHttpForwarder20.Dispose.StopThread", True)
                    End Try
                End If

                ' === Innere Connection dispose ===
                If Not _HttpConn Is Nothing Then
                    ' === Im Fehlerfalle den erzeugt verbrauchten Traffic protollieren ===
                    _HttpConn.Dispose()
                    ' Only the instance totals are updated here. The thread totals were closed
                    ' when the thread ended.
                    _StatBytsEmpf(0) += _HttpConn.DataTotalReceive
                    _StatBytsSndn(0) += _HttpConn.DataTotalSent
                End If

                ' === Finalize statistic ===
                _StatStop(0) = Date.UtcNow
                ' _StatStop(0) must be set first, because the summary block prints the instance
                ' duration from it. The summary is written before the transport log is disposed
                ' below.
                LogAddStartStop(False, False)

                ' === TransportLog disposen ===
                If Not _TrnspLog Is Nothing Then _TrnspLog.Dispose()

                ' === Abschliessende Tracemeldung ===
                _Logger.AddEntryTime(LogNow, Date.UtcNow, _
                    Me.GetType.Name, "KsHttpForwarder20.Dispose", True)
                ' === LoggerEngine dispose ===
                If Not _Logger.Logger Is Nothing And Not _LogEng Is Nothing AndAlso _LogEng.Equals(_Logger.Logger) Then
                    ' Only the own engine is disposed, and only while it is the active logger. A
                    ' caller's logger is left to its owner.
                    _LogEng.Dispose()
                End If
            End If
            ' Set even on repeated calls; the body above runs only once.
            Me._disposedValue = True
        End Sub

        ''' <summary>
        ''' Bereiningungscode
        ''' </summary>
        ''' <remarks>
        ''' Dieses Sub stellt Code zur Verfügung, der die Klasse bereinigt. 
        ''' Code, der dokumentiert wurde muss dem Bereinigungscode hinzugefügt werden
        ''' </remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' === Mich selbst am den absoluten Abräumer zur Verfügung stellen ===
            Dispose(True)
            ' === Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above. ===
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Ist die Instanz bereits bereinigt worden (nach dem Dispose)
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposedValue
            End Get
        End Property

    End Class

End Namespace
