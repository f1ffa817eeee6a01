' Serves one accepted TCP connection as a DEX broadcast endpoint on its own worker thread. The
' constructor parks the instance in a shared dictionary of free broadcasters, keyed by the remote
' endpoint. DoWork then optionally wraps the socket in TLS and loops, mostly answering client
' telegrams and, once connected, sending requests that other threads queued through AddRequest,
' plus heartbeats when the connection is idle. Of the client telegrams, dex_connect attaches the
' instance to a control channel found in the ConnectionDict map and takes it off the free list,
' and dex_disconn ends the session. In synchronous mode each sent request except dex_heartbeat is
' followed by a wait for the client's answer. Socket failures drop the client and mark the
' connection broken, and Stop sets StopWork and waits a bounded time for the thread to finish.
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Sockets
Imports System.Threading
Imports System.Collections.Generic
Imports System.Text

Imports System.Net.Security
Imports System.Security.Authentication

Namespace DEX
#Region "DexBroadCast"
    ''' <summary>
    ''' Klasse fuer Broadcast Endpunkte zu Dex-Verbindungen mit Kontrollkanal
    ''' </summary>
    Public Class KsDexBroadCast
        Inherits KsSvrThreadWrapperBase

#Region "Members"
        ''' <summary>
        ''' Read by both work loops and by every inner read loop as the cooperative stop signal; it
        ''' is set through the StopWork property and by Stop, and DoWork itself never resets it.
        ''' </summary>
        Private _StopWork As Boolean = False
        ' Flag zum Abbruch der Arbeitsmethode

        Private _DataQueue As Queue(Of KsDexRequest) = New Queue(Of KsDexRequest)
        ' Container fuer Request

        Private _TcpClient As TcpClient
        ' TcpClient als Zugriffspunkt zur Kommunikation
        Private _Enc As Encoding = Encoding.GetEncoding(1252)
        ' Zeichenstring Kodierung

        Private _LastExcpt As Exception
        ' Merker der letzen aufgefangenen Exception
        Private _BytesSent As Int64
        ' Merker fuer die Anzahl der im Berechnungszeitraum (Session) versendeten Bytes
        Private _BytesRec As Int64
        ' Merker fuer die Anzahl der im Berechnungszeitraum (Session) empfangenen Bytes

        Private _AdressIP As String = String.Empty
        ' Merker fuer die Adresse des TCPClients

        Private _ConnID As String = String.Empty
        ' Verbindungs ID, die der Nutzer als Zugriffspunkt fuer weitere Verbindungsabsprachen nutzt
        Private _UserID As String = String.Empty
        ' Kennung des angemeldete (registrierten) Nutzers
        Private _BrokenConn As Boolean
        ' Merker fuer einen gestoerten Verbindungszustand

        Private _LastActionTime As Date
        'Merker fuer den Zeitpunkt der letzten Aktivitaet
        Private _ServerType As String = GblValues.ServerVersDEX
        ' Kennung von Typ und Version des Servers

        Private _InitializedAt As Date = Now
        ' Erzeugungszeit
        Private _StoppedAt As Date = New Date(1900, 1, 1, 0, 0, 0, 0)
        ' Terminierungszeit

        Private _Logger As KsTcpSvrCommLogWrapper
        ' Loggerinstanz zur Prozessdokumentation
        Private _Params As KsSvrConnParams
        ' Parameter zur Verbindungsbehandlung

        Private _ExtReq As KsDexRequest = Nothing
        ' Aktuell abzufertigende Request
        Private _ExtResp As KsDexResponse = Nothing
        ' Zuordnung der externen Response

        Private _Connected As Boolean = False
        ' Flag fuer eine etablierte DEX-Session auf Broadcastbasis

        Private _ChannelDict As Dictionary(Of String, KsDexControlChannel)
        ' Merker für die referenz auf die Kontrollkanal-Verbindungen (für Verbindungs-Kontrolle und Sende-Daten)
        Private _BrdCstChnls As Dictionary(Of String, KsDexBroadCast)
        ' Merker für eine Liste von freien Broadcast ohne erfolgte Anmeldung

        Private _X509Cert As X509Certificate2 = Nothing
        ' Ein mgl. Zertifikat
        Private _TotalValues As KsTcpTotalValues
        ' Verknuepfung zur Behandlung der Total-Values
        Private _ConnStreamer As KsStreamlogger = Nothing
        ' Streamlogger zur Protokollierung der Connection-Daten
#End Region

#Region "Events"
        ''' <summary>
        ''' Ereignis, welches das Durchreichen von verbindungsbezogenen Events nach "oben" gestattet
        ''' </summary>
        Public Event ConnectionEvent As KsSvrConnEventHandler
        ''' <summary>
        ''' Ereignis zum Anhaengen an einen Kontrollkanal (intern behandelt)
        ''' </summary>
        Public Event AttachToControlChannel As KsDexAttachToCtrlChnlEventHandler
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Registers the connection as a free broadcaster under its remote endpoint. It stays free
        ''' until a dex_connect attaches it to a control channel. The caller sets ConnectionDict, and
        ''' X509Cert and TotalValueHandler where it uses them, then starts the worker thread with
        ''' Start(True).
        ''' </summary>
        Public Sub New(ByVal ConnParams As KsSvrConnParams, ByVal Client As TcpClient, ByVal FreeBroadCastDict As Dictionary(Of String, KsDexBroadCast), ByVal LogFiles As IKsDexLogger, ByVal Worker As IKsDexWorker, _
                        ByVal ThreadLogFileName As String, ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)
            ' Konstruktor

            MyBase.New(True, "Broad@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            Me._Params = ConnParams
            ' The free-broadcaster dictionary is shared with the caller, and DoWork later locks
            ' this same instance when it removes the entry after a successful dex_connect.
            Me._BrdCstChnls = FreeBroadCastDict
            Me._TcpClient = Client
            ' Client
            Me._AdressIP = Me._TcpClient.Client.RemoteEndPoint.ToString
            ' The wrapper is built around the injected IKsDexLogger, and every trace, traffic,
            ' data and timing entry written by DoWork goes through it.
            Me._Logger = New KsTcpSvrCommLogWrapper(LogFiles)
            ' Logger festlegen
            Me._LastActionTime = Now

            ' Dictionary.Add throws when the endpoint key already exists, so a second instance for
            ' the same remote endpoint fails in its constructor; the entry stays in the map until
            ' a successful dex_connect removes it.
            Me._BrdCstChnls.Add(Me._AdressIP, Me)
            ' Referenz in der globalen Liste freier Broadcast-Kanaele

            If StreamerUse = True Then Me._ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen) ' Streamlogger festlegen
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' True while a client is attached; DoWork sets the field to Nothing when the socket breaks
        ''' and in its final cleanup, so this turns False after a failure or after termination.
        ''' </summary>
        Public ReadOnly Property HasTcpClient As Boolean
            ' Auskunft, ob ein TcpClient zugewiesen ist
            Get
                Return Not (Me._TcpClient Is Nothing)
            End Get
        End Property
        Public Property TcpClient As TcpClient
            ' Der Zugriffspunkt des TcpClients zum Socket.
            ' Frueher war er Readonly (selbst instanziiert)
            Get
                Return Me._TcpClient
            End Get
            Set(ByVal Value As TcpClient)
                ' Assignment only takes effect while no client is held; a second assignment is
                ' silently ignored, so the client of a running connection cannot be swapped this
                ' way.
                If Me._TcpClient Is Nothing Then
                    Me._TcpClient = Value
                    ' Set

                    Try
                        ' When RemoteEndPoint cannot be read or is Nothing, the resulting
                        ' exception is swallowed and AdressIP keeps its previous value.
                        Me._AdressIP = Me._TcpClient.Client.RemoteEndPoint.ToString
                        ' Adresse
                    Catch ex As Exception
                        ' Nix tun
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Holds the exception that broke the connection, set by both catch handlers of the work
        ''' loop and by the outer handler of DoWork; it is never cleared, so it keeps reporting the
        ''' last failure.
        ''' </summary>
        Public ReadOnly Property LastException() As Exception
            ' Zugriff auf die letzte aufgefangene Exception
            Get
                Return Me._LastExcpt
            End Get
        End Property

        Public ReadOnly Property HasLastExcpt() As Boolean
            ' Auskunft, ob eine Exception vorliegt
            Get
                Return Not (Me._LastExcpt Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Counts the full length of every telegram written by this instance, both responses and
        ''' broadcasts, while BytesRec counts each chunk read; neither counter is reset in this
        ''' class, so both cover the whole lifetime of the connection.
        ''' </summary>
        Public ReadOnly Property BytesSent() As Int64
            ' Die Anzahl der im Berechnungszeitraum gesendeten bytes
            Get
                Return Me._BytesSent
            End Get
        End Property
        Public ReadOnly Property BytesRec() As Int64
            ' Die Anzahl der im Berechnungszeitraum empfangenen bytes
            Get
                Return Me._BytesRec
            End Get
        End Property

        ''' <summary>
        ''' Set by the field initializer at construction; dex_connect subtracts it from the current
        ''' time to tell the client how much of GenMaxConnDuration is left.
        ''' </summary>
        Public ReadOnly Property InitializedAt() As Date
            ' Erzeugungszeit
            Get
                Return Me._InitializedAt
            End Get
        End Property
        ' Der Zeitpunkt, zu dem die Instanz des ConnectionServers gestartet wurde

        Public ReadOnly Property StoppedAt() As Date
            ' Terminierungszeit
            Get
                ' Holds the initial placeholder date until the Finally block of DoWork writes the
                ' actual end time.
                Return Me._StoppedAt
            End Get
        End Property
        ' Der Zeitpunkt, zu dem die Instanz des ConnectionServers beendet wurde

        Public Property StopWork As Boolean
            ' Steuerflag fuer das Ende einer Session
            Get
                Return Me._StopWork
            End Get
            Set(ByVal value As Boolean)
                ' Setting True makes DoWork leave all loops at their next check; it does not
                ' interrupt a Read that is already blocking, so a thread waiting for the rest of a
                ' telegram only reacts after that read returns.
                Me._StopWork = value
            End Set
        End Property

        Public ReadOnly Property CurrentRequest() As KsDexRequest
            ' Die aktuell zu behandelnde Anfrage holen
            Get
                ' Returns Nothing when no request is held; otherwise the caller gets the result of
                ' MyClone, taken while the request object is locked, and not the stored instance.
                If Me._ExtReq Is Nothing Then
                    Return Nothing
                Else
                    SyncLock Me._ExtReq
                        Return Me._ExtReq.MyClone
                    End SyncLock
                End If
            End Get
        End Property
        ''' <summary>
        ''' Accepts a response only into an empty slot: a Nothing argument or an already held
        ''' response gives False, otherwise the result of MyClone is stored and True returned; the
        ''' passed response is locked while it is cloned.
        ''' </summary>
        Public Function ExternResponseGiveBack(ByVal Resp As KsDexResponse) As Boolean
            ' Rueckgabe der behandelten Response
            Try
                Dim Rslt As Boolean = True

                If Resp Is Nothing Then
                    Rslt = False
                Else
                    SyncLock Resp
                        If Me._ExtResp Is Nothing Then
                            Me._ExtResp = Resp.MyClone
                            ' Uebernahme der response
                        Else
                            Rslt = False
                        End If
                    End SyncLock
                End If

                Return Rslt
            Catch ex As Exception
                Return True
            End Try
        End Function
        ' Rueckgabe der behandelteten Response

        Public ReadOnly Property AdressIP() As String
            ' IP-Adresse der Verbindung
            Get
                ' Concatenating with String.Empty turns a Nothing field into an empty string, so
                ' callers always receive a string object.
                Return String.Empty & Me._AdressIP
            End Get
        End Property
        ' Die IP-Adresse der Verbindung


        Public ReadOnly Property ConnID() As String
            ' Die ID der Verbindung (die ID des ControlChannels, in dem die Session eingetragen wurde)
            Get
                ' Empty until a dex_connect succeeds; after that it holds the ConnID of that
                ' request, or its DataIso8859 payload when no ConnID was sent, which is the key
                ' under which the control channel was found. Outgoing heartbeats carry this value.
                Return Me._ConnID
            End Get
        End Property
        ' Die ID der Verbindung

        Public WriteOnly Property UserID() As String
            ' Die erfolgtre Nutzeranmeldung 
            Set(ByVal value As String)
                ' Stored with the same empty-string guard as AdressIP; it is only read when
                ' dex_connect builds the connection state message, and the outer failure handler
                ' of DoWork clears it.
                Me._UserID = String.Empty & value
            End Set
        End Property
        ' Die Kennung des angemeldeten Nutzers

        Public ReadOnly Property LastActionTime() As Date
            ' Der Zeitpunkt der letzten Datenbehandlung
            Get
                ' Updated on every received chunk and every send; the receive loop compares it
                ' with GenActionTimeOut, and the broadcast branch sends a heartbeat once it is
                ' older than about two thirds of that value.
                Return Me._LastActionTime
            End Get
        End Property
        ' Der Zeitpunkt letzten Datenaktivitaet

        Public ReadOnly Property BrokenConn As Boolean
            ' Terminierung der Verbindung wg. Fehlers
            Get
                ' Set True by both catch handlers of the work loop and by the outer handler of
                ' DoWork, together with Connected becoming False; AddRequest refuses new work once
                ' it is set.
                Return Me._BrokenConn
            End Get
        End Property
        ' Merker, ob die Verbindung terminiert werden musste

        Public ReadOnly Property Connected As Boolean
            ' Abfrage, ob die Verbindung als Dex-Session etabliert wurde
            Get
                ' True only between a successful dex_connect and either dex_disconn or a failure;
                ' queued broadcasts and heartbeats are only sent while it is True.
                Return Me._Connected
            End Get
        End Property
        ' Verbindungsstatus
        Public ReadOnly Property IsBroadCastChannel As Boolean
            ' Gibt es die Verbindung als reinen Broadcast
            Get
                ' Read straight from the connection parameters; nothing in this class changes it.
                Return Me._Params.DexIsBroadCastChannel
            End Get
        End Property
        ''' <summary>
        ''' Must be assigned before the first dex_connect arrives: the connect handling calls
        ''' ContainsKey on this map, and with no map assigned that call throws, which the general
        ''' handler of the work loop turns into a broken connection.
        ''' </summary>
        Public WriteOnly Property ConnectionDict As Dictionary(Of String, KsDexControlChannel)
            ' Setzen der Zeiger auf die Verbindungen (für Steuerung und Broadcast)
            Set(ByVal value As Dictionary(Of String, KsDexControlChannel))
                Me._ChannelDict = value
            End Set
        End Property

        ''' <summary>
        ''' When set before the thread starts, DoWork runs a server-side TLS handshake with this
        ''' certificate before any telegram is read, and a failed handshake ends the session at
        ''' once.
        ''' </summary>
        Public WriteOnly Property X509Cert() As X509Certificate2
            ' Setzen eines Zertifikats
            Set(ByVal value As X509Certificate2)
                Me._X509Cert = value
            End Set
        End Property

        ''' <summary>
        ''' Optional; when it is assigned, every read, every write and the final close in DoWork are
        ''' reported to it.
        ''' </summary>
        Public WriteOnly Property TotalValueHandler() As KsTcpTotalValues
            ' Verknuepfung zur Behandlung der Total-Values setzen
            Set(ByVal value As KsTcpTotalValues)
                Me._TotalValues = value
            End Set
        End Property
#End Region

#Region "Public Methods"
        Public Function AddRequest(ByVal Request As KsDexRequest) As Boolean
            ' Hinzufuegen einer Request
            Try
                ' Work is only accepted for an established, unbroken session that still has a
                ' client; otherwise False is returned and nothing is queued.
                If (Me._Connected = False) Or (Me._BrokenConn = True) Or (Me._TcpClient Is Nothing) Then Return False
                ' Keine Annahme
                SyncLock Me._DataQueue
                    ' The queue receives the result of MyClone and not the caller's instance, and
                    ' it is locked because DoWork dequeues on its own thread; a Nothing request
                    ' fails at the MyClone call and ends in the catch, which returns False.
                    Me._DataQueue.Enqueue(Request.MyClone)
                End SyncLock
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ' Hinzufuegen eines Auftrags

        Protected Overrides Sub DoWork()
            ' Die Arbeitsroutine des Threads
            Try
                ' Terminate ends both loops; it is set by a failed initial TLS handshake and by
                ' dex_disconn, while StopWork is set from outside.
                Dim Terminate As Boolean = False
                ' Flag zur Beendigung der Verbindung
                Dim NetStream As NetworkStream
                ' NetWorkStream
                Dim NetSSlStream As SslStream = Nothing
                Dim StrmBaseName As String
                ' Basisdateiname des Streamlogs

                Me._Logger.AddTraceEntryDex("BrdCst: Start work ")

                ' GenFireTraceEvents works as a verbosity level: level 1 events (start, broken
                ' connection, fatal error) fire for values above 0, level 2 events for values
                ' above 1 and level 3 events for values above 2.
                If Me._Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: Start work", 1))
                ' Aufsetzen der Streams
                NetStream = Me._TcpClient.GetStream

                ' Aufsetzen eines Datenstreams
                If Not (Me._ConnStreamer Is Nothing) Then
                    ' Streamlogger initialisieren
                    StrmBaseName = Me._TcpClient.Client.RemoteEndPoint.ToString
                    ' Dots and colons of the endpoint text become underscores so that it can serve
                    ' as a file name; host a.b.c.d with port p yields a_b_c_d_p.
                    StrmBaseName = StrmBaseName.Replace(".", "_")
                    StrmBaseName = StrmBaseName.Replace(":", "_")
                    Me._ConnStreamer.FileName = StrmBaseName
                    Me._ConnStreamer.Open()
                End If

                ' With a certificate, the TLS handshake runs on the worker thread before the loop
                ' starts, so no data is read in plain text from a client that is expected to use
                ' TLS.
                If Not (Me._X509Cert Is Nothing) Then
                    Me._Logger.AddTraficEntryDex("SSL-Connection. Try to authenticate")

                    ' Die Autentifizierung des Servers
                    Try
                        ' The handshake arguments request no client certificate, allow TLS 1.0,
                        ' 1.1 and 1.2, and ask for a revocation check on the certificate.
                        NetSSlStream = New SslStream(NetStream, False)
                        ' NetWorkStream

                        NetSSlStream.AuthenticateAsServer(Me._X509Cert, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, True)
                        ' Authentifizierung
                        Me._Logger.AddTraficEntryDex("SSL-Connection. Authentification successful.")
                    Catch ex As Exception
                        Dim ExMsg As String = "KsDexControlChannel.DoWork.SslAuthenfication: [" & ex.GetType.ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
                        If Not (ex.InnerException Is Nothing) Then ExMsg &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)
                        Me._Logger.AddTraceEntryDex(ExMsg)
                        ' With Terminate set, both loops are skipped entirely, so DoWork goes
                        ' straight to its Finally block and closes the socket.
                        Terminate = True
                        ' Ohne Authentifizierung keine Datenuebertragung
                    End Try

                End If

                ' The outer loop only ends on StopWork or Terminate, so it keeps running after a
                ' failure has dropped the client.
                Do Until Me._StopWork = True Or Terminate = True
                    ' Each pass either handles incoming data, when the socket has bytes buffered,
                    ' or, when nothing is pending and the session is connected, sends one queued
                    ' request or a heartbeat; incoming data always takes precedence over outgoing
                    ' work.
                    Do Until Me._TcpClient Is Nothing Or Terminate = True Or Me._StopWork = True
                        Dim Measure As KsTcpSvrMessureClass = Nothing
                        ' Zeitzaehler fuer einen Komplettdurchlauf

                        Try
                            ' Available only reports bytes the socket has already buffered, so
                            ' this branch is entered without blocking; the later Read calls can
                            ' still block when a telegram arrives in pieces.
                            If Me._TcpClient.Available > 0 Then
                                ' Es sind Daten, die verarbeitet werden muessen, vorhanden
                                Measure = New KsTcpSvrMessureClass("KsDexBroadCast.DoWork.HandleData", True)
                                ' Aufzeichnung der Complettlaufzeit

                                Dim RequestMsg As New KsDexRequest
                                ' NoData is the starting state; only Ready and FaultySize get a
                                ' reply of their own in the Select below.
                                Dim State As KsMsgReceiveState = KsMsgReceiveState.NoData
                                ' Status der Datenannahme
                                Dim NoBytes As Integer = 0
                                ' Gelesene Daten
                                Dim Buffer(1023) As Byte
                                ' Leser- Schreibbuffer

                                Do
                                    ' Schleife zum Abholen der Daten
                                    If Me._X509Cert Is Nothing Then
                                        ' Reads up to 1024 bytes at a time; AddReceivedData
                                        ' assembles the telegram across reads and returns the
                                        ' receive state after each chunk.
                                        NoBytes = NetStream.Read(Buffer, 0, Buffer.Length)
                                        ' Lesen der FileStreams, Holen der Bytes
                                    Else
                                        NoBytes = NetSSlStream.Read(Buffer, 0, Buffer.Length)
                                        ' Lesen der FileStreams, Holen der Bytes
                                    End If

                                    ' The raw chunk goes to the stream log before the count check,
                                    ' so a zero-length read is logged as an empty append.
                                    If Not (Me._ConnStreamer Is Nothing) Then Me._ConnStreamer.InpAppendData(Buffer, NoBytes)
                                    ' Code page 1252 is a single-byte encoding, so decoding each
                                    ' chunk on its own never splits a character across two reads.
                                    If NoBytes > 0 Then
                                        Me._BytesRec += NoBytes
                                        ' Merker aktualisieren
                                        State = RequestMsg.AddReceivedData(Me._Enc.GetString(Buffer, 0, NoBytes))
                                        ' Daten annehmen
                                        Me._LastActionTime = Now
                                        If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.ReceivedBytes(NoBytes)
                                        ' Total-Values-Update
                                    Else
                                        ' With nothing read, the loop waits one millisecond. It
                                        ' ends on a final state, on StopWork, or when
                                        ' LastActionTime is at least GenActionTimeOut seconds old;
                                        ' with a timeout of 30, a client that stalls mid-telegram
                                        ' for 30 s ends the wait with the state still incomplete.
                                        Me.ThreadSleep(1)
                                    End If
                                Loop Until ((State = KsMsgReceiveState.Ready) Or (State = KsMsgReceiveState.Corrupt) Or (State = KsMsgReceiveState.FaultySize)) _
                                        Or (Me._StopWork = True) Or Now.Subtract(Me.LastActionTime).TotalSeconds >= _Params.GenActionTimeOut

                                ' Measure cannot be Nothing here because it is created on entry to
                                ' this branch.
                                Measure.AddMessureStep("Receive data")

                                ' Under StopWork no answer is sent, but the timing entry below is
                                ' still recorded.
                                If Me._StopWork = False Then
                                    ' RemoteEP and SenderType are preset here; the dex_connect
                                    ' branch for a new session replaces Response with a fresh
                                    ' object, and SenderType is set again right before sending.
                                    Dim Response As New KsDexResponse
                                    ' Das Antwortpaket
                                    Response.RemoteEP = Me._AdressIP
                                    Response.SenderType = Me._ServerType
                                    ' Adresse

                                    Select Case State
                                        ' Corrupt telegrams, and telegrams left incomplete after a
                                        ' timeout, match no case here and reach the send without a
                                        ' return code set by this method.
                                        Case KsMsgReceiveState.Ready
                                            ' Onlinetelegramm korrekt empfangen, das wichtigste zuerst:
                                            Me._Logger.AddTraficEntry(RequestMsg)
                                            ' Datenaktivitaet mitprotkollieren
                                            If Me._Params.LogDataIncoming = True Then Me._Logger.AddDataEntry(RequestMsg)
                                            ' Datenaktivitaet mitprotokollieren
                                            ' Kernpunkt: die Behandlung

                                            Me._Logger.AddTraceEntryDex("BrdCst: Start handling incoming data")
                                            If Me._Params.GenFireTraceEvents > 2 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: Start handling incoming data", 3))

                                            ' Only dex_connect and dex_disconn are recognised; any
                                            ' other command is answered with return code 220.
                                            Select Case RequestMsg.Command
                                                Case "dex_connect"
                                                    ' Das Anmeldepaket
                                                    ' Nur wenn nicht schon angemeldet
                                                    ' Daten protokollieren, sofern das gewuenscht ist
                                                    If Me._Params.LogDataIncoming = True Then Me._Logger.AddDataEntry(RequestMsg)
                                                    Me._LastActionTime = Now
                                                    ' A repeated dex_connect on an established session
                                                    ' is answered with return code 200 and changes no
                                                    ' state.
                                                    If Me._Connected = True Then
                                                        Me._Logger.AddTraceEntryDex("BrdCst: connection allready settled")
                                                        If Me._Params.GenFireTraceEvents > 2 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: connection allready settled", 3))
                                                        ' Bereits angemeldet, keine Fehler provozieren
                                                        With Response
                                                            .ReturnCode = 200
                                                            .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                        End With
                                                        ' Abschluss
                                                    Else
                                                        Response = New KsDexResponse
                                                        ' The control channel is looked up by the request's
                                                        ' ConnID when one is present, otherwise by the
                                                        ' request payload decoded as DataIso8859. A channel
                                                        ' missing from the map gives 203, a channel that
                                                        ' refuses the attach through AddNewBroadcaster gives
                                                        ' 205, and a successful attach gives 1.
                                                        If RequestMsg.ConnID.Length > 0 Then
                                                            ' Mgl. Anmeldung durch die ConnID
                                                            If Me._ChannelDict.ContainsKey(RequestMsg.ConnID) = True Then
                                                                ' Angesprochener Kontrollkanal vorhanden
                                                                If Me._ChannelDict(RequestMsg.ConnID).AddNewBroadcaster(Me) = False Then
                                                                    ' Fehlgeschlagene Anmeldung
                                                                    Response.ReturnCode = 205
                                                                    Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
                                                                Else
                                                                    ' korrekte Aufnahme
                                                                    Response.ReturnCode = 1
                                                                    Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
                                                                End If
                                                            Else
                                                                ' Fehler: Kanal existiert nicht
                                                                Response.ReturnCode = 203
                                                                ' Kanal lieese sich nicht anmelden
                                                                Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
                                                            End If
                                                        Else
                                                            ' Mgl. Anmeldung durch die ChannelID
                                                            If Me._ChannelDict.ContainsKey(RequestMsg.DataIso8859) = True Then
                                                                ' Angesprochener Kontrollkanal vorhanden
                                                                If Me._ChannelDict(RequestMsg.DataIso8859).AddNewBroadcaster(Me) = False Then
                                                                    ' Fehlgeschlagene Anmeldung
                                                                    Response.ReturnCode = 205
                                                                    Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
                                                                Else
                                                                    ' korrekte Aufnahme
                                                                    Response.ReturnCode = 1
                                                                    Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
                                                                End If
                                                            Else
                                                                ' Fehler: Kanal existiert nicht
                                                                Response.ReturnCode = 203
                                                                ' Kanal lieese sich nicht anmelden
                                                                Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
                                                                ' Abschluss
                                                            End If
                                                        End If
                                                        ' Only a successful attach takes the instance off
                                                        ' the free list; after 203 or 205 it stays free and
                                                        ' unconnected, and the client may send another
                                                        ' dex_connect on the same connection.
                                                        If Response.ReturnCode = 1 Then
                                                            ' Korrekte anmeldung am Kanal, Verbindung akzeptieren
                                                            SyncLock Me._BrdCstChnls
                                                                ' The removal runs under a lock on the shared
                                                                ' dictionary, and the key check makes an already
                                                                ' missing entry a no-op.
                                                                If Me._BrdCstChnls.ContainsKey(Me._AdressIP) = True Then
                                                                    ' Freien Kanal abmelden
                                                                    Me._BrdCstChnls.Remove(Me._AdressIP)
                                                                End If
                                                            End SyncLock
                                                            ' Aus der Liste der freien Kanaele loesen
                                                            Me._Connected = True
                                                            ' Merken der Verbindung 
                                                            If RequestMsg.ConnID.Length > 0 Then Me._ConnID = RequestMsg.ConnID Else Me._ConnID = RequestMsg.DataIso8859
                                                            ' A successful attach is answered with a connection
                                                            ' state message describing the session limits,
                                                            ' instead of a plain status reply.
                                                            Dim CSMsg As New KsDexConnStateMsg
                                                            With CSMsg
                                                                ' Remaining lifetime in seconds: with
                                                                ' GenMaxConnDuration 3600 and the instance created
                                                                ' 45.4 s earlier, CInt rounds to 45 and the client
                                                                ' is told 3555; the value turns negative once the
                                                                ' duration is exceeded.
                                                                .ConnTimeLasts = Me._Params.GenMaxConnDuration - CInt(Now.Subtract(Me._InitializedAt).TotalSeconds)
                                                                ' Verbleibende Ablaufzeit
                                                                .HeartBeatAckInterv = -1
                                                                ' Deaktivierung der HeartbeatAck-Antworten
                                                                .HeartBeatInterval = Me._Params.GenActionTimeOut
                                                                ' Verbindungszeitfenster, in dem keine Aktivitaeten festgestellt werden
                                                                .LogedUser = Me._UserID
                                                                ' Informelle Uebergabe der leser auf dem Verteiler
                                                                .NeedRetChnl = Me._Params.DexOnlyConnWithBroadCast
                                                                ' Rueckantwortkanal erforderlich / unerwuenscht
                                                                .IsAsyncChannel = (Me._Params.DexAsyncMode = KsSvrConnSyncMode.Asynchron)
                                                                ' Kanal ist asynchron (autonome Datenangebote erlaubt)
                                                                .RemoteEP = Me._AdressIP

                                                            End With
                                                            ' ToTransferString serialises the state message into
                                                            ' RawDataB64, and DataType tells the client which
                                                            ' kind of payload it carries.
                                                            With Response
                                                                ' Antwort aufbereiten
                                                                .RawDataB64 = CSMsg.ToTransferString
                                                                .DataType = CSMsg.DexDataType
                                                            End With

                                                            Me._Logger.AddTraceEntryDex("BrdCst: connection installed")
                                                            If Me._Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: connection installed", 2))
                                                        Else
                                                            ' Error path: the code from the lookup (203 or 205)
                                                            ' is kept and its message looked up again, and the
                                                            ' instance stays unconnected.
                                                            With Response
                                                                ' Ausloesung einer Fehlerantwortnachricht 
                                                                .ReturnCode = Response.ReturnCode
                                                                .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                            End With

                                                            Me._Logger.AddTraceEntryDex("BrdCst: connection NOT installed")
                                                            If Me._Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: connection NOT installed", 2))
                                                        End If
                                                    End If

                                                ' The reply is still written after this Select,
                                                ' because Terminate is only checked when the inner
                                                ' loop starts its next pass; the loops then end, and
                                                ' the Finally block closes the socket.
                                                Case "dex_disconn"
                                                    ' Der Abmeldebefehl
                                                    If Me._Params.LogDataIncoming = True Then Me._Logger.AddDataEntry(RequestMsg)

                                                    Me._Logger.AddTraceEntryDex("BrdCst: Start disconnect")
                                                    If Me._Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: Start Disconnect", 2))
                                                    Dim Args As New KsDexAttachToControlChannelEventArgs(RequestMsg.ConnID, True)
                                                    Terminate = True
                                                    ' Abmeldeflag
                                                    Me._Connected = False

                                                    With Response
                                                        ' Rueckantwortbeleg
                                                        .ReturnCode = 1
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With

                                                    Me._Logger.AddTraceEntryDex("BrdCst: Disconnected")
                                                    If Me._Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: Disconnected", 2))
                                                Case Else

                                                    With Response
                                                        ' Befehlsunbekannt
                                                        .ReturnCode = 220
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With
                                                    Me._Logger.AddTraceEntryDex("BrdCst: " & Response.ReturnMessage)
                                                    If Me._Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: " & Response.ReturnMessage, 2))
                                            End Select
                                        ' FaultySize is answered with return code 101, and the
                                        ' connection stays open for further telegrams.
                                        Case KsMsgReceiveState.FaultySize
                                            With Response

                                                .ReturnCode = 101
                                                .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                            End With
                                            Me._Logger.AddTraceEntryDex("BrdCst: " & Response.ReturnMessage)
                                            If Me._Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: " & Response.ReturnMessage, 2))
                                    End Select
                                    Me._Logger.AddTraficEntry(Response)
                                    ' Datenaktivitaet mitprotkollieren
                                    If Me._Params.LogDataOutgoing = True Then Me._Logger.AddDataEntry(Response)
                                    ' Datenaktivitaet mitprotokollieren
                                    Measure.AddMessureStep("Process data")
                                    ' Every reply from this branch echoes the RequestID of the
                                    ' incoming telegram, error replies included.
                                    Response.RequestID = RequestMsg.RequestID
                                    Response.SenderType = Me._ServerType
                                    ' Schnittstellenversion
                                    Response.SendDate = Now
                                    ' Sendezeitpunkt
                                    Dim WrData() As Byte = Response.ToTransportData
                                    ' Aufbereitung der Daten
                                    ' Datenuebertragung
                                    If NetSSlStream Is Nothing Then
                                        ' Both branches add the full telegram length to the
                                        ' counter before writing, and Flush pushes the bytes out
                                        ' at once instead of leaving them buffered.
                                        Me._BytesSent += WrData.Length
                                        NetStream.Write(WrData, 0, WrData.Length)
                                        ' Daten
                                        NetStream.Flush()
                                        If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.SentBytes(WrData.Length)
                                        ' Total-Values-Update
                                    Else
                                        Me._BytesSent += WrData.Length
                                        NetSSlStream.Write(WrData, 0, WrData.Length)
                                        ' Daten
                                        NetSSlStream.Flush()
                                        If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.SentBytes(WrData.Length)
                                        ' Total-Values-Update
                                    End If

                                    Measure.AddMessureStep("Send data")
                                    ' Aufzeichnung der Comlettlaufzeit

                                    If Not (Me._ConnStreamer Is Nothing) Then Me._ConnStreamer.OutAppendData(WrData, WrData.Length)
                                    ' Streamlogger
                                    Me._LastActionTime = Now
                                End If
                                ' Timing is stopped and logged for every handled telegram,
                                ' including one that ended under StopWork.
                                Measure.Stop()
                                ' Bestimmung der Zeit

                                Me._Logger.AddTimeEntry(Measure)
                                ' Protokollierung

                            Else
                                ' Outgoing traffic is only produced for a connected session;
                                ' before dex_connect the instance just idles and waits for client
                                ' data.
                                If Me._Connected = True Then
                                    Dim Request As KsDexRequest = Nothing
                                    SyncLock Me._DataQueue
                                        ' At most one queued request is taken per pass, under the
                                        ' same lock that AddRequest uses.
                                        If Me._DataQueue.Count > 0 Then
                                            ' Es sind Daten vorhanden
                                            Request = Me._DataQueue.Dequeue.MyClone
                                        End If
                                    End SyncLock
                                    ' A timing object is created on every idle pass, but it is
                                    ' only stopped and logged when something is sent.
                                    Measure = New KsTcpSvrMessureClass("KsDexBroadCast.DoWork.HandleBroadcastData", True)

                                    ' An empty queue only yields a heartbeat once the session has
                                    ' been idle longer than CInt(GenActionTimeOut * 0.66) seconds;
                                    ' with a timeout of 30, 19.8 rounds to 20, so a heartbeat goes
                                    ' out after 20 s without activity, and sending it resets the
                                    ' idle time.
                                    If Request Is Nothing Then
                                        ' Keine Broadcast Instruktionen vorhanden
                                        If Now.Subtract(Me._LastActionTime).TotalSeconds > CInt(Me._Params.GenActionTimeOut * 0.66) Then
                                            ' Heartbeat zu senden
                                            Request = New KsDexRequest
                                            With Request
                                                ' Asynchronous sessions get dex_heartbeat, which is
                                                ' never waited on; other modes get dex_heartbeatack,
                                                ' which goes through the answer wait below.
                                                If Me._Params.DexAsyncMode = KsSvrConnSyncMode.Asynchron Then
                                                    .Command = "dex_heartbeat"
                                                Else
                                                    .Command = "dex_heartbeatack"
                                                End If
                                                .SendDate = Now
                                                .SenderType = Me._ServerType
                                                .RemoteEP = Me._AdressIP
                                                .ConnID = Me._ConnID
                                                ' Sendeauftrag stellen
                                            End With
                                        End If
                                    End If


                                    ' Gegebenenfalls Daten versenden
                                    If Not (Request Is Nothing) Then
                                        ' With a certificate and no SslStream yet, a new SslStream
                                        ' is built on the same NetworkStream and a server handshake
                                        ' runs before the outgoing message. A failed handshake is
                                        ' logged and rethrown, so the handler below closes the
                                        ' connection.
                                        If Not (Me._X509Cert Is Nothing) AndAlso (NetSSlStream Is Nothing) Then
                                            Try
                                                NetSSlStream = New SslStream(NetStream)
                                                NetSSlStream.AuthenticateAsServer(Me._X509Cert, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, True)
                                                ' Authentifizierung
                                            Catch ex As Exception
                                                Dim ExMsg As String = "KsDexBroadCast.DoWork.SslException: [" & ex.GetType.ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
                                                If Not (ex.InnerException Is Nothing) Then ExMsg &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)
                                                Me._Logger.AddTraceEntryDex(ExMsg)
                                                Throw
                                            End Try
                                        End If

                                        ' SenderType and SendDate are stamped at send time for
                                        ' queued requests as well as heartbeats, overriding
                                        ' whatever the producer set.
                                        With Request
                                            .SenderType = Me._ServerType
                                            .SendDate = Now
                                        End With
                                        Dim WrData() As Byte = Request.ToTransportData
                                        If NetSSlStream Is Nothing Then
                                            ' Same write sequence as for responses: count the
                                            ' bytes, write, flush, then report to the total
                                            ' values.
                                            Me._BytesSent += WrData.Length
                                            NetStream.Write(WrData, 0, WrData.Length)
                                            ' Daten
                                            NetStream.Flush()
                                            If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.SentBytes(WrData.Length)
                                            ' Total-Values-Update
                                        Else
                                            Me._BytesSent += WrData.Length
                                            NetSSlStream.Write(WrData, 0, WrData.Length)
                                            ' Daten
                                            NetSSlStream.Flush()
                                            If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.SentBytes(WrData.Length)
                                            ' Total-Values-Update
                                        End If
                                        ' Any send counts as activity, which postpones the next
                                        ' heartbeat.
                                        Me._LastActionTime = Now
                                        If Not (Me._ConnStreamer Is Nothing) Then Me._ConnStreamer.OutAppendData(WrData, WrData.Length)
                                        ' Heartbeats are logged only under their own switches, so
                                        ' idle traffic can be kept out of the logs; other requests
                                        ' get a timing step and a data entry when LogDataOutgoing
                                        ' is set.
                                        If Request.Command = "dex_heartbeat" Or Request.Command = "dex_heartbeatack" Then
                                            ' Haertbeat, ggf. in einer SonderProtokollierung
                                            If Me._Params.DexLogTraficOutgoHeartbeats = True Then Me._Logger.AddTraficEntry(Request)
                                            If Me._Params.DexLogDataOutgoHeartBeats = True Then Me._Logger.AddDataEntry(Request)
                                        Else
                                            Measure.AddMessureStep("Send broadcast data")
                                            ' Aufzeichnung der Comlettlaufzeit
                                            If Me._Params.LogDataOutgoing = True Then Me._Logger.AddDataEntry(Request)
                                        End If

                                        ' In synchronous mode the worker blocks here until the
                                        ' client's answer arrives or the wait times out, before it
                                        ' handles anything else; asynchronous mode sends and moves
                                        ' on.
                                        If Not Me._Params.DexAsyncMode = KsSvrConnSyncMode.Asynchron Then
                                            ' Mgl. Rueckmeldung abholen, das gilt nicht bei gesendeten Heartbeats
                                            If Not Request.Command = "dex_heartbeat" Then
                                                ' A local activity time, separate from the member of
                                                ' the same name, bounds this wait to
                                                ' DexClientAnswerTimeOut seconds after the send;
                                                ' with a value of 10 and no answer, the wait ends
                                                ' after a little more than 10 s without reading
                                                ' anything.
                                                Dim LastActionTime As Date = Now
                                                ' Zeitpunkt der Letzten Datenaktivitaet
                                                Dim Collected As Boolean = False
                                                ' Merker fuer das Einsammeln der Daten
                                                Do
                                                    ' Auf rueckmeldung pruefen
                                                    If Me._TcpClient.Available > 0 Then
                                                        ' Daten vorhanden
                                                        Measure.AddMessureStep("Wait for answer")
                                                        ' Aufzeichnung der Complettlaufzeit

                                                        Dim Response As New KsDexResponse
                                                        ' Neue Antwortmessage
                                                        Dim State As KsMsgReceiveState = KsMsgReceiveState.NoData
                                                        ' Status der Datenannahme
                                                        Dim NoBytes As Integer = 0
                                                        ' Gelesene Daten
                                                        Dim Buffer(1023) As Byte
                                                        ' Read-Buffer

                                                        If NetSSlStream Is Nothing Then
                                                            ' Unlike the request reader, this loop also ends on
                                                            ' a zero-byte read, which on a NetworkStream means
                                                            ' the peer has closed the connection.
                                                            Do
                                                                ' Daten lesen
                                                                NoBytes = NetStream.Read(Buffer, 0, Buffer.Length)
                                                                Me._BytesRec += NoBytes
                                                                ' Merker aktualisieren
                                                                State = Response.AddReceivedData(Me._Enc.GetString(Buffer, 0, NoBytes))
                                                                If Not (Me._ConnStreamer Is Nothing) Then Me._ConnStreamer.InpAppendData(Buffer, NoBytes)
                                                                If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.ReceivedBytes(NoBytes)
                                                                LastActionTime = Now
                                                                ' Letzte feststellbare Aktivitaet
                                                                Me._LastActionTime = Now
                                                            Loop Until ((NoBytes = 0) Or (State = KsMsgReceiveState.Ready) Or (State = KsMsgReceiveState.Corrupt) Or (State = KsMsgReceiveState.FaultySize) Or Me._StopWork = True)

                                                        Else
                                                            Do
                                                                ' Daten lesen 
                                                                NoBytes = NetSSlStream.Read(Buffer, 0, Buffer.Length)
                                                                State = Response.AddReceivedData(Me._Enc.GetString(Buffer, 0, NoBytes))
                                                                Me._BytesRec += NoBytes
                                                                ' Merker aktualisieren 
                                                                If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.ReceivedBytes(NoBytes)
                                                                If Not (Me._ConnStreamer Is Nothing) Then Me._ConnStreamer.InpAppendData(Buffer, NoBytes)
                                                                LastActionTime = Now
                                                                ' Letzte feststellbare Aktivitaet 
                                                                Me._LastActionTime = Now
                                                            Loop Until ((NoBytes = 0) Or (State = KsMsgReceiveState.Ready) Or (State = KsMsgReceiveState.Corrupt) Or (State = KsMsgReceiveState.FaultySize) Or Me._StopWork = True)
                                                        End If

                                                        ' Collected is set after the first burst of data,
                                                        ' whatever the final state, so one answer at most is
                                                        ' gathered for each sent request.
                                                        Collected = True
                                                        Measure.AddMessureStep("Receiving answer")
                                                        ' Aufzeichnung der Comlettlaufzeit
                                                        If Me._StopWork = False Then
                                                            ' Ready and Corrupt answers are logged the same way;
                                                            ' an answer to a heartbeat acknowledgement is logged
                                                            ' only under the incoming heartbeat switches.
                                                            If State = KsMsgReceiveState.Ready Or State = KsMsgReceiveState.Corrupt Then
                                                                ' Korrekt empfangen, das wichtigste zuerst:
                                                                If Request.Command = "dex_heartbeatack" Then
                                                                    ' Haertbeat, ggf. in einer SonderProtokollierung
                                                                    If Me._Params.DexLogTraficIncomeHeartBeats = True Then Me._Logger.AddTraficEntry(Response)
                                                                    If Me._Params.DexLogDataIncomeHeartBeats = True Then Me._Logger.AddDataEntry(Response)
                                                                Else
                                                                    Me._Logger.AddTraficEntry(Response)
                                                                    ' Datenaktivitaet mitprotkollieren
                                                                    If Me._Params.LogDataOutgoing = True Then Me._Logger.AddDataEntry(Response)
                                                                End If

                                                                If Not (Response.ReturnCode = 1) Then Me._LastActionTime = Now
                                                            Else
                                                                ' Other states, such as FaultySize or an answer cut
                                                                ' short by a zero-byte read, are always logged as
                                                                ' traffic and data unless they answer a heartbeat.
                                                                If Request.Command = "dex_heartbeatack" Then
                                                                    ' Haertbeat, ggf. in einer SonderProtokollierung
                                                                    If Me._Params.DexLogTraficIncomeHeartBeats = True Then Me._Logger.AddTraficEntry(Response)
                                                                    If Me._Params.DexLogDataIncomeHeartBeats = True Then Me._Logger.AddDataEntry(Response)
                                                                Else
                                                                    Me._Logger.AddTraficEntry(Response)
                                                                    Me._Logger.AddDataEntry(Response)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Loop Until Collected = True Or Now.Subtract(LastActionTime).TotalSeconds > Me._Params.DexClientAnswerTimeOut _
                                                            Or Me._StopWork = True
                                            End If
                                        End If
                                        Measure.Stop()
                                        Me._Logger.AddTimeEntry(Measure)
                                        ' Protokollierung
                                    End If
                                End If
                            End If
                        Catch ex As Net.Sockets.SocketException
                            ' Weitere Ausnahmebehandlung
                            ' Durch den Netzwerkstrom hervorgerufene Unterbrechung der Verbindung
                            If Not (Me._TcpClient Is Nothing) Then
                                ' The nested Try blocks run Shutdown, then the socket's Close,
                                ' then the client's Close; each later step only runs if the one
                                ' before it did not throw, and every exception is swallowed so the
                                ' cleanup cannot escape the handler.
                                Try
                                    Me._TcpClient.Client.Shutdown(SocketShutdown.Both)

                                    Try
                                        Me._TcpClient.Client.Close()

                                        Try
                                            Me._TcpClient.Close()
                                        Catch ex1 As Exception
                                        End Try

                                    Catch ex1 As Exception
                                    End Try

                                Catch ex1 As Exception
                                End Try
                                ' With the client set to Nothing, the inner loop ends,
                                ' HasTcpClient turns False and AddRequest refuses further work.
                                Me._TcpClient = Nothing
                            End If

                            Me._Logger.AddTraceEntryDex("BrdCst: broken connection by SOCKET-Exception: " & ex.Message)

                            If Me._Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: broken connection by SOCKET-Exception: " & ex.Message, 1))
                            ' The error state is recorded so that owners can inspect LastException
                            ' and BrokenConn; nothing here tries to reconnect.
                            Me._LastExcpt = ex
                            Me._BrokenConn = True
                            Me._Connected = False
                        Catch ex As Exception
                            ' Durch den Netzwerkstrom hervorgerufene Unterbrechung der Verbindung

                            If Not (Me._TcpClient Is Nothing) Then
                                ' Same teardown as for socket errors; this handler catches
                                ' everything else, including a rethrown TLS failure, a missing
                                ' ConnectionDict and stream errors raised by Read or Write.
                                Try
                                    Me._TcpClient.Client.Shutdown(SocketShutdown.Both)

                                    Try
                                        Me._TcpClient.Client.Close()

                                        Try
                                            Me._TcpClient.Close()
                                        Catch ex1 As Exception
                                        End Try

                                    Catch ex1 As Exception
                                    End Try

                                Catch ex1 As Exception
                                End Try
                                Me._TcpClient = Nothing
                            End If
                            Me._Logger.AddTraceEntryDex("BrdCst: broken connection by Exception: " & ex.Message)
                            If Me._Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst: broken connection by Exception: " & ex.Message, 1))
                            Me._LastExcpt = ex
                            Me._BrokenConn = True
                            Me._Connected = False
                        End Try
                        ' A pass that leaves requests in the queue continues at once, so a backlog
                        ' is sent back to back; otherwise the thread pauses for GenSleepTime
                        ' before polling again.
                        If Me._DataQueue.Count = 0 Then Me.ThreadSleep(Me._Params.GenSleepTime)
                        ' Entlasten des Prozessors
                    Loop
                    ' Reached only after the client has been dropped; the thread then idles here
                    ' until StopWork is set.
                    Me.ThreadSleep(Me._Params.GenSleepTime)
                Loop

            Catch ex As Exception
                ' Only failures outside the handlers of the inner loop arrive here, for example
                ' GetStream on a client that is no longer connected, or opening the stream log;
                ' they also clear the registered user.
                Me._LastExcpt = ex
                Me._Connected = False
                Me._Logger.AddTraceEntryDex("BrdCst - Finaler Fehler in der Arbeitsroutine: " & ex.Message)
                If Me._Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " BrdCst - Finaler Fehler in der Arbeitsroutine: " & ex.Message, 1))
                Me._BrokenConn = True
                Me._UserID = String.Empty
            Finally
                ' Der Finaler Abbau

                If Not (Me._ConnStreamer Is Nothing) Then
                    ' The Finally block runs on every exit path: it closes and releases the stream
                    ' log first, then the socket if the loop has not already dropped it.
                    Me._ConnStreamer.Close()
                    Me._ConnStreamer.Dispose()
                    Me._ConnStreamer = Nothing
                End If

                If Not (Me._TcpClient Is Nothing) Then
                    ' Terminierung der Verbindung
                    Try
                        Me._TcpClient.Client.Shutdown(SocketShutdown.Both)

                        Try
                            Me._TcpClient.Client.Close()

                            Try
                                Me._TcpClient.Close()
                            Catch ex2 As Exception
                            End Try

                        Catch ex2 As Exception
                        End Try

                    Catch ex2 As Exception
                    End Try
                    Me._TcpClient = Nothing
                End If

                ' ConnClosed is reported once per run of DoWork, and StoppedAt is written last,
                ' after the resources are released.
                If Not (Me._TotalValues Is Nothing) Then Me._TotalValues.ConnClosed()
                ' Total-Value-Update
                Me._StoppedAt = Now
            End Try
        End Sub

        ''' <summary>
        ''' Requests a cooperative stop, then waits until the worker reports IsCompleted or
        ''' GenMaxStopTime milliseconds have passed; with 5000, a worker stuck in a blocking read is
        ''' handed to the base class Stop after about 5 s.
        ''' </summary>
        Public Overrides Sub [Stop]()
            ' Sub fuer die Beendigung des Dienstes
            Dim StpTime As Date = Now

            Me.StopWork = True

            Dim NowTime As Date
            Dim DiffTime As TimeSpan

            ' The wait loop spins without sleeping, so the calling thread stays busy until one of
            ' the two conditions holds.
            Do
                NowTime = Now
                DiffTime = NowTime.Subtract(StpTime)
            Loop Until DiffTime.TotalMilliseconds > Me._Params.GenMaxStopTime Or Me.IsCompleted = True

            ' The base Stop only runs when the worker did not finish within the allowed time; a
            ' worker that has already ended on its own is left alone.
            If Me.IsCompleted = False Then
                MyBase.[Stop]()
            End If

        End Sub
#End Region
    End Class
#End Region

End Namespace
