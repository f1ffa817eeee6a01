Imports System.Collections.Generic
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20
Imports ObleZa.Net.Data.Dex3
Imports ObleZa.Net.FileSys
Imports ObleZa.Net.FileSys.Info
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Namespace Clients.DEX3

    ''' <summary>
    ''' Client-Klasse für das DEX-Protokoll Version 3 (DEX-3)
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class KsDex3Client
        Implements IDisposable

#Region "Grundsätzliche Definitionen und Klassen, Objekte zum DEX-3-Client"

        ''' <summary>
        ''' Definiert die minimale Zeit in Sekunden, in der auf eine Antwort des Servers
        ''' gewartet wird (Schreib- und Lesevorgang)
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cPrmMinSvrRespTime As Integer = 5

        ''' <summary>
        ''' Minimale Anzahl der Sekunden, in denen ein Ping-Timeout begintt.
        ''' Dient auch als Test, ob die Verbindung noch gültig ist
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cPrmMinPingRemain As Integer = 3

        ''' <summary>
        ''' Minimale Anzahl an Sekunden vor dem Timeout als begonne Intervall zwischen den Ping-Versuchen
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cPrmMinPingInterv As Integer = 2

        ''' <summary>
        ''' Unterverzeichnis im OS-Temp-Verzeichnis zur Aufnahme von temporären Dateien
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cTmpSubDirName As String = "KsDx3DataClt"

        ''' <summary>
        ''' Voreinstellung der Wartezeit für einen Prozeß
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cPrmWaitTimePreset As Integer = 2000

        ''' <summary>
        ''' Maximale Wartezeit beim Verarbeiten eines Prozesses
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cPrmWaitTimeMax As Integer = 120000

        ''' <summary>
        ''' Minimale Wartezeit beim Verarbeiten eines Prozesses
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cPrmWaitTimeMin As Integer = 100

#End Region

#Region "Klassenvariablen vom DEX-3-Client"

        ''' <summary>
        ''' Protokollierungs-Kette
        ''' </summary>
        ''' <remarks></remarks>
        Protected _Logger As KsCombinedLogWrapper

        ''' <summary>
        ''' TCP-Verbindung vom DEX-3-Client
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpConn As System.Net.Sockets.TcpClient

        ''' <summary>
        ''' Netzwerk-Datenstrom vom DEX-3-Client
        ''' </summary>
        ''' <remarks></remarks>
        Private _NwStream As System.Net.Sockets.NetworkStream

        ''' <summary>
        ''' SSL-Datenstrom vom DEX-3-Client
        ''' </summary>
        ''' <remarks></remarks>
        Private _SslStream As System.Net.Security.SslStream

        ''' <summary>
        ''' Gewählter Arbeits-Datenstrom
        ''' </summary>
        ''' <remarks></remarks>
        Private _WorkStream As IO.Stream

        ''' <summary>
        ''' Thread-Objekt für die Verarbeitung von Prozessen vom
        ''' DEX-3-Client
        ''' </summary>
        ''' <remarks></remarks>
        Private _MyThread As Threading.Thread

        ''' <summary>
        ''' Thread-Objekt vom DEX-3-Client
        ''' </summary>
        ''' <remarks></remarks>
        Private _MyEventThread As Threading.Thread

        ''' <summary>
        ''' Thread-Objekt vom DEX-3-Client zur Verarbeitung des Ping-Anforderungen
        ''' </summary>
        ''' <remarks></remarks>
        Private _PingThread As Threading.Thread

        ''' <summary>
        ''' Verbindungsabbau
        ''' </summary>
        ''' <remarks></remarks>
        Private _HandleConnection As Boolean

        ''' <summary>
        ''' Gibt die Kennung der Instanz zurück
        ''' </summary>
        ''' <remarks></remarks>
        Private _instanceID As String

        ''' <summary>
        ''' Verzeichnis für temporäre Ausgaben von Dateien, die der DEX-3-Client verwendet
        ''' </summary>
        ''' <remarks></remarks>
        Private _TmpPathSubDir As String


#Region "Variable für die TCP-Verarbeitung"

        ''' <summary>
        ''' Verbindungsdaten
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpCnnData As TCP.IKsTcpConnData

        ''' <summary>
        ''' Gibt mit TRUE an, ob die TCP-Verbindung gerade geschlossen wird
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpClosingConn As Boolean

        ''' <summary>
        ''' Datum des letzten Sendevorganges
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpLastSndActn As Date

        ''' <summary>
        ''' Datum des letzten Empfangsvorganges
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpLastRecActn As Date

        ''' <summary>
        ''' Datum der letzten Aktion
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpLastTransission As Date

        ''' <summary>
        ''' Fehlercode des letzten TCP-Verbindungsversuches
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpRetCode As Integer

        ''' <summary>
        ''' Fehlermeldung des letzten TCP-Verbindungsversuches
        ''' </summary>
        ''' <remarks></remarks>
        Private _TcpRetMsg As String

#End Region

#Region "Variable für die DEX-3-Verarbeitung"

        ''' <summary>
        ''' Klassenmethoden-Delegate zum Einstellen des Sende- oder Empfangsdatums der letzten Aktion
        ''' zur Ermittlung des Timeout des Lebenszustands einer Verbindung
        ''' </summary>
        ''' <remarks></remarks>
        Private _dlgtSetTrnsmDate As KsDx3SetDataTrnsmDate

        ''' <summary>
        ''' Delegate zur direkten Weiterleitung der Fortschritts-Ereignisse
        ''' </summary>
        ''' <remarks></remarks>
        Protected _dlgtDirectEventProgress As KsDexClientProgressEventHandler

        ''' <summary>
        ''' Information zum Fortschritt des DEX-3-Prozesses 
        ''' </summary>
        ''' <remarks></remarks>
        Protected _Dx3PrgrInfo As KsDx3ProgressEventArgs

        ''' <summary>
        ''' Delegate zur direkten Weiterleitung der Verbindungs-Ereignisse
        ''' </summary>
        ''' <remarks></remarks>
        Protected _dlgtDirectEventConn As KsTcpClientConnectEvent

        ''' <summary>
        ''' Information zum Verbindungsstatus des DEX-3-Prozesses 
        ''' </summary>
        ''' <remarks></remarks>
        Protected _Dx3ConnInfo As KsTcpConnectEventArgs

        ''' <summary>
        ''' Der aktuelle Status der Verarbeitung
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3WorkState As KsDex3ClientWorkStates

        ''' <summary>
        ''' Eindeutige ID eines Prozesses des DEX-3-Clients oder Servers
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3GuidConn As Guid

        ''' <summary>
        ''' Aktueller Prozeßhandler des DEX-3-Clients
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ProcHndl As KsDx3ProcessHandler

        ''' <summary>
        ''' Verbindungsdaten (Antwort auf ein Verbindungskommando)
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3DataConn As KsDx3PackConnectResp

        ''' <summary>
        ''' Datum und Zeit der TCP-Verbindung (UniversialTime)
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ConnStartUTC As Date

        ''' <summary>
        ''' Datum und Zeit des Verbindungsabbaus (UniversialTime)
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ConnEndUTC As Date

        ''' <summary>
        ''' Gibt mit TRUE an, daß der Server bereit ist (einerlei ob nach einem Connect oder Pinge)
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ServerIsReady As Boolean

        ''' <summary>
        ''' Zeit des Startes des Paket-Empfangsvorganges
        ''' (für Laufzeitermittlung)
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3PackRecStart As Date

        ''' <summary>
        ''' Zeit des Startes des Paket-Sendevorganges
        ''' (für Laufzeitermittlung)
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3PackSndStart As Date

        ''' <summary>
        ''' Initialisierung des Verbindungsstatus
        ''' </summary>
        ''' <remarks></remarks>
        Private _HasResult As Boolean

        ''' <summary>
        ''' True, sofern Ereignisse für den Client-Fortschritt ausgelöst werden dürfen
        ''' </summary>
        ''' <remarks></remarks>
        Private _FireEvents As Boolean

        ''' <summary>
        ''' Zeitraum in Sekunden bis zum nächsten Ping im Leerlauf
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3PingSecsRemain As Integer

        ''' <summary>
        ''' Interner Bearbeitungsastatus um Ping-Pakete zu unterdrücken, beispielsweise
        ''' während des Abbaus.
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3NoPing As Boolean

        ''' <summary>
        ''' Gibt mit TRUE an, daß momentan ein Ping-Vorgang ausgeführt wird.
        ''' Im Gegensatz zu _Dx3NoPing wird der Zustand währen des Ping nur aufgehoben,
        ''' sofern man auf ein Ping antwortet
        ''' (beispielsweise beim Empfang eines Paketes, das kein Data-Paket ist).
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3PingHandle As Boolean

        ''' <summary>
        ''' Objekt der Parameter-Informationen, die an den Thread zur Verarbeitung eines Prozesses
        ''' übergeben werden sollen
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ThreadParam As KsDex3ClientThreadParams

        ''' <summary>
        ''' Instanz des Prozeß-Delegates
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ThreadReadyDlgt As KsDex3ClientPrcReadyDelegate

        ''' <summary>
        ''' Der aktuelle Ablaufstatus der asynchronen Verarbeitung
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3AsyncState As Dx3AsyncState

        ''' <summary>
        ''' Gibt mit True an, daß die Verarbeitung des Prozeß-Threads aufgrund einer Abbruchanforderung
        ''' unterbrochen werden muß
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ProcAbort As Boolean

        ''' <summary>
        ''' Gibt mit True an, ob die weiteren Debug-Meldungen geworfen werden sollen
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3DebugLog As Boolean

        ''' <summary>
        ''' Rückgabe-Information der Basis-Funktionen
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3BasicResList As List(Of KsFsysInfoItemTarget)

        ''' <summary>
        ''' Auslöseintervall in Sekunden für ein Fortschritts-Ereignis
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ProgrEventInterv As Integer

        ''' <summary>
        ''' Datum des letzten Fortschritts-Ereignis
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ProgrLastEvent As Date

        ''' <summary>
        ''' Durchreich-Delegate der Client-Instanz für die Fortschritts-Ereignisse
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3ExternProgressDlgt As KsDx3EvtFwdDelegate

        ''' <summary>
        ''' Zielpfad des Prozeß-Threads für eine automatische Ausgabe von Prozeßdaten
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3OutpDir As DirectoryInfo

        ''' <summary>
        ''' Gibt bei TRUE an, ob eine extra Ereignis-Thread verwendet werden soll
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3EventThread As Boolean

        ''' <summary>
        ''' Gibt die maximale Wartezeit an, bis ein weiterer Prozeß unterbrochen werden soll
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3WaitTime As Integer

        ''' <summary>
        ''' Gibt bei TRUE an, daß ein kompletter Ping-Vorgang nicht möglich war
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3PingFail As Boolean

        ''' <summary>
        ''' Interner Zähler für die gesendeten Bytes
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3BytesSent As Long

        ''' <summary>
        ''' Interner Zähler für die empfangenen Bytes
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3BytesRecv As Long

        ''' <summary>
        ''' Datum der letzten Paket-Aktion
        ''' </summary>
        ''' <remarks></remarks>
        Private _Dx3LastAction As Date

#End Region

#End Region

#Region "Public Events (und Delegates)"

        ''' <summary>
        ''' Ereignis des Clients zum Schritt- oder Verbindungsfortschritt
        ''' </summary>
        ''' <remarks></remarks>
        Public Event Connection As KsTcpClientConnectEvent

        ''' <summary>
        ''' Ereignis des Clients zum Schritt- oder Verbindungsfortschritt
        ''' </summary>
        ''' <remarks></remarks>
        Public Event Progress As KsDexClientProgressEventHandler

#End Region

#Region "Properties für den DEX-3-Client"

        ''' <summary>
        ''' Gibt den aktuellen Arbeits-Status des Clients an
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Dex3State() As KsDex3ClientWorkStates
            Get
                Return Me._Dx3WorkState
            End Get
        End Property

        ''' <summary>
        ''' Gibt die aktuell verbleibende Ping-Zeit in Sekunden an
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3PingRemainTime() As Integer
            Get
                Return Me._Dx3PingSecsRemain
            End Get
            Set(ByVal value As Integer)
                ' Values below 3 s are raised to 3 s. For example, setting 1 stores 3.
                If value < cPrmMinPingRemain Then
                    value = cPrmMinPingRemain
                End If
                Me._Dx3PingSecsRemain = value
            End Set
        End Property

        ''' <summary>
        ''' Einstellung bzw. Rückgabe, ob weitere Debug-Meldungen als Protokoll erzeugt
        ''' werden sollen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3DebugLog() As Boolean
            Get
                Return Me._Dx3DebugLog
            End Get
            Set(ByVal value As Boolean)
                Me._Dx3DebugLog = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt das Intervall in Sekunden an, mit der ein Fortschritts-Ereignis statt
        ''' finden soll.
        ''' Bei 0 wird dieses Intervall ignoriert. Ereignisse finden dem entsprechend dann
        '''  bei jedem Fortschritt statt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3ProgressEventInterval() As Integer
            Get
                Return Me._Dx3ProgrEventInterv
            End Get
            Set(ByVal value As Integer)
                ' Negative intervals are stored as 0, which means an event on every progress step.
                If value < 0 Then value = 0
                Me._Dx3ProgrEventInterv = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt einen Zielpfad für eine geplante Ausgabe einer Prozeßdatei an
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3OutputDirectory() As DirectoryInfo
            Get
                Return Me._Dx3OutpDir
            End Get
            Set(ByVal value As DirectoryInfo)
                Me._Dx3OutpDir = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt einen Delegate an, zudem die internen Ereignisse der Prozeß-Thread weiter-
        ''' gereicht werden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3ProgressDelegate() As KsDx3EvtFwdDelegate
            Get
                Return Me._Dx3ExternProgressDlgt
            End Get
            Set(ByVal value As KsDx3EvtFwdDelegate)
                Me._Dx3ExternProgressDlgt = value
            End Set
        End Property

        ''' <summary>
        ''' Delegate zur direkten Ereignisbehandlung der Server-Fortschritte.
        ''' Die Parameter: Client-Instanz, Parameter zu den Fortschrittinformationen.
        ''' Bei gesetztem Delegate werden die Ereignisse nicht (auch nicht in einer speziellen
        ''' Ereignis-Thread) weitergeleitet.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3DirectEventConn() As KsTcpClientConnectEvent
            Get
                Return Me._dlgtDirectEventConn
            End Get
            Set(ByVal value As KsTcpClientConnectEvent)
                Me._dlgtDirectEventConn = value
            End Set
        End Property

        ''' <summary>
        ''' Delegate zur direkten Ereignisbehandlung der Server-Fortschritte.
        ''' Die Parameter: Client-Instanz, Parameter zu den Fortschrittinformationen.
        ''' Bei gesetztem Delegate werden die Ereignisse nicht (auch nicht in einer speziellen
        ''' Ereignis-Thread) weitergeleitet.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3DirectEventProgress() As KsDexClientProgressEventHandler
            Get
                Return Me._dlgtDirectEventProgress
            End Get
            Set(ByVal value As KsDexClientProgressEventHandler)
                Me._dlgtDirectEventProgress = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt bei TRUE an, daß ein weitere Ereigniss-Thread zur Verarbeitung des
        ''' Ereignishandlers eingesetzt werden soll
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3ExtraEventThread() As Boolean
            Get
                Return Me._Dx3EventThread
            End Get
            Set(ByVal value As Boolean)
                Me._Dx3EventThread = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt die maximale Wartezeit an, bis ein Prozeß extern aufgerufen werden kann.
        ''' Siehe SendProcessHandler
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dex3MaxDutyWaitTime() As Integer
            Get
                Return Me._Dx3WaitTime
            End Get
            Set(ByVal value As Integer)
                ' Values of 0 or below become 0, which means no waiting. Values from 1 to 100
                ' become 100, and values above 120000 become 120000. For example, 50 becomes 100
                ' and 200000 becomes 120000.
                Select Case value
                    Case Is < 1 : value = 0
                    Case 1 To cPrmWaitTimeMin : value = cPrmWaitTimeMin
                    Case Is > cPrmWaitTimeMax : value = cPrmWaitTimeMax
                End Select
                Me._Dx3WaitTime = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt bei TRUE an, ob der Server validiert wird und empfangs- und sendebereit ist
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Dex3ServerIsReady() As Boolean
            Get
                Return Me._Dx3ServerIsReady
            End Get
        End Property

        ''' <summary>
        ''' Gibt bei TRUE an, daß ein kompletter Ping-Vorgang nicht möglich war
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Dex3PingFailed() As Boolean
            Get
                Return Me._Dx3PingFail
            End Get
        End Property

        ''' <summary>
        ''' Interner Zähler für die gesendeten Bytes
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Dex3BytesSent() As Long
            Get
                Return Me._Dx3BytesSent
            End Get
        End Property

        Public ReadOnly Property Dex3BytesRecv() As Long
            Get
                Return Me._Dx3BytesRecv
            End Get
        End Property

#End Region

#Region "Properties für die TCP/IP-Verarbeitung"

        ''' <summary>
        ''' Verbindungsdaten
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ConnData() As TCP.IKsTcpConnData
            Get
                Return Me._TcpCnnData
            End Get
            Set(ByVal value As TCP.IKsTcpConnData)
                Me._TcpCnnData = value
            End Set
        End Property

#End Region

#Region "Properties für die Protokollierung der Klasse"

        ''' <summary>
        ''' Gibt die Protokollierungskette an
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Logger() As KsCombinedLogWrapper
            Get
                Return Me._Logger
            End Get
            Set(ByVal value As KsCombinedLogWrapper)
                ' Assigning Nothing installs a new empty wrapper, so _Logger is never left empty
                ' through this setter.
                If value IsNot Nothing Then
                    Me._Logger = value
                Else
                    Me._Logger = New KsCombinedLogWrapper
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gibt das externe Protokollierungsobjekt als KsServerLoggingBase zurück oder legt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LogEngServer() As Logging.Server.KsSvrLoggerBase
            Get
                Return Me._Logger.LogServer
            End Get
            Set(ByVal value As ObleZa.Common20.Logging.Server.KsSvrLoggerBase)
                Me._Logger.LogServer = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt das externe Protokollierungsobjekt als KsServerLoggingBase zurück oder legt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LogEngStandard() As Logging.KsStandardLogger
            Get
                Return Me._Logger.LogStandard
            End Get
            Set(ByVal value As ObleZa.Common20.Logging.KsStandardLogger)
                Me._Logger.LogStandard = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt bei TRUE an, daß Ereignisse zur Rückgabe von Fortschritten ausgelöst werden dürfen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FireEvents() As Boolean
            Get
                Return Me._FireEvents
            End Get
            Set(ByVal value As Boolean)
                Me._FireEvents = value
            End Set
        End Property

#End Region

#Region "Private Klassenmethoden zum makeln des Prozesses"

        ''' <summary>
        ''' Führt grundsätzliche Initialisierungen durch. Kann im Falle einer Übergabe einer
        ''' Klasse KsFiBasedInfoItem aufgerufen werden und somit auf die weiteren Eigenschaften
        ''' des Objektes zurückgreifen
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub BaseInits()

            ' The temp subfolder is unique per instance, so that concurrent clients never share
            ' files. Dispose removes it recursively.
            Me._TmpPathSubDir = cTmpSubDirName & IO.Path.DirectorySeparatorChar & Me._instanceID

        End Sub

        ''' <summary>
        ''' Löst ein Verbindungsstatus-Ereignis aus, sofern dies zugelassen ist ("FireEvents" und noch nicht Disposing)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub HandleConnectEvent()

            Me.HandleConnectEvent(Me._Dx3ServerIsReady)

        End Sub

        ''' <summary>
        ''' Handhabt ein Verbindungsstatus-Ereignis (KsTcp20-Klasse)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub HandleConnectEvent(ByVal SvrIsReady As Boolean)

            Me.HandleConnectEvent(SvrIsReady, False)

        End Sub

        ''' <summary>
        ''' Handhabt ein Verbindungsstatus-Ereignis (KsTcp20-Klasse)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub HandleConnectEvent(ByVal SvrIsReady As Boolean, ByRef Abort As Boolean)

            Try
                If Me._FireEvents And Not Me.DoDisposing Then
                    ' Sinnvolles Auslösen eines Ereignisses möglich!
                    If Me._Dx3ConnInfo Is Nothing Then
                        ' The first event creates the shared args object. Later events update that
                        ' same instance under a lock, so the event thread always reads one
                        ' consistent snapshot.
                        Me._Dx3ConnInfo = New KsTcpConnectEventArgs(Me.TcpIsConnected, _
                                                       SvrIsReady, Me._Dx3ConnStartUTC, _
                                                       Me._Dx3ConnEndUTC)
                    Else
                        ' Lock - Bereich
                        SyncLock Me._Dx3ConnInfo
                            Me._Dx3ConnInfo.CloneFromInstance(Me.TcpIsConnected, _
                                                         SvrIsReady, Me._Dx3ConnStartUTC, _
                                                         Me._Dx3ConnEndUTC)
                            ' Den Abbruchstatus prüfen
                            Abort = Me._Dx3ConnInfo.Abort
                        End SyncLock
                    End If

                    If Abort Then
                        ' Abbruch ist ersichtlich. Dem Logging melden ...
                        Me._Logger.AddTrace("Externe Abbruchanforderung per Ereignis übergeben", KsStdHelper.GetSourceName(Me._instanceID))
                    End If

                End If
            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
            End Try

        End Sub

        ''' <summary>
        ''' Handhabt ein Fortschritts-Ereignis des Prozeßverarbeiters
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub HandleProgressEvent(ByRef E As KsDx3ProgressEventArgs)

            Try
                If Me._FireEvents And Not Me.DoDisposing Then
                    ' Progress is throttled to one event per Dex3ProgressEventInterval seconds. An
                    ' interval of 0 lets every step through. The final step (Value >= ValueMax) is
                    ' always passed, so listeners see completion.
                    If Date.UtcNow.Subtract(Me._Dx3ProgrLastEvent).TotalSeconds >= Me._Dx3ProgrEventInterv Or _
                        E.Value >= E.ValueMax Then
                        ' Sinnvolles Auslösen eines Ereignisses möglich!
                        If Me._Dx3PrgrInfo Is Nothing Then
                            Me._Dx3PrgrInfo = New KsDx3ProgressEventArgs(E.ValueMin, E.Value, E.ValueMax, E.Text, _
                                               E.Index)
                        Else
                            ' Lock - Bereich
                            SyncLock Me._Dx3PrgrInfo
                                Me._Dx3PrgrInfo.CloneFromInstance(E)
                                ' Den Abbruchstatus prüfen
                                E.Abort = Me._Dx3ConnInfo.Abort
                            End SyncLock
                        End If

                        Me._Dx3ProgrLastEvent = Date.UtcNow
                    End If

                End If
                ' Dispose's process abort is merged in even when no event was fired. This way the
                ' process stops even with events switched off.
                E.Abort = E.Abort Or Me._Dx3ProcAbort
            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
            End Try

        End Sub

        ''' <summary>
        ''' Gibt die Remote-Gegenstelle der aktuellen TCP-Verbindung zum Client als IP-Endpunkt zurück
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetRemoteEndpoint() As String

            Try
                If Me._TcpConn Is Nothing OrElse Not Me._TcpConn.Connected Then
                    Return "./. -- keine Verbindung"
                End If

                Return Me._TcpConn.Client.RemoteEndPoint.ToString

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return "FEHLER"
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Aufbau einer Datenverbindung
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Dx3Connect() As Boolean

            Try
                ' Standard-Rückgabe ...
                Dx3Connect = True

                If Me.DoDisposing Then
                    ' Keine (neue) Verbindung Aufbauen, da der Objekt-Turnus abläuft ...
                    Me._Logger.AddTrace("Verbindungsneuaufbau nicht zulässig, Instanz wird abgeräumt!", _
                                        KsStdHelper.GetSourceName)
                    Return False
                End If

                ' A new connect is refused while a valid link exists. This keeps a running process
                ' from losing its stream.
                If Me.TcpIsConnected Then
                    ' Es besteht noch eine TCP-Verbindung
                    Me._Logger.AddTrace("Can not establish a new connect," & vbCrLf & _
                                        "Client is already connected.", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                ' Any leftover socket or streams from a dropped link are cleared before a new
                ' socket is created.
                Me.TcpDisconnect()

                If Me.TcpConnect Then
                    ' TCP-Verbindung wurde aufgebaut

                    ' Prüfen, ob ein Verbindungsaufbau mit einem Datenpaket OK ist
                    Me.HandleConnectEvent(False)

                    If Me.SendConnect() Then
                        ' Verbindung wurde aufgebaut!
                        Me.HandleConnectEvent(True)
                        Me._Dx3PingFail = False
                        ' Nur bei Erfolg den Ping starten
                        Me.StartPing()
                    Else
                        ' Senden des Verbindungsaufbaus fehlgeschlagen
                        Return False
                    End If
                Else
                    ' IP-Verbindung konnte nicht aufgebaut werden
                    Me._Logger.AddSysMsg("Create a TCP-connection failed!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Abbau einer Datenverbindung
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Dx3Disconnect() As Boolean

            Try
                Dx3Disconnect = True

                ' TcpDisconnect is only called here when the close handshake succeeds. The result
                ' stays True when the handshake fails, and only an exception gives False.
                If Me.SendClose(False) Then
                    Me.TcpDisconnect()
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Me._Dx3WorkState = KsDex3ClientWorkStates.Unspecified
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Prüft die Verbindung durch ein Ereignis einen Leerlauf-Test. Eine _Busy-Rückgabe wird
        ''' hier auch als NICHT verbunden interpretiert.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Dx3CheckConnection() As Boolean

            Try
                Dx3CheckConnection = True

                If Not Me.TcpIsConnected() Then
                    Return False
                End If

                ' A failed auto-ping or a server not marked ready counts as not connected, even if
                ' the socket is still open.
                If Me._Dx3PingFail Or Not Me._Dx3ServerIsReady Then
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                ' Every check raises a connection event, so listeners are brought up to date
                ' whatever the result.
                Me.HandleConnectEvent()
            End Try

        End Function

        ''' <summary>
        ''' Aktiviert die "AUTO-PING"-Funktion auf diesem Client
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StartPing()

            Try
                ' The new thread is created whether or not an earlier ping thread is still
                ' registered. The earlier case is only logged.
                If Me._PingThread IsNot Nothing Then
                    ' Ist bereits ein Ping aktiv?
                    Me._Logger.AddTrace("Auto-Ping läuft bereits!", KsStdHelper.GetSourceName(Me._instanceID))
                End If

                Me._PingThread = New Threading.Thread(New Threading.ThreadStart(AddressOf Me.DoPingWork))
                Me._PingThread.Name = "AutoPing"
                Me._PingThread.IsBackground = True
                Me._PingThread.Start()

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
            End Try

        End Sub

        ''' <summary>
        ''' Schreibt einen Fehlerbericht zu dem übergenen Fehlerpaket in das Trace-Log
        ''' </summary>
        ''' <param name="Pack">Dex-3-Fehlerpaket</param>
        ''' <param name="ExtSource">Zusatzinformation zur Spezifikation der Fehlerquelle</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Private Function LogDex3Error(ByVal Pack As KsDx3PackError, _
                                      ByVal ExtSource As String) As Boolean

            Return Me.LogDex3Error(Pack, ExtSource, False)

        End Function

        ''' <summary>
        ''' Schreibt einen Fehlerbericht zu dem übergenen Fehlerpaket in das Trace-Log
        ''' </summary>
        ''' <param name="Pack">Dex-3-Fehlerpaket</param>
        ''' <param name="ExtSource">Zusatzinformation zur Spezifikation der Fehlerquelle</param>
        ''' <param name="CloseCnn">Rückgabe, ob die Verbindung auf Grund des Fehlers abgebaut wird</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Private Function LogDex3Error(ByVal Pack As KsDx3PackError, _
                                      ByVal ExtSource As String, ByRef CloseCnn As Boolean) As Boolean
            Dim Txt As String
            Dim SourcePack As String
            Dim iCount As Integer
            Dim strRd As IO.StringReader
            Dim strLn As String

            Try
                LogDex3Error = True
                If Pack Is Nothing Then
                    Return False
                End If
                SourcePack = "Server"
                If Pack.PackageType = KsDx3PackageTypes.ErrorClt Then
                    SourcePack = "Client"
                End If
                Txt = "Die Gegenstelle (" & SourcePack & ") lieferte einen DEX-3-Fehler zurück" & vbCrLf
                Select Case Pack.ErrorNumber
                    ' These error numbers mean the remote side ends the connection. The caller is
                    ' told through CloseCnn.
                    Case 515, 600 To 649
                        Txt &= "Die Verbindung wird durch die Gegenstelle abgebaut!"
                        CloseCnn = True
                End Select
                Txt &= _
                    "    Gegenstelle ........: " & Me.TcpRemEndPoint & " (" & Me._TcpCnnData.Host & ")" & vbCrLf & _
                    "    Lokaler Endpunkt ...: " & Me.TcpLocEndPoint & " (" & My.Computer.Name & ")" & vbCrLf & vbCrLf
                Txt &= _
                    "    Fehlernummer .......: " & Pack.ErrorNumber.ToString & vbCrLf

                ' The first message line follows the label. Each further line is indented by 26
                ' spaces, the width of "    Fehlermeldung ......: ", so that continuation lines
                ' line up under the text.
                iCount = 0
                strRd = New IO.StringReader(Pack.ErrorMsg)
                strLn = Nothing
                Do
                    strLn = strRd.ReadLine
                    If strLn IsNot Nothing Then
                        iCount += 1
                        If iCount = 1 Then
                            Txt &= _
                                "    Fehlermeldung ......: " & strLn & vbCrLf
                        Else
                            Txt &= _
                                "".PadLeft(26) & strLn & vbCrLf
                        End If
                    End If
                Loop While strLn IsNot Nothing

                Me._Logger.AddTrnspMsg(Txt, Me.TcpRemEndPoint, ExtSource)
            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Schreibt einen Fehlerbericht zu dem übergenen Fehlerpaket in das Trace-Log
        ''' </summary>
        ''' <param name="Pack">Dex-3-Fehlerpaket</param>
        ''' <param name="GegenSt">Aufbereiteter Text der Gegenstelle (Bei NULL oder leer wird die Gegenstelle
        ''' unspezifiziert)</param>
        ''' <param name="ErrorMsg">Aufbereiteter Text zum Fehler. Bei NULL oder leer wird der Fehler anhand
        ''' der übergenen Fehlernummer ermittelt</param>
        ''' <param name="ExtSource">Zusatzinformation zur Spezifikation der Fehlerquelle</param>
        ''' <param name="ErrNr"></param>
        ''' <param name="CloseCnn">Rückgabe, ob die Verbindung auf Grund des Fehlers abgebaut wird</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Private Function LogDex3Error(ByVal ErrNr As Integer, ByVal ErrorMsg As String, _
                                      ByVal Pack As KsDx3PackageBase, ByVal GegenSt As String, _
                                      ByVal ExtSource As String, ByRef CloseCnn As Boolean) As Boolean
            Dim Txt As String
            Dim iCount As Integer
            Dim strRd As IO.StringReader
            Dim strLn As String

            Try
                LogDex3Error = True

                ' Text aufräumen und vorbesetzen
                ErrorMsg = (String.Empty & ErrorMsg).Trim
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim
                ' is called. The same is done for ErrorMsg on the line above.
                GegenSt = (String.Empty & GegenSt).Trim
                If String.IsNullOrEmpty(GegenSt) Then
                    GegenSt = "keine Angabe"
                End If
                If String.IsNullOrEmpty(ErrorMsg) Then
                    ' An empty message is replaced by the standard text for the error number.
                    ErrorMsg = My.ModMyErw.GetDex3ErrMsg(ErrNr)
                End If

                Txt = "Die Gegenstelle (" & GegenSt & ") lieferte einen DEX-3-Fehler zurück" & vbCrLf
                Select Case ErrNr
                    Case 515, 600 To 649
                        Txt &= "Die Verbindung wird auf Grund des übergebenen Fehles abgebaut!"
                        CloseCnn = True
                End Select
                Txt &= _
                    "    Gegenstelle ........: " & Me.TcpRemEndPoint & " (" & Me._TcpCnnData.Host & ")" & vbCrLf & _
                    "    Lokaler Endpunkt ...: " & Me.TcpLocEndPoint & " (" & My.Computer.Name & ")" & vbCrLf & vbCrLf

                ' Das Paket ist das Fehlerpaket
                If Pack IsNot Nothing Then
                    Txt &= _
                       vbCrLf & _
                       "    Prozeß-ID ..........: " & Pack.ProcessIdent.ToString & vbCrLf & _
                       "    Pakettyp ...........: " & Pack.PackageType.ToString & vbCrLf & _
                       "    Paket-Datentyp......: " & Pack.DataPlType & vbCrLf & _
                       "    Paketgröße .........: " & Pack.TotalPackageSize.ToString("#,##0") & " Byte" & vbCrLf & _
                       "    Anz. Nutzdaten .....: " & Pack.PayloadLength.ToString("#,##0") & " Byte" & vbCrLf & _
                       "    Prozeßzähler .......: " & Pack.ProcessCounter.ToString("#,##0") & vbCrLf & vbCrLf

                End If

                Txt &= _
                    "    Fehlernummer .......: " & ErrNr.ToString & vbCrLf
                iCount = 0
                strRd = New IO.StringReader(ErrorMsg)
                strLn = Nothing
                Do
                    strLn = strRd.ReadLine
                    If strLn IsNot Nothing Then
                        iCount += 1
                        If iCount = 1 Then
                            Txt &= _
                                "    Fehlermeldung ......: " & strLn & vbCrLf
                        Else
                            Txt &= _
                                "".PadLeft(26) & strLn & vbCrLf
                        End If
                    End If
                Loop While strLn IsNot Nothing

                Me._Logger.AddTrnspMsg(Txt, Me.TcpRemEndPoint, ExtSource)
            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Schreibt einen Bericht zum Schließen der Verbindung in das Trace-Log
        ''' </summary>
        ''' <param name="Pack">Dex-3-Paket zum Verbindungsende</param>
        ''' <param name="ExtSource">Zusatzinformation zur Spezifikation der Quelle</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Private Function LogDex3Close(ByVal Pack As KsDx3PackageBase, _
                                      ByVal ExtSource As String) As Boolean
            Dim Txt As String
            Dim Gegenst As String

            Try
                LogDex3Close = True
                If Pack Is Nothing Then
                    Return False
                End If
                Gegenst = "Client"
                If Pack.PackageType = KsDx3PackageTypes.CloseSvr Then
                    Gegenst = "Server"
                End If
                Txt = "Verbindung soll geschlossen werden" & vbCrLf

                ' For any other package type only the header line is logged.
                Select Case Pack.PackageType
                    Case KsDx3PackageTypes.CloseConn
                        Txt &= _
                            "    Verbindungsende durch Server " & Me.TcpRemEndPoint & " (" & Me._TcpCnnData.Host & ")" & vbCrLf & _
                            "    Client .............: " & Me.TcpLocEndPoint & " (" & My.Computer.Name & ")" & vbCrLf & _
                            "    Prozeß-ID ..........: " & Pack.ProcessIdent.ToString & vbCrLf & _
                            "    Paketzähler ........: " & Pack.ProcessCounter.ToString & vbCrLf

                    Case KsDx3PackageTypes.AbortSvr
                        Txt &= _
                            "    VerbindungsABBRUCH durch Server " & Me.TcpRemEndPoint & " (" & Me._TcpCnnData.Host & ")" & vbCrLf & _
                            "    Client .............: " & Me.TcpLocEndPoint & " (" & My.Computer.Name & ")" & vbCrLf & _
                            "    Prozeß-ID ..........: " & Pack.ProcessIdent.ToString & vbCrLf & _
                            "    Paketzähler ........: " & Pack.ProcessCounter.ToString & vbCrLf

                    Case KsDx3PackageTypes.CloseSvr
                        Txt &= _
                            "    Endeanforderung durch Client (lokal) " & Me.TcpLocEndPoint & " (" & My.Computer.Name & ")" & vbCrLf & _
                            "    Gegenstelle ........: " & Me.TcpRemEndPoint & " (" & Me._TcpCnnData.Host & ")" & vbCrLf & _
                            "    Prozeß-ID ..........: " & Pack.ProcessIdent.ToString & vbCrLf & _
                            "    Paketzähler ........: " & Pack.ProcessCounter.ToString & vbCrLf

                End Select

                Me._Logger.AddTrnspMsg(Txt, "", ExtSource)

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

#Region "Privates niedriges Kommunikations-Verhalten"

        ''' <summary>
        ''' Klassenmethode zum Senden eines Paketes
        ''' </summary>
        ''' <param name="Package"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
        Private Function SendPackage(ByVal Package As KsDx3PackageBase) As Boolean

            Return Me.SendPackage(Package, False)

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden eines Paketes
        ''' </summary>
        ''' <param name="Package"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendPackage(ByVal Package As KsDx3PackageBase, ByRef Abort As Boolean) As Boolean
            Dim PackError As KsDx3FormatException
            Dim DataPack As KsDx3PackageBase
            Dim mState As PackReceiveState
            Dim CloseCnn As Boolean
            Dim ServConfirm As Boolean

            Try
                If Not Me.TcpIsConnected Then
                    ' Kein Verbindung mehr verfügbar
                    Me._Logger.AddSysMsg("Keine gültige TCP-Verbindung!", KsStdHelper.GetSourceName(Me._instanceID))

                    Me.HandleConnectEvent(False, True)
                    Return False
                End If

                ' Prüfen, ob der Empfang vom Server bestätigt werden muß
                ServConfirm = Me._Dx3DataConn IsNot Nothing AndAlso Me._Dx3DataConn.ConfirmServerOutput
                ' The server asks for client confirmations only if its connect response has
                ' ConfirmServerOutput set. Otherwise a confirm package is not written, and the
                ' call counts as successful.
                If Package.PackageType = KsDx3PackageTypes.ConfirmClt And Not ServConfirm Then
                    ' Es wird keine Empfangsbestätigung (Paket) erwartet
                    Return True
                End If

                With Package
                    .CtrlTrnsmDateDelegate = Me._dlgtSetTrnsmDate
                    Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3PackageSend
                    ' Info über die gesendeten Bytes
                    Me._Dx3BytesSent += .DataTotLen
                    ' The transmit-date delegate set above is called by the package during the
                    ' write. It keeps _TcpLastTransission current for the idle timeout and the
                    ' ping timer.
                    Select Case .ToTransmStream(Me._WorkStream)
                        Case KsDx3DataHandleResults.EndTrnspOK, KsDx3DataHandleResults.HasFullPackage
                            ' Übertragung erfolgreich beendet
                            Select Case Package.PackageType
                                ' Confirm and error packages from the client are never answered by
                                ' the server, so no reply is awaited for them.
                                Case KsDx3PackageTypes.ConfirmClt, KsDx3PackageTypes.ErrorClt
                                    ' Empfangsbestätigung oder Fehlerpaket
                                    Me._Dx3LastAction = Date.UtcNow
                                    Return True

                            End Select

                            Select Case Package.PackageType
                                Case KsDx3PackageTypes.ProcReadyClt, KsDx3PackageTypes.ProgressClt, _
                                    KsDx3PackageTypes.RequestClt, KsDx3PackageTypes.ResponseClt
                                    ' Diverse Client-Anfragen. Warten auf die Anwort des Servers
                                    Me._Dx3LastAction = Date.UtcNow

                                    ' The server answers each request, progress, response or ready
                                    ' package with a package of its own only when
                                    ' ServerConfirmsInput is set. That answer has to be read here,
                                    ' before the next package is sent.
                                    If Me._Dx3DataConn IsNot Nothing AndAlso Me._Dx3DataConn.ServerConfirmsInput Then
                                        ' Der Empfang wird durch den Server bestätigt.
                                        ' Empfang erfolgt prüfen
                                        DataPack = Nothing
                                        PackError = Nothing
                                        mState = Me.RecvPackage(DataPack, PackError)
                                        Select Case mState
                                            Case PackReceiveState.Complete
                                                ' Ok. Paket ist vorhanden. Bearbeiten
                                                Select Case DataPack.PackageType
                                                    ' An abort package from the server is passed on
                                                    ' through the ByRef Abort flag. The connection
                                                    ' itself stays open.
                                                    Case KsDx3PackageTypes.AbortSvr
                                                        ' Verarbeitung wird durch den Server abgebrochen
                                                        Abort = True
                                                        Me._Logger.AddTrnspMsg("Server bricht die Verarbeitung ab" & vbCrLf & _
                                                                               "    Rückgabe ...........: Abbruchpaket", KsStdHelper.GetSourceName)
                                                        Return False

                                                    Case KsDx3PackageTypes.CloseSvr
                                                        ' Server bricht die Verbindung ab
                                                        Me.LogDex3Close(DataPack, KsStdHelper.GetSourceName(Me._instanceID))
                                                        Me.TcpDisconnect()
                                                        Return False

                                                    Case KsDx3PackageTypes.ConfirmSvr
                                                        ' Paket wird mit Rückmeldung empfangen
                                                        Return True

                                                    ' Error numbers that mean the server closes the link
                                                    ' set CloseCnn. In that case the local side is
                                                    ' disconnected too.
                                                    Case KsDx3PackageTypes.ErrorSvr
                                                        ' Ein Fehlerpaket wurde empfangen
                                                        CloseCnn = False
                                                        Me.LogDex3Error(New KsDx3PackError(DataPack), KsStdHelper.GetSourceName(Me._instanceID), CloseCnn)
                                                        If CloseCnn Then
                                                            Me.TcpDisconnect()
                                                        End If
                                                        Return False

                                                End Select

                                            Case PackReceiveState.Aborted
                                                ' Der Empfang wurde abgebrochen
                                                Abort = True
                                                Return False

                                            Case Else
                                                ' Es gab einen Fehler beim Empfang
                                                Me._Dx3LastAction = Date.UtcNow
                                                Me._Logger.AddTrnspMsg("Fehler beim Empfang einer Paketanwort!" & vbCrLf & _
                                                                        "    Funktionsmeldung ...: " & mState.ToString & vbCrLf & _
                                                                        "    Formatfehler .......: " & _
                                                                        KsStdHelper.BoolToString(PackError IsNot Nothing, "Ja", "Nein") & vbCrLf & _
                                                                        "    Paketfehler ........: " & _
                                                                        KsStdHelper.BoolToString(Package.HasLastException, "Ja", "Nein"), _
                                                                        KsStdHelper.GetSourceName(Me._instanceID))
                                                Return False
                                        End Select
                                    End If
                            End Select

                            ' Kein Fehler bekannt
                            Return True

                        Case KsDx3DataHandleResults.EndTrnspFmtLenErr, KsDx3DataHandleResults.EndTrnspFrmtErr
                            ' Interner Fehler oder Formatfehler
                            If Package.HasLastException Then
                                Me._Logger.AddError(Package.LastException, KsStdHelper.GetSourceName(Me._instanceID))
                            Else
                                Me._Logger.AddError("DEX3-Formatfehler oder allg. Verarbeitungsfehler (Paket)", _
                                                    KsStdHelper.GetSourceName(Me._instanceID))
                            End If
                            Me._Dx3LastAction = Date.UtcNow

                            Return False

                        Case KsDx3DataHandleResults.EndTrnspError
                            ' TCP-Fehler
                            If Package.HasLastException Then
                                Me._Logger.AddError(Package.LastException, KsStdHelper.GetSourceName(Me._instanceID))
                            Else
                                Me._Logger.AddError("DEX3-TCP-SOCKETFEHLER (Paket)", KsStdHelper.GetSourceName(Me._instanceID))
                            End If

                            Return False

                        Case KsDx3DataHandleResults.Aborted
                            ' Externe Abbruchanforderung. Muß an den Aufrufer übermittelt werden
                            Me._Logger.AddError("DEX3-Sendevorgang wurde extern abgebrochen", KsStdHelper.GetSourceName(Me._instanceID))
                            Abort = True
                            Me._Dx3LastAction = Date.UtcNow

                            Return False

                    End Select
                End With

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                ' After every send the state falls back to Dx3HandleProcess while a process
                ' handler is set, and to Dx3Connect otherwise. This is the state
                ' SendProcessHandler waits for.
                If Me._Dx3ProcHndl IsNot Nothing Then
                    Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3HandleProcess
                Else
                    Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3Connect
                End If
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum  Empfangen eines Paketes
        ''' </summary>
        ''' <param name="Package"></param>
        ''' <param name="FmtError"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function RecvPackage(ByRef Package As KsDx3PackageBase, ByRef FmtError As KsDx3FormatException) As PackReceiveState
            Dim readBytes As Integer
            Dim handleRes As KsDx3DataHandleResults
            Dim toSec As Integer
            Dim BeginTime As Date
            Dim DataRecv As Boolean

            Try
                RecvPackage = PackReceiveState.NoStateSet
                FmtError = Nothing

                If Me._Disposing OrElse Me.disposedValue Then
                    Return PackReceiveState.NotPossible
                End If

                ' The streams are opened on first use, so a receive right after TcpConnect also
                ' works if the stream setup was deferred.
                If Me._NwStream Is Nothing Then
                    If Not Me.TcpOpenStreams() Then
                        Return PackReceiveState.RecvError
                    End If
                End If

                Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3PackageRecv

                If Package Is Nothing Then
                    Package = New KsDx3PackageBase
                End If

                With Package
                    .CtrlTrnsmDateDelegate = Me._dlgtSetTrnsmDate
                    handleRes = KsDx3DataHandleResults.OK
                    readBytes = 0
                    BeginTime = Date.UtcNow
                    DataRecv = False
                    toSec = 5

                    If Me._Dx3DataConn IsNot Nothing Then
                        toSec = Me._Dx3DataConn.TimeOutServerResponse

                        ' The idle wait for the first byte is at least 5 s, even if the server
                        ' announces a shorter response time.
                        If toSec < 5 Then toSec = 5
                    End If

                    Do
                        ' bei anstehenden Daten ...
                        If Me.TcpDataAvailable Then
                            DataRecv = True

                            ' Auslesen bis keine oder nicht komplette Daten vorhanden sind
                            Do
                                handleRes = .FromTransmStream(Me._WorkStream, readBytes)
                                If readBytes > 0 Then
                                    Me._Dx3BytesRecv += readBytes
                                End If

                                Select Case handleRes
                                    Case KsDx3DataHandleResults.EndTrnspOK
                                        RecvPackage = PackReceiveState.Receiving
                                        If readBytes < 1 Then
                                            ' Puffer leer
                                            RecvPackage = PackReceiveState.NoData
                                        Else
                                            DataRecv = True
                                        End If

                                    Case KsDx3DataHandleResults.HasFullPackage
                                        DataRecv = True
                                        RecvPackage = PackReceiveState.Complete
                                        If Me._Dx3DebugLog Then
                                            Me._Logger.AddTrace("DEBUG: Pakettyp = " & Package.PackageType.ToString, _
                                                        KsStdHelper.GetSourceName(Me._instanceID))
                                        End If

                                    Case KsDx3DataHandleResults.EndTrnspFrmtErr
                                        ' Formatfehler beim Ermitteln der Paket-Länge
                                        RecvPackage = PackReceiveState.PackError
                                        If Package.HasLastException Then
                                            ' Format and transport errors are rethrown. The outer
                                            ' catch logs them and, because the state is already
                                            ' set, returns that state instead of RecvError.
                                            Throw Package.LastException
                                        End If

                                    Case KsDx3DataHandleResults.EndTrnspFmtLenErr
                                        ' Fehler der Daten für die Paket-Länge
                                        RecvPackage = PackReceiveState.RecvFrmtError
                                        If Package.HasLastException Then
                                            If TypeOf Package.LastException Is KsDx3FormatException Then
                                                ' A length-format error of the protocol's own type
                                                ' is handed back through FmtError rather than
                                                ' thrown. The caller can then tell a malformed
                                                ' length from a broken socket.
                                                FmtError = CType(Package.LastException, KsDx3FormatException)
                                            Else
                                                Throw Package.LastException
                                            End If
                                        End If

                                    Case KsDx3DataHandleResults.EndTrnspError
                                        ' Interner Fehler oder Formatfehler
                                        RecvPackage = PackReceiveState.RecvError
                                        If Package.HasLastException Then
                                            Throw Package.LastException
                                        End If

                                    Case KsDx3DataHandleResults.Aborted
                                        RecvPackage = PackReceiveState.Aborted

                                End Select

                                ' Bearbeiten der Daten erzwingt eine Unterbrechung
                            Loop Until handleRes <> KsDx3DataHandleResults.OK Or Me.DoDisposing

                        End If

                        System.Threading.Thread.Sleep(5)
                        ' The read ends on disposal, or when nothing arrived within toSec seconds.
                        ' It also ends once data has started and either TimeOutReceiveData
                        ' milliseconds have passed or the package handling returned a non-OK
                        ' result.
                        If Me.DoDisposing Or (Not DataRecv And Date.UtcNow.Subtract(BeginTime).TotalSeconds > toSec) Or _
                            (DataRecv And Date.UtcNow.Subtract(BeginTime).TotalMilliseconds > Me._TcpCnnData.TimeOutReceiveData) Or _
                            (DataRecv And handleRes <> KsDx3DataHandleResults.OK) Then
                            ' Abbruch des Leseverfahrens, weil ...
                            '     ... Disposing
                            '     ... Leerlauf und nochmalig die Zeit abgelaufen (Ermittlung der Lebenszeichen
                            '         der Verbindung)
                            '     ... Bearbeitung der Daten für eine Unterbrechung führte
                            '     ... Zeit für den Empfang nach (Timeout) ist noch
                            Exit Do
                        End If
                    Loop

                    ' NoStateSet here means no read produced a result. If the package already
                    ' holds partial data and the receive timeout is exceeded, this is an error. If
                    ' it holds no data at all, the caller gets NoData.
                    If RecvPackage = PackReceiveState.NoStateSet Then
                        If Package.CtrlHasData Then
                            ' Es wurden nicht alle Daten empfangen
                            If Not DataRecv And _
                                Date.UtcNow.Subtract(BeginTime).TotalMilliseconds > Me._TcpCnnData.TimeOutReceiveData Then
                                ' Zeitablauf oder Teilverlust der Daten (KEINE VERTEILTEN PAKETE BZA/BZE !!!)
                                Me._Logger.AddTrace("Zeitablauf!", KsStdHelper.GetSourceName(Me._instanceID))
                                Return PackReceiveState.RecvError
                            End If
                        Else
                            ' Es liegen keine Daten vor
                            Return PackReceiveState.NoData
                        End If
                    End If

                End With

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))

                If RecvPackage = PackReceiveState.NoStateSet Then
                    Return PackReceiveState.RecvError
                End If
            Finally
                ' A complete package leaves the state at Dx3Connect. Only unfinished reads fall
                ' back to Dx3HandleProcess while a process handler exists.
                If RecvPackage <> PackReceiveState.Complete Then
                    If Me._Dx3ProcHndl IsNot Nothing Then
                        Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3HandleProcess
                    Else
                        Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3Connect
                    End If
                Else
                    Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3Connect
                End If
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden der Verbindungsanforderung an den DEX-3-Server
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendConnect() As Boolean
            Dim RetPack As KsDx3PackageBase
            Dim SendPack As KsDx3PackageBase

            Try
                SendConnect = True

                SendPack = New KsDx3PackageBase
                With SendPack
                    .PackageType = KsDx3PackageTypes.Connect
                End With

                If Not Me.SendPackage(SendPack) Then
                    Return False
                End If

                RetPack = Nothing
                If Me.RecvPackage(RetPack, Nothing) = PackReceiveState.Complete Then
                    If RetPack.PackageType = KsDx3PackageTypes.ConnectResp Then
                        Me._Dx3DataConn = New KsDx3PackConnectResp(RetPack)
                        Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3Connect
                        Me._Dx3ServerIsReady = True
                        ' Telegramm war nunmal O-o-K, ... was ja daaammn kla geht ;-)
                    End If
                Else
                    ' Es liegen keine Daten vor
                    Me._Logger.AddTrnspMsg("Keine Antwort auf eine Verbindungsanforderung erhalten!", "DEX-3-Connect", _
                                           KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden der Informationsanforderung an den DEX-3-Server
        ''' </summary>
        ''' <returns></returns>
        ''' <param name="CloseCnn"></param>
        ''' <remarks></remarks>
        Private Function SendPing(ByRef CloseCnn As Boolean) As Boolean
            Dim RetPack As KsDx3PackageBase
            Dim SendPack As KsDx3PackageBase

            Try
                SendPing = True

                ' While this flag is set, SendProcessHandler treats the client as startable and
                ' the ping thread does not send a second ping. The Finally block always clears it.
                Me._Dx3PingHandle = True

                SendPack = New KsDx3PackageBase
                With SendPack
                    .PackageType = KsDx3PackageTypes.Ping
                    .ProcessIdent = Me._Dx3DataConn.ProcessIdent
                    ' Every ping uses the next process counter. The server's counter from the
                    ' PingResp then replaces the local one, so both sides continue from the same
                    ' number.
                    Me._Dx3DataConn.ProcessCounter += 1
                    .ProcessCounter = Me._Dx3DataConn.ProcessCounter
                End With
                If Not Me.SendPackage(SendPack) Then
                    Return False
                End If

                RetPack = Nothing
                If Me.RecvPackage(RetPack, Nothing) = PackReceiveState.Complete Then
                    ' Paket(e) angekommen
                    Select Case RetPack.PackageType
                        Case KsDx3PackageTypes.PingResp
                            Me._Dx3DataConn.ProcessCounter = RetPack.ProcessCounter
                            Me._Dx3ServerIsReady = True
                            CloseCnn = False

                        Case KsDx3PackageTypes.ErrorSvr
                            Me.LogDex3Error(New KsDx3PackError(RetPack), KsStdHelper.GetSourceName(Me._instanceID), CloseCnn)
                            Me._Dx3ServerIsReady = False
                            Return False

                        ' Any of the close types ends the ping loop through CloseCnn. The ping
                        ' thread then exits on its next check.
                        Case KsDx3PackageTypes.CloseSvr, KsDx3PackageTypes.CloseClt, KsDx3PackageTypes.CloseConn
                            Me.LogDex3Close(RetPack, KsStdHelper.GetSourceName(Me._instanceID))
                            Me._Dx3ServerIsReady = False
                            CloseCnn = True

                        Case Else
                            ' Kein spezielles Paket
                    End Select
                Else
                    ' Es liegen keine Daten vor
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                Me._Dx3PingHandle = False
                Me.HandleConnectEvent()
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden des Abbruches der Verbindung
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendClose(ByVal CloseDirect As Boolean) As Boolean
            Dim RetPack As KsDx3PackageBase
            Dim SendPack As KsDx3PackageBase

            Try
                SendClose = True

                ' Auto-ping is held off for the whole close handshake. Otherwise a ping package
                ' could land between the close request and the server's reply.
                Me._Dx3NoPing = True

                SendPack = New KsDx3PackageBase
                With SendPack
                    .PackageType = KsDx3PackageTypes.CloseConn
                    .ProcessIdent = Me._Dx3DataConn.ProcessIdent
                    Me._Dx3DataConn.ProcessCounter += 1
                    .ProcessCounter = Me._Dx3DataConn.ProcessCounter
                End With

                ' Closepaket an den Server senden
                If Not Me.SendPackage(SendPack) Then
                    Return False
                End If

                RetPack = Nothing
                If Me.RecvPackage(RetPack, Nothing) = PackReceiveState.Complete Then
                    Select Case RetPack.PackageType
                        ' On the server's close answer the connection event is raised before
                        ' TcpDisconnect, so that listeners still see the state as it was before
                        ' the drop.
                        Case KsDx3PackageTypes.CloseSvr
                            ' Antwort Colse vom Server
                            Me._Dx3DataConn.ProcessCounter = RetPack.ProcessCounter

                            Me._Dx3ServerIsReady = True
                            Me.HandleConnectEvent()
                            Me.TcpDisconnect()

                        Case KsDx3PackageTypes.ErrorSvr
                            Me.LogDex3Error(New KsDx3PackError(RetPack), KsStdHelper.GetSourceName(Me._instanceID), True)
                            Me._Dx3ServerIsReady = False
                            Return False

                        Case Else
                            ' Unerwartetes Datenpaket
                            Me._Logger.AddSysMsg("Unerwartetes Datenpaket." & vbCrLf & _
                                                 "    Pakettyp ...........: """ & RetPack.PackageType.ToString & """", KsStdHelper.GetSourceName(Me._instanceID))
                    End Select
                Else
                    ' Es liegen keine Daten vor
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                Me._Dx3NoPing = False
                Me.HandleConnectEvent()
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Absende des Bereitpaketes (Nur für Server in Betracht gezogen)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendProcReady() As Boolean

        End Function

        ''' <summary>
        ''' Klassenmethode zum Anmeldeversuch des Clients beim Server
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendSignIn(ByVal Company As String, ByVal Username As String, _
                                    ByVal Pwd As String) As Boolean

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden einer Bestätigung
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendConfirm(ByVal PackToConfirm As KsDx3PackageBase) As Boolean

            Try
                SendConfirm = True

                Me._Dx3NoPing = True

                Dim SendPack As KsDx3PackageBase = New KsDx3PackageBase
                With SendPack
                    .PackageType = KsDx3PackageTypes.ConfirmClt
                    .ProcessIdent = Me._Dx3DataConn.ProcessIdent
                    ' A confirmation reuses the current process counter instead of advancing it,
                    ' unlike ping, close and error packages.
                    .ProcessCounter = Me._Dx3DataConn.ProcessCounter
                End With

                If Me.SendPackage(SendPack) Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                Me._Dx3NoPing = False
                Me.HandleConnectEvent()
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden eines Fehlers
        ''' </summary>
        ''' <param name="ErrNbr"></param>
        ''' <param name="ErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendError(ByVal ErrNbr As Integer, ByVal ErrMsg As String) As Boolean

            Try
                SendError = True

                Me._Dx3NoPing = True

                Dim SendPack As New KsDx3PackError(False, ErrNbr, ErrMsg)
                With SendPack
                    .ProcessIdent = Me._Dx3DataConn.ProcessIdent
                    ' An error package advances the shared process counter like ping and close.
                    Me._Dx3DataConn.ProcessCounter += 1
                    .ProcessCounter = Me._Dx3DataConn.ProcessCounter
                End With

                If Me.SendPackage(SendPack) Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                Me._Dx3NoPing = False
                Me.HandleConnectEvent()
            End Try

        End Function

#End Region

#Region "Privates Prozeß-Kommunikation"

        ''' <summary>
        ''' Klassenmethode zum Senden eines kompletten Prozesses am Stück ohne parallele
        ''' Empfangsmöglichkeit
        ''' </summary>
        ''' <param name="PrcHdlr">Prozeßhandler zum Senden</param>
        ''' <param name="WaitMS">Maximale Wartezeit (in Millisekunden) für eine Freigabe
        ''' für den Prozess. Sofern Null (0) agegeben wird, wird max_duty_wait_time
        ''' verwendet. Ist dies leer oder 0, wird auf Warten verzichtet</param>
        ''' <param name="Abort">Setzt eine Abbruchanforderung. Führt dazu, daß der Sendevorgang
        ''' abgebrochen wird. Der Prozeßhandler liegt danach vollständig vor. Siehe TRUE-Rückgabe.</param>
        ''' <param name="ReadyDelegate">Delegate des Prozessersteller als Post-event
        ''' (wird nur aufgerufen, wenn WaitMS nicht sofort ausgeführt wird.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SendProcessHandler(ByVal PrcHdlr As KsDx3ProcessHandler, _
                                           ByVal WaitMS As Integer, ByRef Abort As Boolean, _
                                           ByVal ReadyDelegate As KsDex3ClientPrcReadyDelegate) _
                                           As Boolean
            Dim Msg As String
            Dim BeginTime As Date
            Dim Timeout As Boolean

            Try
                SendProcessHandler = True

                If Me.DoDisposing Then
                    ' Konstrukt gibt es nicht mehr
                    Me._Logger.AddSysMsg("Die Instanz wird (oder wurde) abgeräumt!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                If PrcHdlr Is Nothing Then
                    ' This exception is caught by the handler below, so a missing process handler
                    ' ends as a logged False and is not raised to the caller.
                    Throw New ArgumentException("Kein gültiger Prozeßverarbeiter übergegeben!", "PrcHdlr")
                End If

                ' "And" evaluates TcpIsConnected even when _Dx3DataConn is Nothing. That call
                ' clears client data whenever it finds the link down.
                Dim IsConn As Boolean = Me._Dx3DataConn IsNot Nothing And Me.TcpIsConnected

                ' With AutoReconn, a link that is gone, or a server that is not marked ready, is
                ' rebuilt through a full disconnect and Dx3Connect before the process is sent.
                If Not Me.DoDisposing AndAlso (Not IsConn OrElse Not Me._Dx3ServerIsReady) AndAlso _
                        Me._TcpCnnData.AutoReconn Then
                    ' Puffer: Versuch die Verbindung möglichst schnell wieder in
                    ' einen funktionierenden Zustand versetzen ...
                    Me.TcpDisconnect()
                    If Not Me.Dx3Connect() Then
                        Me._Logger.AddSysMsg("Der Versuch eine neue Verbindung herzustellen schlug fehl!", _
                                             KsStdHelper.GetSourceName(Me._instanceID))
                        Return False
                    End If
                End If

                If Not Me.TcpIsConnected Then
                    Msg = "Keine TCP-Verbindung anstehend!"
                    If Me._TcpCnnData.AutoReconn Then
                        Msg = "Keine TCP-Verbindung trotz erneutem Verbindungsaufbau anstehend!"
                    End If
                    Me._Logger.AddSysMsg(Msg, KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                If Me._Dx3DataConn Is Nothing Then
                    Me._Logger.AddSysMsg("Keine gültigen Verbindungsinformationen des Servers vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                ' Only one asynchronous process per instance is allowed. The state becomes Working
                ' below and is set to Ready by ProcessAsyncResultHandler.
                If Me._Dx3AsyncState = Dx3AsyncState.Working Then
                    ' Es wird bereits ein Prozeß gesendet/empfangen
                    Me._Logger.AddSysMsg("Ein asynchroner Prozessvorgang läuft bereits!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                With PrcHdlr
                    If .DoDisposing Then
                        Me._Logger.AddSysMsg("Senden eines Prozesses nicht möglich!" & vbCrLf & _
                                             "Der übergebene Prozeß wird zur Zeit abgeräumt" & vbCrLf & _
                                             "    Prozess-ID .........: " & PrcHdlr.ProcessIdent.ToString, _
                                             KsStdHelper.GetSourceName(Me._instanceID))
                        Return False
                    End If

                    ' Standard-Einstellungen des Prozeß-Verarbeiters übertragen
                    .IsRequester = True
                    .IsServer = False
                    .TransmitDelegate = AddressOf Me.SendPackage
                    ' A process without an identity gets a new GUID, so that its packages can be
                    ' told apart on the connection.
                    If .ProcessIdent = Guid.Empty Then
                        .ProcessIdent = Guid.NewGuid
                    End If
                End With

                ' A process may only start from the Dx3Connect state, or while a ping is in
                ' progress. A running process (Dx3HandleProcess) is rejected at once. Any other
                ' busy state is waited out for up to WaitMS.
                If Me._Dx3WorkState <> KsDex3ClientWorkStates.Dx3Connect AndAlso Not Me._Dx3PingHandle Then
                    ' Nicht im richtigen Zustand

                    If Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3HandleProcess Then
                        ' Nur für einen Prozeß startbar
                        Return False
                    End If

                    ' This uses the same clamping as Dex3MaxDutyWaitTime. A value of 0 or below
                    ' means no waiting at all, so a busy client returns False immediately. A value
                    ' of 50 is raised to 100 ms, and 300000 is cut to 120000 ms.
                    Select Case WaitMS
                        Case Is < 1
                            WaitMS = 0
                        Case 1 To cPrmWaitTimeMin
                            WaitMS = cPrmWaitTimeMin
                        Case Is > cPrmWaitTimeMax
                            WaitMS = cPrmWaitTimeMax
                    End Select
                    If WaitMS >= cPrmWaitTimeMin Then
                        BeginTime = Date.UtcNow
                        Timeout = False
                        ' This polls in 5 ms steps. The loop ends as soon as the state is
                        ' Dx3Connect or a ping is running, when WaitMS has elapsed, or when
                        ' disposal begins. The test after the loop only accepts the Dx3Connect
                        ' state.
                        Do
                            Timeout = Date.UtcNow.Subtract(BeginTime).TotalMilliseconds >= WaitMS
                            Threading.Thread.Sleep(5)
                        Loop While (Me._Dx3WorkState <> KsDex3ClientWorkStates.Dx3Connect AndAlso Not Me._Dx3PingHandle) And _
                                    Not Timeout And Not Me.DoDisposing

                        If Timeout Or (Me._Dx3WorkState <> KsDex3ClientWorkStates.Dx3Connect) Then
                            Return False
                        End If
                    Else
                        Return False
                    End If

                End If

                ' Prozeß-Status eintragen
                Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3HandleProcess
                ' This must be set before the thread starts. The ping thread and the synchronous
                ' overload both read _Dx3AsyncState to decide whether a process is still running.
                Me._Dx3AsyncState = Dx3AsyncState.Working
                ' Whether a process-end package is used is taken from the server's connect
                ' response, not from the caller.
                PrcHdlr.WithProcessEnd = Me._Dx3DataConn.WithProcessEnd

                ' Parameterobjekt mit Daten füllen
                Me._Dx3ThreadParam.Clear()
                Me._Dx3ThreadParam.PrcHandler = PrcHdlr
                If ReadyDelegate Is Nothing Then
                    ' Without a caller delegate, the built-in handler parses "DEX-3-BasisFSI"
                    ' results into _Dx3BasicResList. The Dx3BF_ functions rely on this to get
                    ' their results back.
                    Me._Dx3ThreadReadyDlgt = New KsDex3ClientPrcReadyDelegate(AddressOf ProcessAsyncResultHandler)
                Else
                    Me._Dx3ThreadReadyDlgt = ReadyDelegate
                End If

                Me.StartEventThread()

                ' Thread starten
                Me._MyThread = New Threading.Thread(AddressOf Me.DoProcessWork)
                Me._MyThread.IsBackground = True
                Me._MyThread.Start()
                If Me._Dx3DebugLog Then
                    Me._Logger.AddTrace("DEBUG - Prozeß-Thread aufgerufen", KsStdHelper.GetSourceName(Me._instanceID))
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            Finally
                ' The work state goes back to Dx3Connect on every exit from this method, including
                ' after the process thread has been started. A running process is marked by
                ' _Dx3AsyncState = Working, which the check above uses to refuse a second start.
                Me._Dx3WorkState = KsDex3ClientWorkStates.Dx3Connect
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Senden eines Prozesses an den Server. Es wird bis zur Fertigstellung
        ''' des Prozesses gewartet und die Fortschritts-Ereignisse werden dabei weitergeleitet.
        ''' </summary>
        ''' <param name="PrcHdlr">Objekt des zu sendenden Prozesses</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SendProcessHandler(ByRef PrcHdlr As KsDx3ProcessHandler, _
                                           ByRef Abort As Boolean) As Boolean
            Dim strtReq As Date
            Dim Timeout As Boolean

            Try
                SendProcessHandler = True

                If Me.SendProcessHandler(PrcHdlr, Me._Dx3WaitTime, Abort, Nothing) Then
                    Timeout = False
                    strtReq = Date.UtcNow

                    ' Primitiver Timeout-Check ...
                    Do While Me._Dx3AsyncState <> Dx3AsyncState.Ready And Not Timeout And _
                                Me._TcpConn.Connected
                        ' Entladen der Informationen
                        System.Threading.Thread.Sleep(5)

                        If Me._Dx3PrgrInfo IsNot Nothing Then
                            SyncLock Me._Dx3PrgrInfo
                                If Date.Compare(Me._Dx3PrgrInfo.DataDate, strtReq) > 0 Then
                                    ' Event an den aufrufer weiterleiten
                                    If Me._dlgtDirectEventProgress Is Nothing Then
                                        ' Über ein Event weiterleiten
                                        RaiseEvent Progress(Me, Me._Dx3PrgrInfo)
                                    Else
                                        ' Direktem Delegate weitergeben
                                        Me._dlgtDirectEventProgress(Me, Me._Dx3PrgrInfo)
                                    End If

                                    ' Remembering the forwarded DataDate means each progress
                                    ' snapshot is raised once, even though the loop polls every 5
                                    ' ms.
                                    strtReq = Me._Dx3PrgrInfo.DataDate
                                End If
                            End SyncLock
                        End If
                    Loop
                Else
                    ' Der Prozeß konnte nicht gestartet werden
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Klassenmethode zum Empfang einer Verzeichnis-Hierarchie unterhalb des Wurzalverzeichnisses
        ''' des Servers
        ''' </summary>
        ''' <param name="DirList">Liste der empfangenen Verzeichnis-Struktur-Objekte</param>
        ''' <param name="Abort">Anfrage zum Abbruch</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function Dx3BF_GetServerRootDirs(ByRef DirList As List(Of Net.FileSys.Info.KsFsysInfoItemTarget), _
                                                ByRef Abort As Boolean) As Boolean
            Dim SendPrc As KsDx3ProcessHandler

            Try
                Dx3BF_GetServerRootDirs = True

                If Me._Dx3DataConn Is Nothing Then
                    Me._Logger.AddSysMsg("Keine gültigen Verbindungsinformationen des Servers vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                ' A fresh list is created for every request because the result handler only
                ' appends. Without this, entries from an earlier request would be returned again.
                Me._Dx3BasicResList = New List(Of Net.FileSys.Info.KsFsysInfoItemTarget)

                ' Das DEX-3-BasisFunktion-Verzeichnis vom Server abholen
                SendPrc = New KsDx3ProcessHandler(False, True, Me._Dx3DataConn.MaxPackSizeToServer(), _
                                                  Nothing, Nothing)
                With SendPrc
                    .ProcDataTypePayloadRqst = "DEX-3-BasisFktn"
                    .AddDataLine("GetDirInfo" & vbCrLf & "\")
                End With

                If Me.SendProcessHandler(SendPrc, Abort) Then
                    ' Die Information zurück in die Referenz kopieren
                    DirList = Me._Dx3BasicResList
                Else
                    ' Fehler oder Abbruch der Übertragung
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Empfang einer Verzeichnis-Hierarchie unterhalb des angegebenen Verzeichnisses
        ''' </summary>
        ''' <param name="DirList">Liste der empfangenen Verzeichnis-Struktur-Objekte</param>
        ''' <param name="Parent">Das aktuelle Verzeichnis, von dem die Infos abgeholt werden sollen</param>
        ''' <param name="Abort">Anfrage zum Abbruch</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function Dx3BF_GetServerSubDirs(ByVal Parent As Net.FileSys.Info.KsFsysInfoItemTarget, _
                                                ByRef DirList As List(Of Net.FileSys.Info.KsFsysInfoItemTarget), _
                                                ByRef Abort As Boolean) As Boolean
            Dim SendPrc As KsDx3ProcessHandler
            Dim BasisPath As String

            Try
                Dx3BF_GetServerSubDirs = True

                If Me._Dx3DataConn Is Nothing Then
                    Me._Logger.AddSysMsg("Keine gültigen Verbindungsinformationen des Servers vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                Me._Dx3BasicResList = New List(Of Net.FileSys.Info.KsFsysInfoItemTarget)

                ' This ensures exactly one trailing separator. With the separator "\", both
                ' "\data" and "\data\" become "\data\".
                BasisPath = Parent.FullName.TrimEnd(Parent.DirSepChar.ToCharArray) & Parent.DirSepChar

                ' Das DEX-3-BasisFunktion-Verzeichnis vom Server abholen
                SendPrc = New KsDx3ProcessHandler(False, True, Me._Dx3DataConn.MaxPackSizeToServer(), _
                                                  Nothing, Nothing)
                With SendPrc
                    .ProcDataTypePayloadRqst = "DEX-3-BasisFktn"
                    .AddDataLine("GetDirInfo" & vbCrLf & BasisPath)
                End With

                If Me.SendProcessHandler(SendPrc, Abort) Then
                    ' Die Information zurück in die Referenz kopieren
                    DirList = Me._Dx3BasicResList
                Else
                    ' Fehler oder Abbruch der Übertragung
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Empfangen einer einzelnen Datei oder eines Verzeichnisinhaltes
        ''' WICHTIG: Ein DEX-3-Server kann nur eine feste Gruppe von Unterverzeichnissen beinhalten
        ''' Diese Verzeichnisaufteilungen werden auch vorausgesetzt und sind schon durch den DEX-3-Server
        ''' geprüft. Die Verfügbarkeit solcher Verzeichnisse ist somit für den DEX-3-Server sichergestellt.
        ''' Bei fehlender Verfügbarkeit des Verzeichnisse, beispielsweise wenn sie versehentlich vom DEX-3-User
        ''' gelöscht oder verschoben wurden, antwortet der Server mit der Fehlermeldung des Befehls.
        ''' </summary>
        ''' <param name="xInfo">Information der auszulesenden Datein, in der der
        ''' Server enthalten ist.</param>
        ''' <param name="ResultFile">In diesem Dateinamen wird die ermittelte Datei
        ''' ausgegeben oder eine neue Datei unter dem gleichen Dateinamen wie die
        ''' Server-Datei erstellt. Beim Ensprechen eines angefragten Verzeichnisse,
        ''' muß ein Dateinamen auf diese Struktur verweisen, in der die empfangene
        ''' Datei die "Verzeichnisdatei" unterbringt (QUASI .zip-Datei).
        ''' Ist kein RecvPath angegeben, wird eine temporäre Datei eingerichtet</param>
        ''' <param name="Abort">Anfrage zum Abbruch</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function Dx3BF_GetServerFile(ByVal xInfo As Net.FileSys.Info.KsFsysInfoItemTarget, _
                                             ByRef ResultFile As IO.FileInfo, _
                                             ByRef Abort As Boolean) As Boolean
            Dim SendPrc As KsDx3ProcessHandler
            Dim FullName As String
            Dim SearchFile As String

            Try
                Dx3BF_GetServerFile = True

                If Me._Dx3DataConn Is Nothing Then
                    Me._Logger.AddSysMsg("Keine gültigen Verbindungsinformationen des Servers vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If
                Me._Dx3BasicResList = New List(Of Net.FileSys.Info.KsFsysInfoItemTarget)

                ' Den Dateinamen auf dem Server ermitteln
                FullName = xInfo.FullName

                ' Das DEX-3-BasisFunktion-Verzeichnis vom Server abholen
                SendPrc = New KsDx3ProcessHandler(False, True, Me._Dx3DataConn.MaxPackSizeToServer(), _
                                                  Nothing, Nothing)
                With SendPrc
                    .ProcDataTypePayloadRqst = "DEX-3-BasisFktn"
                    .AddDataLine("GetFile" & vbCrLf & FullName)
                End With

                ' Without a target file, the download goes to the output directory if one is set.
                ' Otherwise it goes to the per-instance temp folder, for example
                ' <temp>\KsDx3DataClt\<instance id>\<name>. Dispose deletes that temp folder.
                If ResultFile Is Nothing Then
                    SearchFile = String.Empty

                    If Me._Dx3OutpDir IsNot Nothing Then
                        SearchFile = Me._Dx3OutpDir.FullName & Path.DirectorySeparatorChar & xInfo.Name
                    Else
                        SearchFile = System.IO.Path.GetTempPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & _
                             System.IO.Path.DirectorySeparatorChar & _
                             Me._TmpPathSubDir & System.IO.Path.DirectorySeparatorChar & xInfo.Name
                    End If
                    ResultFile = New FileInfo(SearchFile)
                End If

                If Me.SendProcessHandler(SendPrc, Abort) Then
                    ' The received data is only written to the file after the whole process has
                    ' finished successfully.
                    If Not SendPrc.GetDataToFile(ResultFile, False, True) Then
                        Me._Logger.AddError("Die Ausgabe der empfangenen Prozeßdaten schlug fehl!", KsStdHelper.GetSourceName(Me._instanceID))
                        Return False
                    End If
                Else
                    ' Fehler oder Abbruch der Übertragung
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Funktion zum Empfangen der Fileinfo einer Datei oder eines Verzeichnisses
        ''' </summary>
        ''' <param name="xInfo">Offene Klasseninstanz des Server-Item. Nach dem Ergebnis
        ''' werden der Dateiname, der iterline-Vektor und die optionale Struktur-Bereich des FileInfo-
        ''' Objekt-Bereiches bestimmt. Die Klasse muß dazu aufbereitet sein (durch Deserealisierung)</param>
        ''' <param name="WithHash">Gibt mit TRUE an, daß ein Prüfsummen-Vektor angefordert
        ''' wird</param>
        ''' <param name="KsStdHash">Gibt mit TRUE an, daß der DEX3-Standard des KS-Standards für Server-Client-Prüfsummen 
        ''' auszugehen ist. FALSE, wenn kein KS-Prüfsummenstandard verwendet wird sondern 
        ''' DEX-3-Standard der Bereich "XHS"/"XHC".</param>
        ''' <param name="Result">Die entnommenen Informationen der Datei von der angefragten Datei</param>
        ''' <param name="Abort">Abbruchanfrage. Auslösen des Stoppens des Vorganges</param>
        ''' <returns>Gibt mit TRUE an, daß ein ergebnis in der Return-Struktur vorliegt
        ''' und damit die Datei als vorhanden eingestuft wird</returns>
        ''' <remarks></remarks>
        Public Function Dx3BF_GetServerFileInfo(ByVal xInfo As Net.FileSys.Info.KsFsysInfoItemTarget, _
                                                ByVal WithHash As Boolean, ByVal KsStdHash As Boolean, _
                                                ByRef Result As Net.FileSys.Info.KsFsysInfoItemTarget, _
                                                ByRef Abort As Boolean) As Boolean
            Dim SendPrc As KsDx3ProcessHandler
            Dim FullName As String

            Try
                Dx3BF_GetServerFileInfo = True

                If Me._Dx3DataConn Is Nothing Then
                    Me._Logger.AddSysMsg("Keine gültigen Verbindungsinformationen des Servers vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If
                Me._Dx3BasicResList = New List(Of Net.FileSys.Info.KsFsysInfoItemTarget)

                ' Den Dateinamen mit den Prüfsummen-Optionen aufbereiten
                FullName = xInfo.FullName & "|" & KsStdHelper.BoolToString(WithHash, "1", "0") & _
                                               KsStdHelper.BoolToString(KsStdHash, "1", "0")

                ' Das DEX-3-BasisFunktion-Verzeichnis vom Server abholen
                SendPrc = New KsDx3ProcessHandler(False, True, Me._Dx3DataConn.MaxPackSizeToServer(), _
                                                  Nothing, Nothing)
                With SendPrc
                    .ProcDataTypePayloadRqst = "DEX-3-BasisFktn"
                    .AddDataLine("GetFileInfo" & vbCrLf & FullName)
                End With

                If Me.SendProcessHandler(SendPrc, Abort) Then
                    ' Erfolgreiche Übertragung und kein Abbruch ...
                    If Me._Dx3BasicResList.Count > 0 Then
                        ' Ergebnis übertragen
                        Result = Me._Dx3BasicResList.Item(0)
                        ' The server's answer must name the requested item. The names are compared
                        ' without regard to case.
                        If Result.FullName.ToUpper <> xInfo.FullName.ToUpper Then
                            ' Sanity Check: Ist der Name der verkückend Gleiche?
                            Me._Logger.AddTrnspMsg("Die zurückgegebenen Informationen stimmen nicht" & vbCrLf & _
                                                   "mit der angefragen Datei überein!" & vbCrLf & _
                                                   "    Datei angefragt ....: " & xInfo.FullName & vbCrLf & _
                                                   "    Info empfangen .....: " & Result.FullName & _
                                                   "    Mit Prüfsumme ......: " & _
                                                   KsStdHelper.BoolToString(WithHash, "Ja", "Nein") & vbCrLf & _
                                                   "    Prüfsummentyp ......: " & _
                                                   KsStdHelper.BoolToString(KsStdHash, "KS-Standard", "DEX-3-Standard"), _
                                                   "", KsStdHelper.GetSourceName(Me._instanceID))
                            Result = Nothing
                            Return False
                        End If
                    Else
                        ' Fehler des Clients beim Empfangen der Daten ...
                        Me._Logger.AddTrnspMsg("Es wurden keine Daten empfangen!" & vbCrLf & _
                                               "    Datei angefragt ....: " & xInfo.FullName & vbCrLf & _
                                               "    Mit Prüfsumme ......: " & _
                                               KsStdHelper.BoolToString(WithHash, "Ja", "Nein") & vbCrLf & _
                                               "    Prüfsummentyp ......: " & _
                                               KsStdHelper.BoolToString(KsStdHash, "KS-Standard", "DEX-3-Standard"), _
                                               "", KsStdHelper.GetSourceName(Me._instanceID))
                        Return False
                    End If
                Else
                    ' Fehler oder Abbruch der Übertragung
                    Return False
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zum Verarbeiten des Ping innerhalb eines Threads. So kann
        ''' eine andere Anfrage auch bei sehr langsamer Übertragung (beispielsweise 
        ''' per Handy) sofort ausgeführt werden und nicht erst nach Beendigung der langsamen
        ''' Übertragung. Parameter werden nicht übergeben.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DoPingWork()
            Dim CloseCnn As Boolean = False
            Dim LastPing As Date
            Dim Count As Integer

            Try
                Me._Logger.AddTrace("PING - Thread gestartet", KsStdHelper.GetSourceName(Me._instanceID))

                ' Sende, sofern Daten vorhanden sind ...
                If Me._Dx3DataConn Is Nothing Then
                    Me._Logger.AddSysMsg("Keine gültigen Verbindungsinformateionen des Servers vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    ' The ping thread may start before the connect response has been stored. It
                    ' waits in 20 ms steps until that response arrives, or until the instance is
                    ' disposing, the ping reports a close, or TCP drops.
                    Do
                        System.Threading.Thread.Sleep(20)
                    Loop While Me._Dx3DataConn Is Nothing And Not Me.DoDisposing And Not CloseCnn And Me.TcpIsConnected

                    If Me._Dx3DataConn IsNot Nothing Then
                        Me._Logger.AddTrace("Verbindungsinformationen jetzt vorhanden!", KsStdHelper.GetSourceName(Me._instanceID))
                    End If
                End If

                LastPing = Date.UtcNow
                ' The ping fires this many idle seconds after the last transmission, so that it
                ' lands before the server's action timeout runs out. For example, a TimeoutAction
                ' of 30 with Dex3PingRemainTime 10 gives 20 s. A remain time of 29 would give 1 s,
                ' which is raised to the 2 s minimum interval.
                Count = Me._Dx3DataConn.TimeoutAction - Me.Dex3PingRemainTime
                If Count < cPrmMinPingInterv Then
                    Count = cPrmMinPingInterv
                End If

                ' Loop every 20 ms until disposing, a close is signalled through CloseCnn, or
                ' TcpIsConnected turns False.
                Do While Not Me.DoDisposing And Not CloseCnn And Me.TcpIsConnected
                    LastPing = Date.UtcNow
                    ' A ping is only sent when no close, confirm or error package has suppressed
                    ' pinging, no ping is already running, and no process is working. Sending a
                    ' ping during a process would interleave packages on the same stream that the
                    ' process thread is reading.
                    If Not Me._Dx3NoPing And Not Me._Dx3PingHandle And _
                                Not Me._Dx3AsyncState = Dx3AsyncState.Working AndAlso _
                                LastPing.Subtract(Me._TcpLastTransission).TotalSeconds >= Count Then
                        ' Versuchen einen Ping zu verarbeiten. Der Timeout wird von der
                        ' Verbindung vorgegeben und mindestens einmal prim verarbeitet
                        If Count < cPrmMinPingInterv Then Count = cPrmMinPingInterv
                        ' A failed ping marks the server as not ready and the ping as failed.
                        ' Dx3CheckConnection then reports the link as lost, and SendProcessHandler
                        ' reconnects if AutoReconn is set.
                        If Not Me.SendPing(CloseCnn) Then
                            Me._Dx3PingFail = True
                            Me._Dx3ServerIsReady = False
                            Me._Logger.AddSysMsg("AUTO-PING fehlgeschlagen!", KsStdHelper.GetSourceName(Me._instanceID))
                            Me.HandleConnectEvent(False, True)
                        End If
                    End If
                    System.Threading.Thread.Sleep(20)
                Loop

            Catch ex As Threading.ThreadAbortException
                Me._Logger.AddTrace("PING - Thread wurde abgebrochen ...", KsStdHelper.GetSourceName(Me._instanceID))

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))

            End Try

            Me._Logger.AddTrace("PING - Thread wird verlassen", KsStdHelper.GetSourceName(Me._instanceID))

            ' Dispose polls this field to see whether the ping thread has ended. It must be
            ' cleared on every exit path, which is why it is set after the Try block.
            Me._PingThread = Nothing

        End Sub

        ''' <summary>
        ''' Klassenmethode zum Steuern eines Prozesses innerhalb eines Threads. Parameter werden
        ''' nicht übergeben.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DoProcessWork()
            Dim Abort As Boolean
            Dim StartTime As Date
            Dim SendDone As Date
            Dim StartRcv As Date
            Dim RcvDone As Date
            Dim timeout As Boolean
            Dim DataPack As KsDx3PackageBase
            Dim errTxt As String
            Dim errNum As Integer
            Dim dataRcvd As Boolean
            Dim lastAct As Date
            Dim Prozess As KsDx3ProcessHandler
            Dim rcvState As PackReceiveState
            Dim Referenz As Date

            Try
                Abort = False
                If Me._Dx3DebugLog Then
                    Me._Logger.AddTrace("DEBUG - Prozeß-Thread startet", KsStdHelper.GetSourceName(Me._instanceID))
                End If

                If Not Me._TcpConn.Connected Then
                    Me._Logger.AddTrnspMsg("Keine Verbindung mehr anstehend!", "", KsStdHelper.GetSourceName(Me._instanceID))

                Else
                    ' TCP-Verarbeitung ist OK

                    ' Prozeßbezogene Variablen festlegen
                    Prozess = Me._Dx3ThreadParam.PrcHandler
                    ' Progress is only forwarded while events are allowed. With FireEvents off,
                    ' the process gets no forward delegate at all.
                    If Me._FireEvents Then
                        ' Nur prüfen, wenn Ereignisse gefeuert werden dürfen!
                        Prozess.EventForwardDelegate = AddressOf Me.HandleProgressEvent
                    Else
                        Prozess.EventForwardDelegate = Nothing
                    End If

                    Referenz = Date.UtcNow
                    StartTime = Referenz
                    SendDone = Referenz
                    StartRcv = Referenz
                    RcvDone = Referenz

                    ' Prozeß senden
                    StartTime = Date.UtcNow
                    timeout = False
                    dataRcvd = False
                    ' The whole request is written before any reply is read. Replies are read only
                    ' in the receive loop below.
                    If Not Prozess.SendData(String.Empty, Abort) Then
                        ' Fehler beim Senden des Prozesses
                        If Abort Then
                            Me._Logger.AddTrace("Der Prozeßsendevorgang hat eine Abbruchanforderung empfangen!" & vbCrLf & _
                                                "    Prozeß-ID ..........: " & Prozess.ProcessIdent.ToString, KsStdHelper.GetSourceName(Me._instanceID))
                        Else
                            Me._Logger.AddSysMsg("Senden der Prozeßdaten fehlgeschlagen!", KsStdHelper.GetSourceName(Me._instanceID))
                            If Prozess.HasLastException Then
                                Me._Logger.AddError(Prozess.LastException, "Fehler zum Fehlschlag des Sendens", _
                                                    KsStdHelper.GetSourceName(Me._instanceID))
                            End If
                        End If

                        ' A broken link after a failed send is reported as a connection event with
                        ' an abort.
                        If Not Me.TcpIsConnected Then
                            ' Verbindung ist zusammengebrochen
                            Me.HandleConnectEvent(False, True)
                        End If
                    Else
                        ' Senden der Prozeßdate erfolgreich
                        SendDone = Date.UtcNow
                        If Me._Dx3DebugLog Then
                            Me._Logger.AddTrnspMsg("DEBUG:" & vbCrLf & _
                                                    "Prozeßdaten gesendet!" & vbCrLf & _
                                                    "    Prozeß-ID ..........: " & Prozess.ProcessIdent.ToString & _
                                                    vbCrLf & _
                                                    "    Anz. Daten gesendet : " & Prozess.DataTotalSent.ToString("#,##0"), "", _
                                                    KsStdHelper.GetSourceName(Me._instanceID))
                        End If

                        ' When disposal began during sending, the reply is not read. The run is
                        ' marked as aborted instead.
                        If Me.DoDisposing Then
                            ' Sending wurde abgebrochen. Ziel: Instanz Disposing
                            Prozess.EventForwardDelegate = Nothing
                            Me._Dx3ThreadParam.IsAborted = True

                        Else
                            ' Parameter vorbelegen
                            Me._Dx3ThreadParam.IsSendReady = True
                            StartRcv = Date.UtcNow
                            SendDone = Date.UtcNow
                            lastAct = Date.UtcNow
                            timeout = False
                            dataRcvd = False
                            ' Einlesevariable und ähnliches
                            DataPack = New KsDx3PackageBase
                            rcvState = PackReceiveState.NoStateSet
                            errNum = 0
                            errTxt = String.Empty

                            ' Prozeßeingang erfolgt prüfen
                            StartTime = Date.UtcNow

                            Do
                                ' Neue Daten empfangen. Alle Daten verarbeiten
                                rcvState = Me.RecvPackage(DataPack, Nothing)
                                Select Case rcvState
                                    Case PackReceiveState.Complete
                                        ' Neues vollständiges Paket liegt vor. Zum Prozeß hinzufügen
                                        If Prozess.AddPackage(DataPack, Me._Dx3ThreadParam.IsRecvReady, Abort, _
                                                              errNum, errTxt) Then
                                            ' Paket (höchstwahrscheinlich Prozeßdatenpaket) konnte
                                            ' verarbeitet werden (ist dem Prozeß hinzugefügt worden)
                                            DataPack = New KsDx3PackageBase
                                        Else
                                            ' Paket wurde nicht hinzugefügt (technisch ungültig oder logischer Fehler)
                                            If Abort Then
                                                Me._Logger.AddTrace("Vorgang wurde vom Server abgebrochen!" & vbCrLf & _
                                                                    "(Abbruch wurde empfangen)" & vbCrLf & _
                                                                    "    Prozeß-ID ..........: " & Prozess.ProcessIdent.ToString, _
                                                                    KsStdHelper.GetSourceName(Me._instanceID))
                                            Else
                                                Me._Dx3ThreadParam.HasError = True
                                                If errNum <> 0 Then
                                                    Me.LogDex3Error(errNum, errTxt, DataPack, "Prozeß (Thread)", KsStdHelper.GetSourceName(Me._instanceID), _
                                                                    False)
                                                End If
                                                If Prozess.HasLastException Then
                                                    Me._Logger.AddError(Prozess.LastException, "Fehler in der Paketverarbeitung!" & vbCrLf & _
                                                                        "    Prozeß-ID ..........: " & Prozess.ProcessIdent.ToString, KsStdHelper.GetSourceName(Me._instanceID))
                                                End If
                                            End If

                                            ' The package is replaced after both success and
                                            ' failure. Its buffer must never be reused for the
                                            ' next read, since it may hold partial or rejected
                                            ' data.
                                            DataPack = New KsDx3PackageBase
                                        End If

                                        lastAct = Date.UtcNow
                                        dataRcvd = True

                                    Case PackReceiveState.Aborted
                                        Me._Dx3ThreadParam.IsAborted = True
                                        Abort = True

                                    Case PackReceiveState.NoData
                                        ' Übertragung prüfen ...
                                        System.Threading.Thread.Sleep(5)

                                    Case Else
                                        ' Unbekanntes Ergebnis. Abbruch des Empfangsvorganges ...
                                        Me._Dx3ThreadParam.HasError = True
                                        Abort = True
                                End Select
                                If Me._Dx3DataConn IsNot Nothing Then
                                    ' Before the first package arrives, the server's response time
                                    ' applies. After that, the allowed idle gap is TimeoutAction
                                    ' seconds, measured from the last complete package. Without
                                    ' connect data a fixed 10 s applies.
                                    If dataRcvd Then
                                        timeout = Date.UtcNow.Subtract(lastAct).TotalSeconds > Me._Dx3DataConn.TimeoutAction()
                                    Else
                                        timeout = Date.UtcNow.Subtract(lastAct).TotalSeconds > Me._Dx3DataConn.TimeOutServerResponse()
                                    End If
                                Else
                                    ' Puffer: Dieser sollte bei korrektem Verlauf nicht eintreten (Fehler im Programmablauf)
                                    timeout = Date.UtcNow.Subtract(lastAct).TotalSeconds > 10
                                End If
                            Loop Until Me.DoDisposing Or Abort Or Me._Dx3ThreadParam.IsReady Or _
                                        Me._Dx3ProcAbort Or errNum <> 0 Or timeout

                            If timeout Then
                                ' Zeitablauf vom Prozeß-Thread beim Empfang, aber keine Daten
                                errTxt = "Empfang von Daten (Prozeß-Thread) endete mit einem Zeitablauf!" & vbCrLf
                                If Me._Dx3DataConn IsNot Nothing Then
                                    errTxt = errTxt & _
                                        "    Datenempfang .......: " & _
                                        KsStdHelper.BoolToString(dataRcvd, "Ja", "Nein") & vbCrLf & _
                                        "    Vergangene Zeit ....: " & _
                                        Date.UtcNow.Subtract(lastAct).TotalSeconds.ToString("#,##0.00\ \s") & vbCrLf
                                    If dataRcvd Then
                                        errTxt = errTxt & _
                                            "    Zeitschwelle (Akt.) : " & _
                                            Me._Dx3DataConn.TimeoutAction().ToString("#,##0.00\ \s")
                                    Else
                                        errTxt = errTxt & _
                                            "    Zeitschwelle (Svr.) : " & _
                                            Me._Dx3DataConn.TimeOutServerResponse().ToString("#,##0.00\ \s")
                                    End If
                                Else
                                    ' Abbruch der Verbindung mit der Puffer-Verarbeiting (minimum einsetzen)
                                    errTxt &= "Es liegen keine Verbindungsdaten vor!" & vbCrLf
                                    errTxt = errTxt & _
                                        "    Datenempfang .......: " & _
                                        KsStdHelper.BoolToString(dataRcvd, "Ja", "Nein") & vbCrLf & _
                                        "    Vergangene Zeit ....: " & _
                                        Date.UtcNow.Subtract(lastAct).TotalSeconds.ToString("#,##0.00\ \s") & vbCrLf & _
                                        "    Zeitschwelle (fix) .: 10 s"
                                End If

                                Me._Logger.AddTrnspMsg(errTxt, "", KsStdHelper.GetSourceName(Me._instanceID))
                            End If

                            RcvDone = Date.UtcNow
                            If Not Me.DoDisposing Then
                                ' Kein Disposing angefodert. Ends und Resultate informieren
                                Me._Logger.AddTrnspMsg("Prozeßdaten empfangen!" & vbCrLf & _
                                                      "    Prozeß-ID ..........: " & Prozess.ProcessIdent.ToString & vbCrLf & _
                                                      "    Anz. Daten gesendet : " & Prozess.DataTotalSent.ToString("#,##0") & vbCrLf & _
                                                      "    Anz. Daten empf. ...: " & Prozess.DataTotalReceived.ToString("#,##0") & vbCrLf & _
                                                      "    Dauer gesamt .......: " & RcvDone.Subtract(Referenz).TotalSeconds.ToString("#,##0.000\ \s") & vbCrLf & _
                                                      "    Sendezeit ..........: " & SendDone.Subtract(Referenz).TotalSeconds.ToString("#,##0.000\ \s") & vbCrLf & _
                                                      "    Empfangszeit .......: " & RcvDone.Subtract(StartRcv).TotalSeconds.ToString("#,##0.000\ \s"), "", _
                                                      KsStdHelper.GetSourceName(Me._instanceID))

                            Else
                                ' Disposing wurde angefordert... wurde übertragen. Evt. Empfangene Daten entsorgen
                                Prozess.EventForwardDelegate = Nothing
                            End If
                        End If
                    End If

                    Prozess = Nothing

                End If

            Catch ex As Threading.ThreadAbortException
                Me._Logger.AddTrace("PROZESS - Thread wurde abgebrochen ...", KsStdHelper.GetSourceName(Me._instanceID))
                ' Doppelt? Ist nur eine Vorsichtsmaßnahme ...
                Me._Dx3ThreadParam.IsAborted = True

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Me._Dx3ThreadParam.HasError = True

            End Try

            ' The ready delegate runs on this process thread after the work is done. During
            ' disposal it is skipped, so no results are delivered from a disposed instance.
            If (Me._Dx3ThreadReadyDlgt IsNot Nothing) And Not Me.DoDisposing Then
                ' Delegat ist gesetzt. Ausführen
                Me._Logger.AddTrace("Starte Ergebnisverarbeitung per Delegat!", KsStdHelper.GetSourceName(Me._instanceID))
                If Me._Dx3ThreadReadyDlgt(Me._Dx3ThreadParam) Then
                    Me._Logger.AddTrace("Ergibnisverarbeitung per Delegat erfolgreich abgeschlossen!", KsStdHelper.GetSourceName(Me._instanceID))
                Else
                    Me._Logger.AddTrace("Ergibnisverarbeitung per Delegat gibt einen Fehler zurück", KsStdHelper.GetSourceName(Me._instanceID))
                End If
            End If

            Me._Logger.AddTrace("PROZESS - Thread wird verlassen", KsStdHelper.GetSourceName(Me._instanceID))

            ' Dispose polls this field to detect the end of the process thread. It is cleared
            ' after the ready delegate has run.
            Me._MyThread = Nothing

        End Sub

        ''' <summary>
        ''' Klassenmethode zum Auswerten des Fertigstellungsvorganges der Resultate. Wird nach
        ''' der Aufbereitung der Ergebnisse von der Prozeßsteuerung (Thread) angesteuert.
        ''' </summary>
        ''' <param name="Result">Ergebnisparameter vom Prozeßverarbeiter (Thread)</param>
        ''' <returns>True, sofern gerade kein Warten angesteuert wird</returns>
        ''' <remarks></remarks>
        Protected Function ProcessAsyncResultHandler(ByRef Result As KsDex3ClientThreadParams) As Boolean
            Dim MemStr As IO.MemoryStream
            Dim Info As KsFsysInfoItemTarget

            Try
                ProcessAsyncResultHandler = True
                ' The result type is matched without regard to case. Only "DEX-3-BasisFSI" is
                ' parsed here, and every other type goes to the overridable handler.
                Select Case Result.PrcHandler.ProcDataTypePayloadResp.ToUpper
                    Case "DEX-3-BasisFSI".ToUpper
                        MemStr = New IO.MemoryStream(Result.PrcHandler.GetData)
                        MemStr.Position = 0
                        Info = Nothing
                        ' Result records are read one after another until the stream end. A record
                        ' whose FromStream returns False is skipped and not added.
                        Do While MemStr.Position < MemStr.Length
                            Info = New KsFsysInfoItemTarget
                            If Info.FromStream(MemStr) Then
                                Me._Dx3BasicResList.Add(Info)
                            End If
                        Loop

                    Case Else
                        ' Andere Typen der Resultate. Vereinbarung mit der Vorbearbeitung!
                        ProcessAsyncResultHandler = Me.HandleUnknownProcessResultTypes(Result)
                End Select
            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

            ' Verarbeitung für die DEX-3- und DEX-3-BasFktn-Client complete
            Me._Dx3AsyncState = Dx3AsyncState.Ready

        End Function


        ''' <summary>
        ''' Behandelt unbekannte Prozeß-Resultate Typen. Dazu wird der DataPayloadResp-Typ verwendet.
        ''' Muß von abgebildeten Klassen überschreiben werden, sofern entsprechende Prozessierung 
        ''' vom Client gewünscht wird!
        ''' </summary>
        ''' <param name="Result"></param>
        ''' <returns>True bei Erfolg und dann False setzen, wenn die Prozeßverarbeitung beendet werden muß</returns>
        ''' <remarks></remarks>
        Protected Overridable Function HandleUnknownProcessResultTypes(ByRef Result As KsDex3ClientThreadParams) As Boolean

            Try
                ' By default unknown result types are reported as failure. Subclasses override
                ' this to accept their own payload types.
                Return False

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

#End Region

#Region "Private TCP/IP-Verarbeitungs-Funktionen"

        ''' <summary>
        ''' Klassenmethode zum Verarbeiten der Ereignisse in einem Thread. So kann
        ''' eine andere Anfrage auch bei sehr langsamer Übertragung (beispielsweise 
        ''' per Handy) sofort ausgeführt werden und nicht erst nach Beendigung der langsamen
        ''' Übertragung. Parameter werden nicht übergeben.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StartEventThread()
            Try
                ' The event thread is only used when events are allowed and an extra thread was
                ' requested. Otherwise progress is forwarded by the synchronous wait loop.
                If Not Me._FireEvents Or Not Me._Dx3EventThread Then
                    ' Wenn keine Ereignisse ausgelöst werden, soll oder darf, keinen Thread starten
                    ' Aber auch, wenn extra keinen Event-Thread gefordert wird ...
                    Return
                End If

                ' Only one event thread exists per instance. It keeps running across processes
                ' until disposal.
                If Me._MyEventThread IsNot Nothing Then
                    ' Ein Thread existiert bereits ...
                    Return
                End If

                If Me.DoDisposing Then
                    ' Die gesamte Instanz wird abgeräumt
                    Return
                End If

                ' Starten des Threads und dessen Ausführung.
                Me._MyEventThread = New Threading.Thread(New Threading.ThreadStart(AddressOf Me.DoEventWork))
                Me._MyEventThread.IsBackground = True
                Me._MyEventThread.Start()

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
            End Try

        End Sub

        ''' <summary>
        ''' Klassenmethode zum Verarbeiten der Ereignisse in einem Thread. Parameter werden
        ''' nicht übergeben.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DoEventWork()
            Dim lastConnev As Date
            Dim lastProgEv As Date
            Dim Breaked As Boolean
            Dim StartTime As Date

            Try
                StartTime = Date.UtcNow
                Me._Logger.AddSysMsg("EREIGNISSE - Thread start!", KsStdHelper.GetSourceName(Me._instanceID))

                Breaked = False

                Do
                    If Me._FireEvents And Not Me.DoDisposing Then
                        ' Ereignisse auslösen ...
                        If (Me._Dx3ConnInfo IsNot Nothing) AndAlso _
                            (Date.Compare(Me._Dx3ConnInfo.DataDate, lastConnev) > 0) Then
                            ' Es gibt einen weiteren Verbindungsstatus
                            lastConnev = Me._Dx3ConnInfo.DataDate

                            ' Ereignis auslösen ...
                            If Me._dlgtDirectEventConn Is Nothing Then
                                ' Über die ausgelösten Ereignisse ...
                                RaiseEvent Connection(Me, Me._Dx3ConnInfo)
                            Else
                                ' Über einen Delegation weitergeben
                                Me._dlgtDirectEventConn(Me, Me._Dx3ConnInfo)
                            End If
                        End If

                        If (Me._Dx3PrgrInfo IsNot Nothing) AndAlso _
                                (Date.Compare(Me._Dx3PrgrInfo.DataDate, lastProgEv) > 0) Then
                            ' Es gibt einen weiteren Fortschrittsinfo-Status
                            lastProgEv = Me._Dx3PrgrInfo.DataDate

                            ' Ereignis auslösen ...
                            If Me._dlgtDirectEventProgress Is Nothing Then
                                ' Über die ausgelösten Ereignisse ...
                                RaiseEvent Progress(Me, Me._Dx3PrgrInfo)
                            Else
                                ' Über einen Delegation weitergeben
                                Me._dlgtDirectEventProgress(Me, Me._Dx3PrgrInfo)
                            End If
                        End If
                    End If

                    If Me._Dx3DebugLog AndAlso Date.UtcNow.Subtract(StartTime).TotalSeconds > 3 Then
                        ' Debuglog ...
                        Me._Logger.AddTrace("EREIGNISHANDLER!", KsStdHelper.GetSourceName(Me._instanceID))
                        StartTime = Date.UtcNow
                    End If

                    System.Threading.Thread.Sleep(5)
                Loop While Not Me.DoDisposing

            Catch ex As Threading.ThreadAbortException
                Me._Logger.AddTrace("EREIGNISSE - Thread wurde abgebrochen ...", KsStdHelper.GetSourceName(Me._instanceID))

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))

            End Try

            ' Das Ende des Threads markieren, sofern nötig ...
            Me._MyEventThread = Nothing
            Me._Logger.AddSysMsg("EREIGNISSE - Thread ist beendet!", KsStdHelper.GetSourceName(Me._instanceID))

        End Sub

        ''' <summary>
        ''' Gibt den Remote-Endpunkt der TCP-Verbindung als Zeichenkette zurück
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TcpRemEndPoint() As String

            Try
                If Not Me.TcpIsConnected Then
                    Return "Keine Verbindung"
                End If

                Return Me._TcpConn.Client.RemoteEndPoint.ToString

            Catch ex As Exception
                Return "FEHLER"
            End Try

        End Function

        ''' <summary>
        ''' Gibt den Local-Endpunkt der TCP-Verbindung als Zeichenkette zurück
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TcpLocEndPoint() As String

            Try
                If Not Me.TcpIsConnected Then
                    Return "Keine Verbindung"
                End If

                Return Me._TcpConn.Client.LocalEndPoint.ToString

            Catch ex As Exception
                Return "FEHLER"
            End Try

        End Function

        ''' <summary>
        ''' Methode zur Rückgabe der TCP/IP-Verbindung
        ''' </summary>
        ''' <returns>-1 bei Fehler, "0" bei keiner Verbindung, ansonsten die Port-Adresse des Senders</returns>
        ''' <remarks></remarks>
        Public Function TcpGetPort() As Integer

            Try
                If Me._TcpConn Is Nothing Then
                    Return 0
                End If

                If Me._TcpConn.Connected Then
                    ' Solange gültig ist, ist die Verbindung noch aktiv!
                    Return (CType(Me._TcpConn.Client.LocalEndPoint, System.Net.IPEndPoint).Port)

                Else
                    ' Keine Verbindung verfügbar
                    Return 0

                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Methode zum Prüfen der Verbindung aufgrund des Datums der letzten Aktivität
        ''' </summary>
        ''' <returns>TRUE, sofern die TCP-Verbindung besteht und noch nicht durch Zeitablauf
        ''' ungültig geworden ist</returns>
        ''' <remarks></remarks>
        Public Function TcpIsConnected() As Boolean
            Dim CheckDate As Date

            Try
                ' Ersten Test (aufgrund der Setzung der Connected-Eigenschaft) des TCP-Clientobjektes vornehmen
                ' und sofortiges Verlassen , wenn nicht verbunden ...
                CheckDate = Date.UtcNow
                If Me._TcpCnnData Is Nothing Then
                    ' Keine Verbindungsdaten vorhanden. Auf keinen Fall eine Connection möglich!
                    TcpIsConnected = False

                Else
                    ' Status-Prüfung!
                    TcpIsConnected = (Me._TcpConn IsNot Nothing AndAlso Me._TcpConn.Connected) And _
                                        Me._WorkStream IsNot Nothing And _
                                        Not Me._TcpClosingConn

                    ' _TcpLastTransission is set back to Date's default (year 1) by TcpDisconnect,
                    ' and it also starts there. Any value older than the previous calendar year
                    ' therefore counts as "never set", and the idle test is skipped. Once a
                    ' package date has been recorded, the link counts as connected only while the
                    ' time since it stays below TimeoutAction seconds. For example, with a
                    ' TimeoutAction of 30, a last transmission 31 s ago reports False.
                    If Me._TcpLastTransission.Year >= CheckDate.Year - 1 Then
                        ' Korrekte Datumsaufzeichung
                        TcpIsConnected = TcpIsConnected And _
                                            CheckDate.Subtract(Me._TcpLastTransission).TotalSeconds < _
                                            Me._TcpCnnData.TimeoutAction
                    End If
                End If

                If Not TcpIsConnected Then
                    ' Puffer: Daten bei TCP-Verlust aufräumen ...
                    Me.Dx3Clear()
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Unterbricht bei einer aktiven Verbindung
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub TcpDisconnect(Reuse As Boolean)
            Dim FncName As String
            Dim LingerStart As Date

            FncName = KsStdHelper.GetSourceName(Me._instanceID)
            ' While this flag is set, TcpIsConnected reports False. Other threads therefore stop
            ' using the streams before they are closed.
            Me._TcpClosingConn = True

            If Me._TcpConn IsNot Nothing Then
                ' Noch vorhandene Aktivitäten abschließen ...
                If Me._SslStream IsNot Nothing Then
                    Try
                        Me._SslStream.Flush()
                    Catch ex As Exception
                        Me._Logger.AddError(ex, FncName & ".SSLflush")
                    End Try
                End If
                If Me._NwStream IsNot Nothing Then
                    Try
                        Me._NwStream.Flush()
                    Catch ex As Exception
                        Me._Logger.AddError(ex, FncName & ".NWSflush")
                    End Try
                End If

                Try
                    ' The linger wait is skipped while disposing. Otherwise it would add to the
                    ' time Dispose already spends on stopping threads.
                    If Not Me._Disposing AndAlso Me._TcpCnnData IsNot Nothing Then
                        ' Zeitdifferenz interner Berechnung bis zum Endpunkt (Download und Verarbeitung)
                        ' wenn noch nicht lange genug her, den Thread quälen und warten ...
                        LingerStart = Now
                        Do
                            Threading.Thread.Sleep(10)
                        Loop While (Now.Subtract(LingerStart).TotalMilliseconds) <= Me._TcpCnnData.LingerTime()
                    End If
                    ' Shutdown in both directions comes first, then Disconnect and Close. Each
                    ' step has its own Try block, so one failing step does not keep the socket or
                    ' the streams open.
                    Me._TcpConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".TcpShutdown")
                End Try
                Try
                    Me._TcpConn.Client.Disconnect(Reuse)
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".TcpDisconnect")
                End Try
                Try
                    ' When disposing, or without connection data, the socket is closed at once.
                    ' Otherwise Close waits up to LingerTime for queued data.
                    If Me._Disposing Or Me._TcpCnnData Is Nothing Then
                        ' Die Verbindungsdaten sind nicht mehr da, der Host existiert nicht mehr. Sofort abschalten
                        Me._TcpConn.Client.Close()

                    Else
                        ' Verbindung abbauen mit Lingerzeit
                        Me._TcpConn.Client.Close(Me._TcpCnnData.LingerTime())
                    End If
                Catch ex As Exception
                    Me._Logger.AddError(FncName & ".TcpSocketClose")
                End Try
                Try
                    Me._TcpConn.Close()
                Catch ex As Exception
                    Me._Logger.AddError(FncName & ".TcpClose")
                End Try
                Me._TcpConn = Nothing
                Me._Logger.AddTrace("TCP-Verbindung geschlossen!")
            End If

            ' Verbindungsobjekte schließen 

            If Me._SslStream IsNot Nothing Then
                Try
                    Me._SslStream.Close()
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".SSLclose")
                End Try
                Try
                    Me._SslStream.Dispose()
                Catch ex As Exception
                    Me._Logger.AddError(FncName & ".SSLdispose")
                End Try
                Me._SslStream = Nothing
                Me._Logger.AddTrace("SSL-Netzwerk-Datenstrom geschlossen!")
            End If

            If Me._NwStream IsNot Nothing Then
                Try
                    Me._NwStream.Close()
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".NWSclose")
                End Try
                Try
                    Me._NwStream.Dispose()
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".NWSdispose")
                End Try
                Me._NwStream = Nothing
                Me._Logger.AddTrace("Netzwerk-Datenstrom geschlossen!")
            End If

            ' Den Work-Stream destroyen (ohne Exceptiuon)
            If Me._WorkStream IsNot Nothing Then
                Try
                    Me._WorkStream.Close()
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".WRKclose")
                End Try
                Try
                    Me._WorkStream.Dispose()
                Catch ex As Exception
                    Me._Logger.AddError(ex, FncName & ".WRKdispose")
                End Try
                Me._WorkStream = Nothing
                Me._Logger.AddTrace("Arbeits-Datenstrom geschlossen!")
            End If
            Me._Dx3ConnEndUTC = Date.UtcNow
            ' Resetting to Date's default disables the idle-time test in TcpIsConnected until a
            ' new package date is recorded.
            Me._TcpLastTransission = Nothing
            Me._TcpClosingConn = False

            Me.HandleConnectEvent()
            Me._Logger.AddTrace(FncName, "Trennung TCP abgeschlossen.")

        End Sub

        ''' <summary>
        ''' Unterbricht bei einer aktiven Verbindung
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub TcpDisconnect()

            Me.TcpDisconnect(False)

        End Sub

        ''' <summary>
        ''' Stellt das Datum des letzten Sende- oder Empfangsvorganges eines Paketes ein
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetTransmDateFromPackages(ByVal TransmDate As Date, ByVal Sending As Boolean, ByRef Abort As Boolean)
            Dim AbortNow As Boolean

            AbortNow = False

            ' All transmission dates are kept in UTC. An Unspecified value is treated as UTC as it
            ' stands, with no clock shift. A Local value is converted.
            Select Case TransmDate.Kind
                Case DateTimeKind.Local
                    TransmDate = TransmDate.ToUniversalTime
                Case DateTimeKind.Unspecified
                    TransmDate = New Date(TransmDate.Ticks, DateTimeKind.Utc)
                Case DateTimeKind.Utc
            End Select

            If Sending Then
                Me._TcpLastSndActn = TransmDate
            Else
                Me._TcpLastRecActn = TransmDate
                ' For received packages, an abort is requested once the package date is at least
                ' TimeOutReceiveData older than now. Here that difference is taken in whole
                ' seconds.
                AbortNow = Date.UtcNow.Subtract(TransmDate).TotalSeconds >= Me._TcpCnnData.TimeOutReceiveData
            End If
            Me._TcpLastTransission = TransmDate

            ' Disposal always requests an abort, so a running transfer stops at the next package
            ' date update.
            Abort = Me.DoDisposing Or AbortNow

        End Sub

        ''' <summary>
        ''' Methode zum Öffnen des Datenstromes der Verbindungen von der angegebenen Verbindungsklasse
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function TcpOpenStreams() As Boolean
            Dim FncName As String

            FncName = KsStdHelper.GetSourceName(Me._instanceID)
            Try
                TcpOpenStreams = True
                If Me._Disposing OrElse Me.disposedValue Then
                    ' keine Wahl - disposal ...
                    Return False
                End If
                ' A non-null work stream means the streams are already open. Opening them again
                ' would wrap a second SslStream around the same socket.
                If Me._WorkStream IsNot Nothing Then
                    ' Dieses zeichnet aus, daß schon geöffnet worden ist.
                    Me._Logger.AddTrace("Der Netzwerk-Arbeitsdatenstrom ist bereits geöffnet!", FncName)
                    Return True
                End If

                Me._NwStream = Me._TcpConn.GetStream
                If Me._TcpCnnData.UseSSL Then
                    ' STARTE SSL Kommunikation
                    Me._SslStream = New System.Net.Security.SslStream(Me._NwStream, False, AddressOf Me.ValidateSslServerCert, Nothing)
                    ' The server certificate is checked against the configured host name, and
                    ' ValidateSslServerCert decides whether it is accepted.
                    Me._SslStream.AuthenticateAsClient(Me._TcpCnnData.Host)
                    Me._WorkStream = Me._SslStream
                    Me._Logger.AddTrace("SSL-Netzwerk-Datenstrom geöffnet! (" & Me.TcpRemEndPoint & ")", FncName)
                Else
                    Me._WorkStream = Me._NwStream
                    Me._Logger.AddTrace("Netzwerk-Datenstrom geöffnet! (" & Me.TcpRemEndPoint & ")", FncName)
                End If
            Catch ex As Exception
                Me._Logger.AddError(ex, FncName)
                Return False
            Finally
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zur Verarbeitung des Verbindungsaufbaus der Datenverbindung
        ''' </summary>
        ''' <remarks></remarks>
        Private Function TcpConnect() As Boolean
            Dim NewCnn As System.Net.Sockets.TcpClient = Nothing
            Dim LcRes As IAsyncResult = Nothing

            Try
                If Me._TcpCnnData Is Nothing Then
                    ' Keine TCP-Verbindungsdaten. Abbruch
                    Me._Logger.AddError("Kein gültiges Verbindungsdatenobjekt!", KsStdHelper.GetSourceName(Me._instanceID))
                    Return False
                End If

                ' TCP-Verbindung aufbauen
                NewCnn = New System.Net.Sockets.TcpClient()
                With NewCnn
                    ' Standard-Zeiten setzen
                    .NoDelay = True
                    ' The TcpClient receive and send timeouts are taken from the connection data
                    ' in milliseconds.
                    .ReceiveTimeout = Me._TcpCnnData.TimeOutReceive
                    .SendTimeout = Me._TcpCnnData.TimeOutSend
                End With

                ' Connect mit Spezialbehandlung ausführen
                LcRes = Nothing
                ' The connect runs asynchronously so that it can be bounded by TimeOutConnect
                ' milliseconds instead of the socket's own connect timeout.
                LcRes = NewCnn.Client.BeginConnect(Me._TcpCnnData.Host, Me._TcpCnnData.Port, Nothing, Nothing)
                If Not LcRes.AsyncWaitHandle.WaitOne(Me._TcpCnnData.TimeOutConnect, False) Then
                    NewCnn.Client.EndConnect(LcRes)
                    Throw New ApplicationException("Keine Verbindung in der vorgegebenen Zeit möglich!")
                End If
                NewCnn.Client.EndConnect(LcRes)
                Me._Dx3ConnStartUTC = Date.UtcNow
                ' A far-future end date marks the connection as open. TcpDisconnect replaces it
                ' with the real end time.
                Me._Dx3ConnEndUTC = New Date(2100, 1, 1)

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Me._TcpRetCode = -99
                Me._TcpRetMsg = ex.Message

                ' After a failed connect, the placeholder start and end dates mark that no
                ' connection existed.
                Me._Dx3ConnStartUTC = New Date(1900, 1, 1)
                Me._Dx3ConnEndUTC = New Date(2100, 1, 1)

                ' Falls die Verbindung Fehgeschlagen sein sollte, dabei sichergehen, daß alles auch wirklich
                ' verworfen wurde ...
                Try
                    If NewCnn IsNot Nothing Then
                        ' Interne Trennung der TCP-Verbindung ...
                        Try
                            NewCnn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                        Catch ex2 As Exception
                            Me._Logger.AddError(ex2, KsStdHelper.GetSourceName(Me._instanceID & ".TcpShutdown"))
                        End Try
                        Try
                            NewCnn.Client.Disconnect(False)
                        Catch ex2 As Exception
                            Me._Logger.AddError(ex2, KsStdHelper.GetSourceName(Me._instanceID & ".TcpDisconnect"))
                        End Try
                        Try
                            NewCnn.Client.Close()
                        Catch ex2 As Exception
                            Me._Logger.AddError(ex2, KsStdHelper.GetSourceName(Me._instanceID & ".TcpSocketClose"))
                        End Try
                        Try
                            NewCnn.Close()
                        Catch ex2 As Exception
                            Me._Logger.AddError(ex2, KsStdHelper.GetSourceName(Me._instanceID & ".TcpClose"))
                        End Try

                        NewCnn = Nothing
                    End If
                Catch ex2 As Exception
                    Me._Logger.AddError(ex2, KsStdHelper.GetSourceName(Me._instanceID & ".ClearConn"))
                End Try

                Return False

            Finally
                ' NewCnn is only still set here after a successful connect, because the catch
                ' block clears it. The streams are therefore opened only for a live socket.
                If NewCnn IsNot Nothing Then
                    ' Einrichten der Objekte zum Einschreiben und Lesen
                    Me._TcpConn = NewCnn

                    ' Datenströme öffnen
                    If Not Me.TcpOpenStreams Then
                        ' Öffnen der Datenströme fehlgeschlagen ...
                        Me._Logger.AddError("Ein TCP/IP-Datenstrom konnte nicht geöffnet werden!", KsStdHelper.GetSourceName(Me._instanceID))
                        Me.TcpDisconnect()
                        TcpConnect = False
                        Me._Dx3WorkState = KsDex3ClientWorkStates.Initialised
                    Else
                        ' Alles erfolgreich geöffnet
                        Me._Dx3WorkState = KsDex3ClientWorkStates.TcpConnect
                        TcpConnect = True
                    End If
                End If
                Me.HandleConnectEvent()
            End Try

        End Function

        ''' <summary>
        ''' Klassenmethode zur Prüfung der verfügbaren Daten der Verbindung
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function TcpDataAvailable() As Boolean

            Try
                If Me._WorkStream Is Nothing Then
                    Return False
                End If

                If Me._Dx3DebugLog Then
                    ' Availability is read from the network stream beneath any SSL layer, so it
                    ' reports bytes pending on the socket.
                    If Me._NwStream.DataAvailable Then
                        Me._Logger.AddTrace("DEBUG: Daten verfügbar. Anzahl: " & Me._TcpConn.Available.ToString, _
                                            KsStdHelper.GetSourceName)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return Me._NwStream.DataAvailable
                End If

            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

#Region "Private SSL-Funktionen"

        ''' <summary>
        ''' Validieren des SSL-Server-Zertifikates
        ''' </summary>
        ''' <param name="Sender">Referenzobjekt für den Validierungsaufruf (nicht angewendet)</param>
        ''' <param name="Cert">Zertifikat des Servers zur Prüfung der Validierung</param>
        ''' <param name="Chain">Cert-Chain zur Prüfung der Validierung</param>
        ''' <param name="SslPolErr">Fehler der Validierungs-Prüfung</param>
        ''' <returns>TRUE, sofern validiert und akzeptiert werden kann, ansonsten FALSE</returns>
        ''' <remarks></remarks>
        Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As X509Certificate, _
                                               ByVal Chain As X509Chain, _
                                               ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
            Dim ErrTxt As String

            Try
                ' Only a certificate without any policy error is accepted. Every other case
                ' returns False after the error flags have been logged.
                If SslPolErr = System.Net.Security.SslPolicyErrors.None Then
                    ' Keine Fehlermeldung vorliegend, bestätigen
                    Return True
                End If

                ErrTxt = String.Empty
                ValidateSslServerCert = False

                ' Prüfen ob Kette fehlerhaft
                If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) = _
                            System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
                    ErrTxt &= "RemoteCertChainError | "
                End If
                If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) = _
                            System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
                    ErrTxt &= "RemoteCertNameMismatch | " & vbCrLf
                End If
                If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) = _
                            System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then
                    ErrTxt &= "RemoteCertNotAvailable | " & vbCrLf
                    ValidateSslServerCert = False
                End If
                Me._Logger.AddTrace(KsStdHelper.GetSourceName(Me._instanceID), ErrTxt)
            Catch ex As Exception
                Me._Logger.AddError(ex, KsStdHelper.GetSourceName(Me._instanceID))
                Return False
            End Try

        End Function

#End Region

#End Region

#Region "Dispose-Methoden (IDisposable-Implementierung)"

        Private disposedValue As Boolean

        ''' <summary>
        ''' Idle is the state before the first process. SendProcessHandler sets Working, and
        ''' ProcessAsyncResultHandler sets Ready.
        ''' </summary>
        Private Enum Dx3AsyncState

            Idle

            Working

            Ready

        End Enum

        ''' <summary>
        ''' Gibt mit TRUE an, daß Dispose aktiviert wurde und keine weiteren gleichzeitgen
        ''' Aufrufe zugelassen werden sollen
        ''' </summary>
        ''' <remarks></remarks>
        Private _Disposing As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' This is set first, so that DoDisposing is True at once. The ping, process, event and
            ' receive loops all check it and leave on their own.
            Me._Disposing = True
            If Not Me.disposedValue Then
                Dim FncName As String
                Dim StartTm As Date

                FncName = KsStdHelper.GetSourceName(Me._instanceID)
                Me._Disposing = True

                If disposing Then
                End If

                If Not Me.disposedValue Then
                    Me._Logger.AddTrace("Beginne das Abräumen der Instanz!", KsStdHelper.GetSourceName(Me._instanceID))
                End If

                ' The running process is told to abort before the threads are awaited. This gives
                ' the process thread a chance to end within the one-second wait.
                If Me._Dx3ThreadParam.PrcHandler IsNot Nothing Then
                    Try
                        Me._Dx3ThreadParam.PrcHandler.ProcessAbort = True
                    Catch ex As Exception
                    End Try
                End If

                ' Den Ping-Thread herumstellen, daß er mittels Abbruchvariable beendet wird
                If Me._PingThread IsNot Nothing Then
                    Try
                        StartTm = Date.UtcNow
                        ' Each thread gets up to 1 s to end by itself. After that it is aborted
                        ' and gets another second. A thread therefore costs Dispose at most about
                        ' 2 s.
                        Do
                            Threading.Thread.Sleep(10)
                        Loop While (Me._PingThread IsNot Nothing) And _
                                    Date.UtcNow.Subtract(StartTm).TotalMilliseconds <= 1000
                        If Me._PingThread IsNot Nothing Then
                            Me._Logger.AddSysMsg("Das asynchrone Pingen konnte nicht ínnerhalb 1 Sekunde beendet werden! " & _
                                                 "Versuche einen Abbruch", FncName)
                            Try
                                Me._PingThread.Abort()
                                StartTm = Date.UtcNow
                                Do
                                    Threading.Thread.Sleep(10)
                                Loop While (Me._PingThread IsNot Nothing) And _
                                            Date.UtcNow.Subtract(StartTm).TotalMilliseconds <= 1000
                                If Me._PingThread Is Nothing Then
                                    Me._Logger.AddSysMsg("Ping-Verarbeitung im zweiten Versuch angehalten!", FncName)
                                Else
                                    Me._Logger.AddSysMsg("Stop der Ping-Verarbeitung im zweiten Versuch fehlgeschlagen (Abbruch)!", FncName)
                                End If
                            Catch ex As Exception
                                Me._Logger.AddError(ex, FncName & ".StopThread2")
                            End Try
                        Else
                            Me._Logger.AddSysMsg("Ping-Verarbeitung angehalten!", FncName)
                        End If
                    Catch ex As Exception
                        Me._Logger.AddError(ex, FncName & ".StopThread")
                    End Try
                End If

                ' Die Verarbeitungs-Thread herumstellen, daß er mittels Abbruchvariable beendet wird
                If (Me._MyThread IsNot Nothing) Then
                    Try
                        StartTm = Date.UtcNow
                        Do
                            Threading.Thread.Sleep(10)
                        Loop While (Me._MyThread IsNot Nothing) And _
                                    Date.UtcNow.Subtract(StartTm).TotalMilliseconds <= 1000
                        If Me._MyThread IsNot Nothing Then
                            Me._Logger.AddSysMsg("Die asynchrone Verarbeitung konnte nicht ínnerhalb 1 Sekunde beendet werden! " & _
                                                 "Versuche einen Abbruch", FncName)
                            Try
                                Me._MyThread.Abort()
                                StartTm = Date.UtcNow
                                Do
                                    Threading.Thread.Sleep(10)
                                Loop While (Me._MyThread IsNot Nothing) And _
                                            Date.UtcNow.Subtract(StartTm).TotalMilliseconds <= 1000
                                If Me._MyThread Is Nothing Then
                                    Me._Logger.AddSysMsg("DEX3-Client im zweiten Versuch angehalten!", FncName)
                                Else
                                    Me._Logger.AddSysMsg("Stop des DEX3-Clients im zweiten Versuch fehlgeschlagen (Abbruch)!", FncName)
                                End If
                            Catch ex As Exception
                                Me._Logger.AddError(ex, FncName & ".StopThread2")
                            End Try
                        Else
                            Me._Logger.AddSysMsg("DEX3-Client angehalten!", FncName)
                        End If
                    Catch ex As Exception
                        Me._Logger.AddError(ex, FncName & ".StopThread")
                    End Try
                End If

                ' TCP-Verbindung abräumen
                Me.TcpDisconnect(False)

                ' Die Ereignis-Thread herumstellen, daß er mittels Abbruchvariable beendet wird
                If (Me._MyEventThread IsNot Nothing) Then
                    Try
                        StartTm = Date.UtcNow
                        Do
                            Threading.Thread.Sleep(10)
                        Loop While (Me._MyEventThread IsNot Nothing) And _
                                    Date.UtcNow.Subtract(StartTm).TotalMilliseconds <= 1000
                        If Me._MyEventThread IsNot Nothing Then
                            Me._Logger.AddSysMsg("Die Ereignsiverarbeitung konnte nicht ínnerhalb 1 Sekunde beendet werden! " & _
                                                 "Versuche einen Abbruch", FncName)
                            Try
                                Me._MyEventThread.Abort()
                                StartTm = Date.UtcNow
                                Do
                                    Threading.Thread.Sleep(10)
                                Loop While (Me._MyEventThread IsNot Nothing) And _
                                            Date.UtcNow.Subtract(StartTm).TotalMilliseconds <= 1000
                                If Me._MyEventThread Is Nothing Then
                                    Me._Logger.AddSysMsg("Ereignisverarbeitung im zweiten Versuch angehalten!", FncName)
                                Else
                                    Me._Logger.AddSysMsg("Stop der Ereignisverarbeitung im zweiten Versuch fehlgeschlagen (Abbruch)!", FncName)
                                End If
                            Catch ex As Exception
                                Me._Logger.AddError(ex, FncName & ".StopEvtThread2")
                            End Try
                        Else
                            Me._Logger.AddSysMsg("Ereignisverarbeitung angehalten!", FncName)
                        End If
                    Catch ex As Exception
                        Me._Logger.AddError(ex, FncName & ".StopEvtThread")
                    End Try
                End If

                ' Verzeichnis der temporären Dateien des DEX-3-Clients entsorgen
                If Not String.IsNullOrEmpty(Me._TmpPathSubDir) Then
                    Dim TmpPath As String

                    TmpPath = System.IO.Path.GetTempPath.Trim(System.IO.Path.DirectorySeparatorChar) & _
                                    System.IO.Path.DirectorySeparatorChar & Me._TmpPathSubDir
                    Try
                        Dim DirObj As DirectoryInfo = New DirectoryInfo(TmpPath)
                        If DirObj.Exists Then
                            DirObj.Delete(True)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            End If
            ' disposedValue is set even on a repeated call. The Not disposedValue test above makes
            ' the cleanup run only once.
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in dispose(disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Public ReadOnly Property IsDisposing() As Boolean
            Get
                Return Me._Disposing
            End Get
        End Property

        ''' <summary>
        ''' This is True from the first line of Dispose onward. All start and loop checks use it to
        ''' refuse new work.
        ''' </summary>
        Public ReadOnly Property DoDisposing() As Boolean
            Get
                Return Me._Disposing Or Me.disposedValue
            End Get
        End Property

#End Region

    End Class

End Namespace
