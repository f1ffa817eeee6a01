Imports System.Net.Security
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports ObleZa.Common.Server.HTTPv2
Imports ObleZa.Common.Server.Http

Namespace HTTPv2

    ''' <summary>
    ''' Hauptserver-Komponente
    ''' </summary>
    Public Class KsHttpServer_R03
        Implements IDisposable

#Region "private variables ..."

        ''' <summary>
        ''' Serverthread stoppen
        ''' </summary>
        Private _StopWork As Boolean = False

        ''' <summary>
        ''' Serverthread
        ''' </summary>
        Private _MyThread As System.Threading.Thread

        ''' <summary>
        ''' Loggingkomponente
        ''' </summary>
        Private _Logger As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper

        ''' <summary>
        ''' Listenerkomponente
        ''' </summary>
        Private _Listener As KsSvrTcpListener

        ''' <summary>
        ''' IP-Adresse, auf der zu hören ist
        ''' </summary>
        Private _LstnIP As String = String.Empty

        ''' <summary>
        ''' Port, auf der zu hören ist
        ''' </summary>
        Private _LstnPrt As Integer = 0

        ''' <summary>
        ''' SSL-Modus, im dem gehört wird
        ''' </summary>
        Private _LstnSSL As Boolean = False

        ''' <summary>
        ''' Instanzbezeichnung
        ''' </summary>
        Private _InstanceID As String = String.Empty

        ''' <summary>
        ''' Filename der Konfigurationsdatei
        ''' </summary>
        Private _ConfigFile As String = String.Empty

        ''' <summary>
        ''' Zeitpunkt, als der Konfiguration das letzte mal beschrieben wurde -> UTC
        ''' </summary>
        Private _ConfigLastRead As DateTime

        ''' <summary>
        ''' Fileobject zur Konfigurationsdatei um Änderungen zu erkennen
        ''' </summary>
        Private _ConfigFleObj As System.IO.FileInfo

        ''' <summary>
        ''' Aktuelle Aktion, die ausgeführt wird
        ''' </summary>
        Private _CrntActn As String = String.Empty

        ''' <summary>
        ''' WorkerFactory
        ''' </summary>
        Private _WorkerFact As IKsHttp2WorkerFactory

#End Region

        ''' <summary>
        ''' Konfiguration
        ''' </summary>
        Private _Settings As KsSvrHttpSvrConfig

#Region "Standardfunktionen"


        ''' <summary>
        ''' Anzeigen, ob der Kommunikationsserver arbeitet
        ''' </summary>
        Public ReadOnly Property IsWorking() As Boolean
            Get
                ' Reads as not working once DoWork has cleared _MyThread. This includes a loop
                ' that ended on a failed check, while a stop request sets _StopWork and keeps it
                ' set.
                Return (Not _MyThread Is Nothing) And _
                       Not _StopWork And _
                       Not (Me.IsDisposed Or Me.IsDisposing)
            End Get
        End Property

        ''' <summary>
        ''' Must be set before Start. DoWork starts the factory if it is not already working.
        ''' </summary>
        Public Property WorkerFactory As IKsHttp2WorkerFactory
            Get
                Return _WorkerFact
            End Get
            Set(value As IKsHttp2WorkerFactory)
                _WorkerFact = value
            End Set
        End Property

        ''' <summary>
        ''' Kommunikationsserver ohne Konfigfile starten
        ''' </summary>
        Public Function [Start]() As Boolean

            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                ' Needs _Settings and a worker factory set beforehand. True only means the thread
                ' was launched. A failing listener or factory inside DoWork ends the thread and
                ' shows up only in the log and in IsWorking.
                Start = True
                ' Nicht im Disposing- oder Disposed-Status starten
                If Me.IsDisposing Or Me.IsDisposed Then
                    Return False
                End If
                ' Nicht starten, wenn ein Stop initiiert wird
                If _StopWork Then
                    _Logger.AddTraceEntry(sSrc + "Can not start. Stop is requested!")
                    Return False
                End If
                ' Nicht starten wenn der Server arbeitet
                If Me.IsWorking Then
                    _Logger.AddTraceEntry(sSrc + "Can not start. Server is allready working!")
                    Return False
                End If
                'Prüfen, ob ein Settingsobjekt existiert - hier ist ein Konfiguriertes vorausssetzung
                If _Settings Is Nothing Then
                    _Logger.AddTraceEntry(sSrc + "Can not start. NO CONFIG-OBJECT")
                    Return False
                End If
                ' Prüfen, ob ein Workerobjekt existiert
                If _WorkerFact Is Nothing Then
                    _Logger.AddTraceEntry(sSrc + "Can not start. NO WORKERFACTORY")
                    Return False
                End If
                ' Starten des Servers
                _CrntActn = "Start Server ..."
                _MyThread = New System.Threading.Thread(AddressOf DoWork)
                ' Runs as a background thread so a running server does not keep the process alive.
                _MyThread.IsBackground = True
                _MyThread.Start()
            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Start = False
            End Try

        End Function

        ''' <summary>
        ''' Kommunikationsserver starten init aus Configfile
        ''' </summary>
        ''' <param name="CnfFile">Konfigfile</param>
        Public Function Start(ByVal CnfFile As String) As Boolean

            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                Start = True
                ' Nicht im Disposing- oder Disposed-Status starten
                If Me.IsDisposing Or Me.IsDisposed Then
                    Return False
                End If
                ' Nicht starten, wenn ein Stop initiiert wird
                If _StopWork Then
                    _Logger.AddTraceEntry(sSrc + "Can not start. Stop is requested!")
                    Return False
                End If
                ' Nicht starten wenn der Server arbeitet
                If Me.IsWorking Then
                    _Logger.AddTraceEntry(sSrc + "Can not start. Server is allready working!")
                    Return False
                End If
                ' Prüfen, ob ein Config-File existiert
                _ConfigFleObj = New System.IO.FileInfo(CnfFile)
                If Not _ConfigFleObj.Exists Then
                    _Logger.AddTraceEntry(sSrc + "Configfile """ + CnfFile + """ not found - abort serverstart!")
                    Return False
                End If

                'Config file aus CnfFile lesen und in _Settings eintragen aus KsSvrHttpSvrConfig erstellen ...

                _Settings = New KsSvrHttpSvrConfig(CnfFile)
                If Not _Settings.ReadData Then
                    _Logger.AddTraceEntry(sSrc + "Configfile """ + CnfFile + """ not read - abort serverstart!")
                    Return False
                End If

                ' Starten des Servers
                Start = Me.Start()
            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Start = False
            End Try

        End Function


        ''' <summary>
        ''' Kommunikationserver starten -> WCF aufruf
        ''' </summary>
        Public Function [Start](ByVal Args() As String) As Boolean
            ' This overload always returns False and starts nothing.
            Return False
        End Function

        ''' <summary>
        ''' Kommunikationsserver anhalten
        ''' </summary>
        Public Function [Stop]() As Boolean

            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                [Stop] = True
                ' Serverthread beenden
                If Not _MyThread Is Nothing Then
                    _CrntActn = "Stoping server-thread!"
                    Try
                        ' The wait polls in 10 ms steps. DoWork sets _MyThread to Nothing when it
                        ' leaves its loop, and that ends the wait. After 1 second the thread is
                        ' aborted and given another second, so Stop can block for about 2 seconds
                        ' in all.
                        _StopWork = True
                        Dim dCrnt As DateTime = DateTime.UtcNow
                        Do
                            System.Threading.Thread.Sleep(10)
                        Loop While Not (_MyThread Is Nothing Or DateTime.UtcNow.Subtract(dCrnt).TotalMilliseconds > 1000)
                        If Not _MyThread Is Nothing Then
                            _Logger.AddTraceEntryHTTP(sSrc + "Can't stop thread after 1 second! Try to abort!")
                            Try
                                _MyThread.Abort()
                                dCrnt = DateTime.UtcNow
                                Do
                                    System.Threading.Thread.Sleep(10)
                                Loop While Not (_MyThread Is Nothing Or DateTime.UtcNow.Subtract(dCrnt).TotalMilliseconds > 1000)
                                If _MyThread Is Nothing Then
                                    _Logger.AddTraceEntryHTTP(sSrc + "Server stopped at second try!")
                                Else
                                    _Logger.AddTraceEntryHTTP(sSrc + "Not able to stop server at second try (abort!)!")
                                    ' The abort path failed. Stop reports False but still disposes
                                    ' the listener, the factory and the settings below.
                                    [Stop] = False
                                End If
                            Catch ex As Exception
                                _Logger.AddErrorEntry(sSrc, ex)
                                [Stop] = False
                            End Try
                        Else
                            _Logger.AddTraceEntryHTTP(sSrc + "server stopped!")
                        End If
                    Catch ex As Exception
                        _Logger.AddErrorEntry(sSrc, ex)
                        [Stop] = False
                    End Try
                End If

                ' Listener beenden
                If Not _Listener Is Nothing Then
                    _Listener.Dispose()
                    _Logger.AddTraceEntryHTTP(sSrc + "TCP-Listener disposed")
                End If

                ' WorkerFactory stoppen
                If Not _WorkerFact Is Nothing Then
                    If Not _WorkerFact.Stop Then
                        _Logger.AddTraceEntryHTTP(sSrc + "Couldn't stop workerfactory!")
                    Else
                        _Logger.AddTraceEntryHTTP(sSrc + "Workerfactory stopped")
                    End If
                End If

                ' Settings dispsen
                If Not _Settings Is Nothing Then
                    _Settings.Dispose()
                    _Settings = Nothing
                    _Logger.AddTraceEntryHTTP(sSrc + "Serverconfiguration disposed")
                End If

            Catch ex As Exception
                [Stop] = False
                _Logger.AddErrorEntry(sSrc, ex)
            End Try

        End Function

        ''' <summary>
        ''' Kommunikationsserver beenden laut WCF
        ''' </summary>
        Public Function Kill() As Boolean
            ' Kill behaves exactly like Stop.
            Return [Stop]()
        End Function

#End Region

#Region "Worker-Funktionen ..."

        ''' <summary>
        ''' Aktion des Threads/Server
        ''' </summary>
        Private Sub DoWork()

            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "

            Dim HadWorked As Boolean

            Try
                ' Prüfen, ob der Workerfact vorhanden ist
                If _WorkerFact Is Nothing Then
                    _Logger.AddErrorEntry(sSrc, New ApplicationException("No workerfactory available!"))
                    Exit Try
                End If

                ' Server anhalten, wenn der Workerfact nicht arbeitet
                If Not _WorkerFact.IsWorking Then
                    If Not _WorkerFact.Start Then
                        _Logger.AddErrorEntry(sSrc, New ApplicationException("Can not start workerfactory - Start server is aborted!"))
                        Exit Try
                    End If
                End If

                ' Listener vorbereiten und starten
                _LstnIP = _Settings.MainLocalIP
                _LstnPrt = _Settings.MainLocalPort
                _LstnSSL = _Settings.MainUseSSL
                If Not _Listener Is Nothing Then
                    _Listener.Dispose()
                End If
                _Listener = New KsSvrTcpListener(_Settings.MainLogger, System.Net.IPAddress.Parse(_LstnIP), _LstnPrt, _LstnSSL)
                If Not _Listener.Start Then
                    _Logger.AddErrorEntry(sSrc, New ApplicationException("Can not start listener - Start server is aborted!"))
                    Exit Try
                End If

                ' loop, bis Events dies erfordern
                HadWorked = False
                ' Each pass first accepts pending connections, then checks the listener, the
                ' configuration and the factory, in that order. A check that returns False ends
                ' the loop and with it the server. During stop or dispose the checks return True,
                ' so the loop condition on _StopWork ends the loop instead.
                Do
                    HadWorked = False
                    _CrntActn = "Waiting..."

                    ' Check für neue Verbindung -> Behandlung ...
                    CheckForNewConns(_WorkerFact, HadWorked)

                    ' Check Zustand des Listeners
                    If Not CheckListener(HadWorked) Then Exit Do

                    ' Check Zustand und Änderung der Config ...
                    If Not CheckConfig(HadWorked) Then Exit Do

                    ' Zustand der WorkerFactory prüfen und herstellen
                    If Not CheckWorkerFact(HadWorked) Then Exit Do

                    ' Prüfen, ob warten nötig ist
                    If Not HadWorked Then
                        System.Threading.Thread.Sleep(_Settings.ServerLoopInterval)
                    End If
                Loop While Not _StopWork

            Catch ex2 As Exception
                _Logger.AddErrorEntry(sSrc, ex2)
            End Try

            ' Clearing the field is the signal that Stop, Dispose and IsWorking wait for.
            _MyThread = Nothing

        End Sub

        ''' <summary>
        ''' Pürfen, ob Config-File aktualisiert werden muss
        ''' </summary>
        Private Function CheckConfig(ByRef HadWorked As Boolean) As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "

            Try
                CheckConfig = True

                ' Nicht beenden/trennen/prüfen während der Client disposed wird
                If Me.IsDisposing Or _
                   Me.IsDisposed Or _
                   _StopWork Then
                    Return True
                End If

                _CrntActn = "Check config. state ..."

                ' Ist die Konfiguration korrekt?
                If _Settings Is Nothing Then
                    ' Die Konfig sollte da sein!!!!
                    _Logger.AddTraceEntry(sSrc + "STOP SERVER!!! -> LOST configuratioobject!")
                    Return False
                End If

                ' Ist die Konfiguration noch nicht disposed?
                If _Settings.IsDisposed Then
                    ' Die Konfig sollte nicht schon dispsed sein!!!!
                    _Logger.AddTraceEntry(sSrc + "STOP SERVER!!! -> DISPOSED configuratioobject!")
                    Return False
                End If

                ' Prüfen, ob die Konfigdatei sich geändert hat 
                ' und ggf. Konfig neu einlesen ...

                ' Feststellen, ob der Configfile existiert
                _ConfigFleObj.Refresh()
                If _ConfigFleObj.Exists = False Then
                    _Logger.AddErrorEntry(sSrc, New ApplicationException("Configfile not available anymore!"))
                    Return False
                End If

                ' Prüfen, ob sich der Konfigfile geändert hat ...
                If _ConfigFleObj.LastWriteTimeUtc > _ConfigLastRead Then

                    ' Neue Konfiguration einlesen  ...
                    If _Settings.ReadData Then

                        ' Zeitpunkt des Einlesens aktualisieren
                        _ConfigLastRead = DateTime.UtcNow

                        ' Kopieren der relevanten Werte ...
                        Dim szLstnIP As String = _Settings.MainLocalIP
                        Dim szLstnPrt As Integer = _Settings.MainLocalPort
                        Dim bLstnSSL As Boolean = _Settings.MainUseSSL

                        ' Prüfen, ob Einstellungen, die Auswirkung auf den Server haben
                        ' geändert wurden
                        If (szLstnIP <> _LstnIP) Or _
                           (szLstnPrt <> _LstnPrt) Or _
                           (bLstnSSL <> _LstnSSL) Then
                            ' Ziele aktualisieren
                            _LstnIP = szLstnIP
                            _LstnPrt = szLstnPrt
                            _LstnSSL = bLstnSSL

                            'listener neu starten
                            Me.RestartListener()

                        End If
                    Else
                        ' Konfiguration hat sich geändert,
                        ' kann aber nicht neu eingelesen werden.
                        _Logger.AddTraceEntry(sSrc + "Can not read config-file!")
                        ' A file that changed but cannot be read stops the server instead of
                        ' running on with the old values.
                        Return False
                    End If
                End If

            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Arbeitsstatus Workerfactory prüfen und ggf rekonstruieren
        ''' </summary>
        Private Function CheckWorkerFact(ByRef HadWorked As Boolean) As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "

            Try
                CheckWorkerFact = True

                ' Nicht beenden/trennen/prüfen während der Client disposed wird
                If Me.IsDisposing Or _
                   Me.IsDisposed Or _
                   _StopWork Then
                    Return True
                End If

                _CrntActn = "Check workerfactory state ..."

                ' Ist das Workerfact korrekt?
                If _WorkerFact Is Nothing Then
                    ' Die Workerfactory sollte da sein!!!!
                    _Logger.AddTraceEntryHTTP(sSrc + "STOP SERVER!!! -> LOST workerfactory!")
                    Return False
                End If

                ' Ist das Workerfact richtig gestartet?
                If Not _WorkerFact.IsWorking Then
                    ' Die Workerfactory scheint gestoppt zu sein - versuchen, erneut zu starten!!!!
                    _Logger.AddTraceEntryHTTP(sSrc + "Workerfactory not working. Try to restart ...")
                    ' Counts as work so the loop does not sleep after a restart attempt. If the
                    ' restart fails, the server stops.
                    HadWorked = True
                    If Not _WorkerFact.Start Then
                        ' Die Workerfactory kann nicht gestartet werden - Server stoppen
                        _Logger.AddTraceEntryHTTP(sSrc + "STOP SERVER!!! -> RESTART workerfactory FAILED!")
                        Return False
                    Else
                        _Logger.AddTraceEntryHTTP(sSrc + "Workerfactory RESTARTED!")
                    End If
                End If

            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Arbeitsstatus des Servers prüfen und ggf rekonstruieren
        ''' </summary>
        Private Function CheckListener(ByRef HadWorked As Boolean) As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "

            Try
                CheckListener = True

                ' Nicht beenden/trennen/prüfen während der Client disposed wird
                If Me.IsDisposing Or _
                   Me.IsDisposed Or _
                   _StopWork Then
                    Return True
                End If

                _CrntActn = "Check listener ..."

                ' Ist der Listener richtig gestarten?
                If _Listener.IsDisposed Then
                    ' Listener ist vernichtet und wird neu erzeugt ...
                    HadWorked = True
                    _Listener = Nothing
                    _Listener = New KsSvrTcpListener(_Settings.MainLogger, _
                                                     System.Net.IPAddress.Parse(_LstnIP), _LstnPrt, _LstnSSL)
                    If Not _Listener.Start Then
                        _Logger.AddErrorEntry(sSrc, New ApplicationException("Can not start disposed listener!"))
                        Return False
                    Else
                        _Logger.AddTraceEntryHTTP(sSrc + "Listener restarted!")
                    End If
                ElseIf Not _Listener.IsWorking Then
                    ' Listener scheint gestoppt zu sein
                    _Logger.AddTraceEntryHTTP(sSrc + "Listener is not working. Try to restart!")
                    HadWorked = True
                    _Listener.Dispose()
                    _Listener = Nothing
                    _Listener = New KsSvrTcpListener(_Settings.MainLogger, _
                                                     System.Net.IPAddress.Parse(_Settings.MainLocalIP), _
                                                     _Settings.MainLocalPort, _Settings.MainUseSSL)
                    If Not _Listener.Start Then
                        _Logger.AddErrorEntry(sSrc, New ApplicationException("Can not start listener which stopped before!"))
                        Return False
                    Else
                        _Logger.AddTraceEntryHTTP(sSrc + "Listener restarted!")
                    End If
                End If

            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Überprüfen, ob es neue Verbindungen gibt
        ''' </summary>
        Private Function CheckForNewConns(Fact As IKsHttp2WorkerFactory, ByRef HadWorked As Boolean) As Boolean

            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "

            Try
                CheckForNewConns = True

                ' Nicht während disposing oder disposed abarbeiten
                If Me.IsDisposing Or _
                   Me.IsDisposed Or _
                   _StopWork Then
                    Return True
                End If

                ' Workerfactory nicht vorhanden?
                If Fact Is Nothing Then
                    _Logger.AddTraceEntryHTTP(sSrc + "No workerfactory!!!")
                    Return False
                End If

                ' Authentifizierung im Workerfactory ...
                Dim tcpCltConn As System.Net.Sockets.TcpClient = Nothing
                ' Takes every pending connection in one pass, and leaves early once a stop or
                ' dispose begins.
                Do While _Listener.GetNextConnection(tcpCltConn) And Not (Me.IsDisposed Or Me.IsDisposing Or _StopWork)
                    HadWorked = True
                    _CrntActn = "Create worker"
                    ' The listener's SSL mode is passed on with each connection. If no worker is
                    ' created, both endpoints are logged and any remaining connections wait for
                    ' the next pass.
                    If Not Fact.CreateWorker(tcpCltConn, _Listener.UseSSL) Then
                        Dim szREP As String = tcpCltConn.Client.RemoteEndPoint.ToString
                        Dim szLEP As String = tcpCltConn.Client.LocalEndPoint.ToString
                        _Logger.AddTraceEntryHTTP(sSrc + "No worker created! (LEP - " + szLEP + " // REP - " + szREP + " // SSL - " + _Listener.UseSSL.ToString + ")")
                        Exit Do
                    End If
                Loop

            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Listener rekonstruieren wenn keine verbinung möglich ist
        ''' </summary>
        Private Function RestartListener() As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "

            Try
                RestartListener = True

                ' Nicht während disposing oder disposed abarbeiten
                If Me.IsDisposing Or _
                   Me.IsDisposed Or _
                   _StopWork Then
                    Return True
                End If

                _CrntActn = "Restart listener ..."

                ' Listener neu erzeugen....
                ' bestehende Instanz freigeben....
                If _Listener.IsDisposed Then
                    _Listener = Nothing
                Else
                    ' Aufräumen ....
                    _Listener.Dispose()
                    _Listener = Nothing
                End If

                ' Neue Erzeugen und starten
                _Listener = New KsSvrTcpListener(_Settings.MainLogger, _
                                                 System.Net.IPAddress.Parse(_LstnIP), _LstnPrt, _LstnSSL)
                If Not _Listener.Start Then
                    _Logger.AddErrorEntry(sSrc, New ApplicationException("Can not RESTART listener!"))
                    Return False
                Else
                    _Logger.AddTraceEntryHTTP(sSrc + "Listener RESTARTED!")
                End If

            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

#End Region

#Region "Disposable implementation ..."

        Private disposedValue As Boolean = False

        Private _Disposing As Boolean = False

        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Set before the check so the Check functions in the loop return early while disposal
            ' is in progress.
            _Disposing = True
            If Not Me.disposedValue Then
                Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
                _Logger.AddTraceEntry(sSrc + "Start dispose serviceworker """ + _InstanceID + """")
                If disposing Then
                End If

                ' Serverthread stoppen
                If Not _MyThread Is Nothing Then
                    Try
                        _StopWork = True
                        Dim dCrnt As DateTime = DateTime.UtcNow
                        Do
                            System.Threading.Thread.Sleep(10)
                        Loop While Not (_MyThread Is Nothing Or DateTime.UtcNow.Subtract(dCrnt).TotalMilliseconds > 1000)
                        If Not _MyThread Is Nothing Then
                            _Logger.AddTraceEntry(sSrc + "Can't stop thread after 1 second! Try to abort!")
                            Try
                                _MyThread.Abort()
                                dCrnt = DateTime.UtcNow
                                Do
                                    System.Threading.Thread.Sleep(10)
                                Loop While Not (_MyThread Is Nothing Or DateTime.UtcNow.Subtract(dCrnt).TotalMilliseconds > 1000)
                                If _MyThread Is Nothing Then
                                    _Logger.AddTraceEntry(sSrc + "Thread stopped (aborted!) at second try!")
                                Else
                                    _Logger.AddTraceEntry(sSrc + "Not able to stop thread at second try (abort!)!")
                                End If
                            Catch ex As Exception
                                _Logger.AddErrorEntry(sSrc, ex)
                            End Try
                        Else
                            _Logger.AddTraceEntry(sSrc + "Thread stopped")
                        End If
                    Catch ex As Exception
                        _Logger.AddErrorEntry(sSrc, ex)
                    End Try
                End If

                ' Listener beenden
                If Not _Listener Is Nothing Then
                    _Listener.Dispose()
                End If

                ' WorkerFactory stoppen
                If Not _WorkerFact Is Nothing Then
                    ' Dispose disposes the factory, while Stop only stops it.
                    _WorkerFact.Dispose()
                End If

                ' Freigabe der nicht-verwalteten Ressourenc
                _Logger.AddTraceEntry(sSrc + "Server """ + Me._InstanceID + """ is disposed")
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Dieser Code wird von Visual Basic hinzugefügt, um Dispose() korrekt zu implementieren.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Löschen Sie diesen Code nicht. Fügen Sie oben Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Public ReadOnly Property IsDisposing() As Boolean
            Get
                Return _Disposing
            End Get
        End Property

#End Region

    End Class

End Namespace
