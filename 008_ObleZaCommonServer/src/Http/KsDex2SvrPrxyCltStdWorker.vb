Imports System.Net.Security
Imports ObleZa.Common.Server.DEX2
Imports System.Net.Sockets
Imports System.Net

Namespace Http

    Public Class KsDex2SvrPrxyCltStdWorker

        Inherits KsDx2WorkerBase

#Region "Local   -   Member . . . "


        ''' <summary>
        ''' A bracketed GUID plus a trailing space, fixed for the lifetime of the instance.
        ''' SendRequest puts it at the front of every _ReturnMsg it builds, so each client-side
        ''' error text names the worker instance that produced it.
        ''' </summary>
        Private _instanceID As String = "[" & Guid.NewGuid().ToString & "] "

        'Socketobjekt
        '---------------------------------
        'Länge der Haltezeit bevor eine Abmeldung erzwungen wird in MilliSec    - Default: 1000 [ms]
        Private _LingerTime As Integer = 1000
        'Länge des Timeouts in Millisekunden – gilt für Send + Receive          - Default: 30 [s]
        Private _ReceiveTimeOut As Integer = 30000
        ''' <summary>
        ''' The send and receive defaults apply to every new socket through TcpConn. They also apply
        ''' to any request whose per-command entry in _DxTimeOuts is -1, or whose URL matches none
        ''' of the commands GetDx2Resp knows.
        ''' </summary>
        Private _SendTimeOut As Integer = 30000
        '   Timeout für die Verbindungsaufnahme
        Private _ConnTimeOut As Integer = 10000
        '   Letzter Endpoint
        Private _EndPointString As String = String.Empty
        '   Letzer localendpint
        Private _LocalEndPoint As String = String.Empty
        '   Letzer Port
        Private _EndPointPort As Integer = 0
        '   Geschützer Transport?
        Private _UsedSSL As Boolean = False
        '   Zeit in Sekunden die eine Verbindung maximal offen bleiben soll
        Private _ConnectionHoldTime As Integer = 7200 ' Zwei Stunden
        '   Zeit wann die Connect aktuell aufgebaut wurde
        Private _ConnStartTime As DateTime
        '   Rückgabecode
        Private _ReturnCode As Integer
        ''' <summary>
        ''' SendRequest resets _ReturnCode and _ReturnMsg at its start. A code of 0 means no failure
        ''' was recorded. A negative code is a client-side failure: it makes the Finally block of
        ''' SendRequest drop the socket and copy code and text into the response status.
        ''' </summary>
        Private _ReturnMsg As String = String.Empty

        '   Darf der aktuellen Arbeitsschritt abgebrochen werden
        Private _StopWork As Boolean = False
        ''' <summary>
        ''' _StopWork is latched by the StopWork setter and checked between the steps of
        ''' SendRequest. _Stopped goes False once SendRequest has passed its stop check and goes
        ''' True again on every exit through its Finally block, and also when a pending stop is
        ''' noticed.
        ''' </summary>
        Private _Stopped As Boolean = False

        'Socketobjekt
        Private _TcpConn As System.Net.Sockets.TcpClient = Nothing
        'Socketdatenstrom
        Private _NwStream As NetworkStream = Nothing
        'SSLSocketdatenstrom
        Private _SslStream As SslStream = Nothing


        Private _disposedValue As Boolean = False        ' To detect redundant calls


        '   Timeouts
        '   --------------------------------------------------------
        '   connclose       0 1500
        '   isalive 		1 1500
        '   connopen        2 3000
        '   poll 			3 5000
        '	request		    4 5000
        '   taskabort       5 3000
        '	taskinfo		6 3000
        '	chkusr			7 1500
        Private _DxTimeOuts() As Integer = {1500, 1500, 3000, 5000, 5000, 3000, 3000, 1500}

        ''' <summary>
        ''' These are the proxy credentials from the constructor. ConnectToDex2 keeps them only when
        ''' both are non-empty; otherwise it blanks both, and the session then runs without a user
        ''' ID and without an encryption object.
        ''' </summary>
        Private _UserID As String = String.Empty
        Private _UserPwd As String = String.Empty
        '   Kodierungsobjekt
        Private _CryptObj As KsDx2StdCrypt = Nothing
        '   Prüfstring zur Überprüfung des Benutzernamens
        Private _CryptChkStr As String = String.Empty
        '   Verbunden?
        Private _DexConnected As Boolean = False
        '   Automatischer Reconnect bei verlorener Verbindung
        Private _automRecon As Boolean = False
        '   Reconnectflag für interne Zwecke
        Private _InternalRecon As Boolean = False
        '   Server-URI
        Private _Server As String = String.Empty

        '   Meldugsmakierung
        'Meldungsmakierung;
        Private _HasMessage As Boolean = False
        'Meldungstext;
        Private _MsgText As String = String.Empty
        'Meldungstitel;
        Private _MsgTitle As String = String.Empty
        'Meldungsnummer;
        Private _MsgCode As Integer = 0
        ''' <summary>
        ''' _DxOkCode/_DxOkMsg hold the protocol status of the last call that ended in an accepted
        ''' state. ClearMsg zeroes them at the start of every protocol call, so a caller such as
        ''' HandleTaskProxy reads 0 after any failed call.
        ''' </summary>
        Private _DxOkCode As Integer = 0
        Private _DxOkMsg As String = String.Empty


#End Region

#Region "Local   -   Propertys . . . "

        ''' <summary>
        ''' The protocol calls and message helpers set this flag. It is cleared only through
        ''' ClearMsg, which each protocol call runs first, so it describes the most recent call
        ''' rather than a history.
        ''' </summary>
        Public ReadOnly Property MsgAvailable() As Boolean
            Get
                Return _HasMessage
            End Get
        End Property


        ''' <summary>
        ''' The codes this class assigns are: 10 for an abort notice, 40 for a client-side request
        ''' fault, 50 for an HTTP or generic server problem, 60 for a listed protocol status, 80 for
        ''' a response that cannot be decoded, 90 for a failed precondition or local processing
        ''' fault, 99 for an exception and 100 for a lost connection.
        ''' </summary>
        Public ReadOnly Property MsgCode() As Integer
            Get
                Return _MsgCode
            End Get
        End Property


        Public ReadOnly Property MsgText() As String
            Get
                Return _MsgText
            End Get
        End Property


        Public ReadOnly Property MsgTitle() As String
            Get
                Return _MsgTitle
            End Get
        End Property


        Public ReadOnly Property RemoteEndPoint() As String
            Get
                ' TcpDisConn sets the socket field to Nothing, so between connections callers see
                ' this "Last Endpoint" form built from the stored endpoint fields.
                If _TcpConn Is Nothing Then Return "Last Endpoint: " & _EndPointString & ":" & _EndPointPort.ToString
                Try
                    ' Any exception while reading the live socket, for example from one that is
                    ' already closed, is caught and turned into the fixed error text, so the
                    ' property returns a string in every case.
                    If _TcpConn.Connected Then
                        Return _TcpConn.Client.RemoteEndPoint.ToString()
                    Else
                        Return "No connection. Last Endpoint: " & _TcpConn.Client.RemoteEndPoint.ToString
                    End If
                Catch ex As Exception
                    Return "No Endpoint (ERR)"
                End Try
            End Get
        End Property


        Public ReadOnly Property LocalEndPoint() As String
            Get
                ' This follows the same pattern as RemoteEndPoint, using the local endpoint text
                ' that TcpConn records after each successful connect; TcpConn blanks it before
                ' each new attempt.
                If _TcpConn Is Nothing Then Return "Last local EP: " & _LocalEndPoint
                Try
                    If _TcpConn.Connected Then
                        Return _TcpConn.Client.LocalEndPoint.ToString()
                    Else
                        Return "No connection. Last Endpoint: " & _TcpConn.Client.LocalEndPoint.ToString
                    End If
                Catch ex As Exception
                    Return "No Endpoint (ERR)"
                End Try
            End Get
        End Property


        ''' <summary>
        ''' This is the last accepted protocol status. For example it is 213 after a poll that added
        ''' a part and expects more. It is 0 after any call that failed, because ClearMsg ran at
        ''' that call's start.
        ''' </summary>
        Public ReadOnly Property Dx2OkCode() As Integer
            Get
                Return _DxOkCode
            End Get
        End Property

        Public ReadOnly Property Dx2OkMsg() As String
            Get
                Return _DxOkMsg
            End Get
        End Property


        ''' <summary>
        ''' When True, TransmitTask, PollTask, GetTaskInfo, AbortTask and UserCheck each retry once
        ''' after a failed exchange: they first run ConnectionAlive(True), which can reopen the
        ''' session, and then call themselves again.
        ''' </summary>
        Public Property ReconnectAutom() As Boolean
            Get
                Return _automRecon
            End Get
            Set(ByVal value As Boolean)
                _automRecon = value
            End Set
        End Property


        ''' <summary>
        ''' Clamped to 0..60000 ms. TcpDisConn waits this long before shutting the socket down, and
        ''' also passes it to Socket.Close rounded up to whole seconds. For example 1500 gives a
        ''' wait of about 1.5 s followed by Close(2).
        ''' </summary>
        Public Property LingerTime() As Integer
            Get
                Return _LingerTime
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    Value = 0
                ElseIf Value > 60000 Then
                    Value = 60000
                End If
                _LingerTime = Value
            End Set
        End Property


        ''' <summary>
        ''' In seconds, clamped to 0..7200. SendRequest replaces a reused socket that has been open
        ''' longer than this. A value of 0 makes SendRequest close the socket after every request,
        ''' whatever either side asked for keep-alive.
        ''' </summary>
        Public Property ConnectionHoldTime() As Integer
            Get
                Return _ConnectionHoldTime
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    _ConnectionHoldTime = 0
                ElseIf Value > 7200 Then
                    _ConnectionHoldTime = 7200
                Else
                    _ConnectionHoldTime = Value
                End If
            End Set
        End Property

        Public ReadOnly Property InstanceID() As String
            Get
                Return _instanceID
            End Get
        End Property


        ''' <summary>
        ''' Clamped to 0..300000 ms. This value is used for every new socket, and for any request
        ''' whose per-command timeout is -1. Setting 0 here means the socket uses no receive timeout
        ''' at all.
        ''' </summary>
        Public Property ReceiveTimeOut() As Integer
            Get
                Return _ReceiveTimeOut
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    Value = 0
                ElseIf Value > 300000 Then
                    Value = 300000
                End If
                _ReceiveTimeOut = Value
            End Set
        End Property

        ''' <summary>
        ''' Same clamp and fallback role as ReceiveTimeOut, for writes to the socket.
        ''' </summary>
        Public Property SendTimeOut() As Integer
            Get
                Return _SendTimeOut
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    Value = 0
                ElseIf Value > 300000 Then
                    Value = 300000
                End If
                _SendTimeOut = Value
            End Set
        End Property


        Public ReadOnly Property ReturnCode() As Integer
            Get
                Return _ReturnCode
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the last worker message.
        ''' </summary>
        Public ReadOnly Property ReturnMessage() As String
            Get
                Return _ReturnMsg
            End Get
        End Property

        ''' <summary>
        ''' Indicates if the current worker is stopped,
        ''' or if a requested stop isn't already performed.
        ''' </summary>
        Public ReadOnly Property IsStopped() As Boolean
            Get
                Return _Stopped
            End Get
        End Property

        ''' <summary>
        ''' The setter acts only while the flag is still False. Once StopWork has been set to True
        ''' the worker stays in stop mode, and assigning False afterwards changes nothing.
        ''' </summary>
        Public Property StopWork() As Boolean
            Get
                Return _StopWork
            End Get
            Set(ByVal value As Boolean)
                If Not _StopWork Then
                    _StopWork = value
                End If
            End Set
        End Property

#End Region

#Region "Local   -   Methods . . . "


#Region "Local   -   Methods -  Dx2 . . . "


        'OK
        Private Function ConnectToDex2() As Boolean

            ' Opens the protocol session. It sends a ConnOpen carrying the user ID over a
            ' keep-alive request and treats status 200 as success, which sets _DexConnected. It
            ' returns False without any request if a session is already open or no server URI is
            ' set. An OpenInfo payload in the reply is kept in _CryptChkStr, which UserCheck later
            ' sends back together with the encryption object built here.
            Dim ConnOpen As KsDx2ConnOpen
            Dim HttpReq As KsHttpRequest
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response

            Try
                ConnectToDex2 = True

                '	Evtl. Meldungen löschen
                ClearMsg()

                '	Schon Verbunden? Dann den Vorgang nicht nochmal ausführen, dass würde zum Fehler führen
                If _DexConnected Then
                    '   Der Zustand ist offenbar nicht ereichbar - aber aktuell auch nicht relevant --> Logisch OK
                    Return False
                End If

                '	User gegeben = User verschlüsselt arbeiten - Ansonsten ohne Benutzer
                If Not String.IsNullOrEmpty(_UserID) And Not String.IsNullOrEmpty(_UserPwd) Then
                    ' Encryption needs both the ID and the password to be non-empty. The object is
                    ' built from the password; TransmitTask and UserCheck attach it to requests,
                    ' and GetDx2Resp passes it to every KsDx2Response it creates.
                    _CryptObj = New KsDx2StdCrypt(_UserPwd)
                Else
                    _CryptObj = Nothing
                    _UserPwd = String.Empty
                    _UserID = String.Empty
                End If

                'server URI gegeben
                If String.IsNullOrEmpty(_Server) Then
                    '   Logisch OK
                    Return False
                End If


                '   Transportarchiv füllen
                ConnOpen = New KsDx2ConnOpen()
                ' On a first connect no socket exists yet, so SetBaseDexData leaves the endpoint
                ' and sender fields unset on this object. They are filled only when an earlier
                ' request left a socket open.
                Me.SetBaseDexData(ConnOpen)
                ConnOpen.UserID = _UserID
                HttpReq = Nothing
                HttpRsp = Nothing

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(ConnOpen, HttpReq) Then

                    HttpReq.KeepAlive = True

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then

                        ' Only status 200 counts as an open session. Any other status keeps
                        ' _DexConnected False; GetDx2Resp has already recorded the server's
                        ' message for that status through SetDexRspMsg.
                        If Dx2Resp.Status = 200 Then
                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg

                            ' Only an OpenInfo payload updates the check string. Any other content
                            ' type keeps the value from the previous session, unless
                            ' DisConnectFromDex2 cleared it after a 202.
                            If Dx2Resp.ContentDataType = "OpenInfo" Then
                                '   Bestätigung der Namensüberprüfung (Absender[Proxy]<-->Server) = Gegenprüfstring
                                _CryptChkStr = Dx2Resp.ContentData
                            End If


                            _DexConnected = True
                            ConnectToDex2 = True
                        Else
                            _DexConnected = False
                            ConnectToDex2 = False
                        End If
                    Else
                        _DexConnected = False
                        ConnectToDex2 = False
                    End If
                End If

            Catch ex As Exception
                ' The protocol calls share this catch pattern: log the exception type and a
                ' single-line message, record a code-99 message through SetErrMsg, mark the
                ' session closed and report False.
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.ConnectToDex2: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                SetErrMsg(ex, "Verbindungsaufbau (DEX-ZWO)")
                _DexConnected = False
                ConnectToDex2 = False
            End Try

        End Function


        ''' <summary>
        ''' Checks if the current connection is still active.
        ''' </summary>
        ''' <param name="Recon">
        ''' Recon tries to reconnect if connection is no longer available.
        ''' </param>
        Private Function ConnectionAlive(ByVal Recon As Boolean) As Boolean

            '   Verbindung zu einem Server herstellen
            Dim IsAlive As KsDx2IsAlive
            ' Sends an IsAlive probe and expects status 201. With Recon set, any other status
            ' first closes the session with DisConnectFromDex2 and then reconnects. An exchange
            ' that produced no usable response reconnects directly through TryReconnect. Without
            ' Recon the method only reports True or False.
            Dim HttpReq As KsHttpRequest
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response
            Try

                '   Evtl. Meldungen löschen
                ConnectionAlive = True
                ClearMsg()


                '   Schon Verbunden? Dann den Vorgang nicht nochmal ausführen, dass würde zum Fehler führen
                If Not _DexConnected Then
                    _HasMessage = True
                    _MsgText = "Vor einer Verbindungsprüfung muß diese zunächst aufgebaut werden!"
                    _MsgCode = 90
                    _MsgTitle = "Verbindungsprüfung"
                End If

                '   Transportarchiv füllen
                IsAlive = New KsDx2IsAlive()
                Me.SetBaseDexData(IsAlive)
                HttpReq = Nothing
                HttpRsp = Nothing

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(IsAlive, HttpReq) Then

                    ' Einbindung in eine persistente Verbindung
                    HttpReq.KeepAlive = True

                    'Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then

                        ' 201 is the only status accepted as alive. The accepted code is stored so
                        ' that callers can read it through Dx2OkCode.
                        If Dx2Resp.Status = 201 Then

                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg
                            Return True

                        Else

                            If Recon Then

                                ' DisConnectFromDex2 sends ConnClose only while _DexConnected is
                                ' still True, so it must run before TryReconnect, which clears
                                ' that flag.
                                Me.DisConnectFromDex2()
                                Return Me.TryReconnect()

                            End If

                            Return False

                        End If

                    Else

                        If Recon Then

                            ' No close request is sent on this path because the exchange itself
                            ' failed. TryReconnect drops the socket and opens a new session
                            ' directly.
                            Return Me.TryReconnect()

                        Else

                            Return False

                        End If

                    End If

                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.ConnectionAlive: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))

                SetErrMsg(ex, "Verbindungsprüfung (DEX-ZWO)")

                _DexConnected = False
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Is trying to reconnect if ConnectionAlive
        ''' failed.
        ''' </summary>
        ''' <returns>
        ''' True on success
        ''' </returns>
        Private Function TryReconnect() As Boolean

            ' Clears _DexConnected before calling ConnectToDex2, because ConnectToDex2 returns
            ' False at once while that flag is set. Dropping the socket here makes the next
            ' SendRequest open a fresh connection. On failure it replaces the message left by
            ' ConnectToDex2 with a code-100 notice asking for a restart.
            Try
                _DexConnected = False
                Me.TcpDisConn(False)
                If Not Me.ConnectToDex2() Then
                    Me.ClearMsg()

                    _HasMessage = True
                    _MsgCode = 100
                    _MsgText = "Das Wiederherstellen der Verbindung schlug fehlt." & _
                               "Sie sollten das Programm neu starten."
                    _MsgTitle = "Verbindungsprüfung / -wiederherstellung"

                    Return False
                End If

                Return True

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.TryReconnect: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))

                SetErrMsg(ex, "Verbindungswiederherstellung (DEX-ZWO)")

                _DexConnected = False
                Return False
            End Try

        End Function


        'OK
        Private Function DisConnectFromDex2() As Boolean

            '   Verbindung zu einem Server herstellen
            Dim ConnClose As KsDx2ConnClose
            ' Sends ConnClose over a request marked as not keep-alive, so SendRequest closes the
            ' socket after the reply unless the response itself asks for keep-alive. Only status
            ' 202 resets the session state. On any other status the session stays marked as open
            ' and the encryption data are kept.
            Dim HttpReq As KsHttpRequest
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response

            Try

                '	Evtl. Meldungen löschen
                DisConnectFromDex2 = True
                ClearMsg()

                '   Transportarchiv füllen
                If Not _DexConnected Then Return False

                'server URI gegeben
                If String.IsNullOrEmpty(_Server) Then
                    '   Logisch OK
                    Return False
                End If

                ConnClose = New KsDx2ConnClose()
                SetBaseDexData(ConnClose)
                HttpReq = Nothing
                HttpRsp = Nothing

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(ConnClose, HttpReq) Then

                    '   Persistente Verbindung?
                    HttpReq.KeepAlive = False

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then

                        If Dx2Resp.Status = 202 Then

                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg

                            '   Alles vergessen und die Grundabfrage starten´
                            _DexConnected = False
                            ' Dropping the encryption object and the check string means the next
                            ' ConnectToDex2 rebuilds both from the stored credentials and the new
                            ' OpenInfo reply.
                            _CryptObj = Nothing
                            _CryptChkStr = String.Empty
                            Return True
                        Else
                            Return False
                        End If

                    Else
                        Return False
                    End If
                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.DisConnectFromDex2: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))

                SetErrMsg(ex, "Verbindungsabbau (DEX-ZWO)")
                _DexConnected = False
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Sends a task's complete request data as one protocol request, encrypted when an
        ''' encryption object exists, and accepts status 210 or 211. A task whose data are
        ''' incomplete or cannot be gathered returns False without contacting the server. If the
        ''' exchange itself fails and ReconnectAutom is on, the method reconnects and calls itself
        ''' one more time.
        ''' </summary>
        Private Function TransmitTask(ByVal Task As KsDx2TaskObjProxy) As Boolean

            '   Verbindung zu einem Server herstellen
            Dim Dx2Rqst As KsDx2Request
            Dim HttpReq As KsHttpRequest
            Dim PostCache As Boolean
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response

            Try

                '	Evtl. Meldungen löschen
                TransmitTask = True
                ClearMsg()

                '   Keine Datenübertragung, wenn bislang keine Verbindung vorliegt
                If Not _DexConnected Then
                    _HasMessage = True
                    _MsgText = "Arbeitsabfragen sind erst nach einem Verbindungsaufbau möglich!"
                    _MsgCode = 90
                    _MsgTitle = "Verbindungsprüfung"
                    Return False
                End If


                '   Transportarchiv füllen
                Dx2Rqst = New KsDx2Request()
                Me.SetBaseDexData(Dx2Rqst)
                Dx2Rqst.CryptionObj = _CryptObj
                ' IsCrypted follows the presence of the encryption object, so a session opened
                ' without credentials sends its task data in plain form.
                Dx2Rqst.IsCrypted = Not _CryptObj Is Nothing

                With Task
                    '   Alle Daten gegeben
                    If Not .RequestDataComplete Then
                        ' This returns False with no message set, because ClearMsg already ran at
                        ' the start of the call.
                        Return False
                    End If

                    '   Ist die ID vorhanden (notwendig und immer von wegen Task und so)?
                    If String.IsNullOrEmpty(.TaskInfo.TaskID) Then
                        ' A missing TaskID is generated here and written back to the task.
                        ' PollTask, GetTaskInfo and AbortTask later build their requests from the
                        ' same task, so they address the same ID the server received.
                        .TaskInfo.TaskID = Guid.NewGuid.ToString
                    End If
                    Dx2Rqst.TaskID = .TaskInfo.TaskID
                End With

                Dx2Rqst.ContentDataType = Task.RequestDataType
                ' GetTotalRequestData writes the payload into ContentData. If it returns False,
                ' the send stops, again without a message.
                If Not Task.GetTotalRequestData(Dx2Rqst.ContentData) Then
                    Return False
                End If
                Dx2Rqst.DataComplete = True
                'keine Einzelabfragendaten - es wird nur eine Abfragedaten komlett verschickt
                Dx2Rqst.DataPosEnd = Dx2Rqst.ContentData.Length
                ' The whole payload goes out as one piece, so for a payload of length 5120 the
                ' range is 0..5120, and both completion flags are set.
                Dx2Rqst.DataPosStart = 0
                Dx2Rqst.UserId = _UserID
                Dx2Rqst.IsComplete = True


                HttpReq = Nothing
                HttpRsp = Nothing
                PostCache = False

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(Dx2Rqst, HttpReq) Then

                    '   Persistente Verbindung?
                    HttpReq.KeepAlive = True

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then
                        ' 210 and 211 are both treated as accepted and stored as the OK status.
                        ' Any other status leaves the result False, with the message that
                        ' SetDexRspMsg recorded inside GetDx2Resp.
                        If Dx2Resp.Status = 210 Or Dx2Resp.Status = 211 Then

                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg
                            Return True
                        Else
                            Return False
                        End If
                    Else

                        '   Versuch einer automatischen Reconnection und erneuter eigener Aufruf
                        If _automRecon And Not _InternalRecon Then
                            Try
                                ' _InternalRecon limits the retry to one level: the nested call
                                ' sees the flag as True and skips this block. The Finally block
                                ' clears the flag even when the retry throws.
                                _InternalRecon = True
                                If Me.ConnectionAlive(True) Then
                                    Return TransmitTask(Task)
                                End If
                            Finally
                                _InternalRecon = False
                            End Try
                        End If

                    End If
                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.TransmitTask: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                SetErrMsg(ex, "Arbeitsabfrage (DEX-ZWO)")
                TransmitTask = False
                Return False

            End Try

            TransmitTask = False

        End Function


        ''' <summary>
        ''' Asks the server for the next piece of a task's result. Status 212 is accepted without
        ''' adding data. 213 must carry a data part. 219 may carry a final part. Each part is added
        ''' to the task with its start and end positions and the server's progress counters.
        ''' HandleTaskProxy repeats this call while _DxOkCode stays 213.
        ''' </summary>
        Private Function PollTask(ByRef Task As KsDx2TaskObjProxy) As Boolean

            Dim DataPoll As KsDx2DataPoll
            Dim HttpReq As KsHttpRequest
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response
            Dim DataAdded As Boolean
            Dim Part As KsDx2DataPart
            Dim Part2 As KsDx2DataPart

            Try

                '	Evtl. Meldungen löschen
                PollTask = True
                ClearMsg()

                '   Keine Datenübertragung, wenn bislang keine Verbindung vorliegt
                If Not _DexConnected Then
                    _HasMessage = True
                    _MsgText = "Datenabfragen sind erst nach einem Verbindungsaufbau möglich!"
                    _MsgCode = 90
                    _MsgTitle = "Verbindungsprüfung"
                    Return False
                End If


                '   Transportarchiv füllen
                DataPoll = New KsDx2DataPoll(Task.TaskInfo.TaskID, _UserID)
                SetBaseDexData(DataPoll)
                HttpReq = Nothing
                HttpRsp = Nothing

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(DataPoll, HttpReq) Then

                    '   Persistente Verbindung einschalten
                    HttpReq.KeepAlive = True

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then

                        DataAdded = False

                        Select Case Dx2Resp.Status
                            Case 212 'OK

                                DataAdded = True

                            Case 213 'OK & mehr Continuation

                                '   Antwortdaten einfügen
                                If String.IsNullOrEmpty(Dx2Resp.ContentData) Then
                                    ' ClearMsg here also zeroes _DxOkCode, so the poll loop in
                                    ' HandleTaskProxy stops instead of asking again.
                                    Me.ClearMsg()
                                    _HasMessage = True
                                    _MsgText = "Obwohl Daten übertragen werden sollten fehlen diese in der aktuellen Übertragung"
                                    _MsgCode = 90
                                    _MsgTitle = "Datenverarbeitung (poll) [DEX-ZWO]"

                                    '   Es hat Fehler bei der Datenverarbeitung gegeben
                                    Return False
                                End If

                                ' For example, a reply with positions 0 and 1024 and progress 1 of
                                ' 4 becomes one part covering 0..1024, and the task receives 1 and
                                ' 4 as its current and maximum counters.
                                Part = New KsDx2DataPart(Dx2Resp.ContentData, Dx2Resp.DataPosStart, Dx2Resp.DataPosEnd)
                                Task.AddRspData(Part, Dx2Resp.TaskCurrent, Dx2Resp.TaskMax)
                                DataAdded = True

                            Case 219
                                ' For 219 the data are optional; an empty payload still counts as
                                ' success and ends polling in HandleTaskProxy.
                                If Not String.IsNullOrEmpty(Dx2Resp.ContentData) Then
                                    '   Antwortdaten einfügen
                                    Part2 = New KsDx2DataPart(Dx2Resp.ContentData, Dx2Resp.DataPosStart, Dx2Resp.DataPosEnd)
                                    Task.AddRspData(Part2, Dx2Resp.TaskCurrent, Dx2Resp.TaskMax)
                                End If

                                DataAdded = True

                            Case Else
                                ' Any other status ends the poll with the server's message.
                                ' _DxOkCode stays 0 here, so the caller neither polls again nor
                                ' marks the task ready.
                                Me.SetDexRspMsg(Dx2Resp)
                                Return False
                        End Select

                        If DataAdded Then
                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg
                        End If

                    Else

                        '   Versuch einer automatischen Reconnection und erneuter eigener Aufruf
                        If _automRecon And Not _InternalRecon Then
                            Try
                                _InternalRecon = True
                                If Me.ConnectionAlive(True) Then
                                    Return PollTask(Task)
                                End If
                            Finally
                                _InternalRecon = False
                            End Try
                        End If
                        Return False

                    End If

                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.PollTask: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                SetErrMsg(ex, "Datenabfrage (DEX-ZWO)")
                PollTask = False
                Return False

            End Try

        End Function


        ''' <summary>
        ''' Fetches the server's state for a task, expecting status 232 with a serialized
        ''' KsDx2TaskInfo. It copies that state into the worker's _TaskObjP and _TaskObj, whichever
        ''' are set; the Task argument supplies only the TaskID. If the state shows an abort request
        ''' or a finished abort, a code-10 message describes which one.
        ''' </summary>
        Private Function GetTaskInfo(ByRef Task As KsDx2TaskObjProxy) As Boolean

            Dim TaskStates As KsDx2TaskStates
            Dim HttpReq As KsHttpRequest
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response
            Dim DataAdded As Boolean
            Dim DxTaskInfo As KsDx2TaskInfo


            Try
                '	Evtl. Meldungen löschen
                GetTaskInfo = True
                ClearMsg()

                '   Keine Datenübertragung, wenn bislang keine Verbindung vorliegt
                If Not _DexConnected Then
                    _HasMessage = True
                    _MsgText = "Datenabfragen sind erst nach einem Verbindungsaufbau möglich!"
                    _MsgCode = 90
                    _MsgTitle = "Verbindungsprüfung"
                    Return False
                End If


                '   Transportarchiv füllen
                TaskStates = New KsDx2TaskStates(Task.TaskInfo.TaskID)
                SetBaseDexData(TaskStates)

                HttpReq = Nothing
                HttpRsp = Nothing

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(TaskStates, HttpReq) Then

                    '   Persistente Verbindung einschalten
                    HttpReq.KeepAlive = True

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then

                        DataAdded = False

                        Select Case Dx2Resp.Status
                            Case 232 'OK
                                ' An empty 232 payload is treated as a local processing fault with
                                ' code 90, not as a server error.
                                If String.IsNullOrEmpty(Dx2Resp.ContentData) Then
                                    Me.ClearMsg()
                                    _HasMessage = True
                                    _MsgText = "Obwohl Daten übertragen werden sollten fehlen diese in der aktuellen Übertragung"
                                    _MsgCode = 90
                                    _MsgTitle = "Datenverarbeitung (taskinfo) [DEX-ZWO]"

                                    '   Es hat Fehler bei der Datenverarbeitung gegeben
                                    Return False
                                End If

                                '   Meldungsinhalt auspacken, prüfen und einsetzen
                                DxTaskInfo = New KsDx2TaskInfo
                                ' FromDataString parses the payload into the state object. A parse
                                ' failure stops here, before any task field has been changed.
                                If Not DxTaskInfo.FromDataString(Dx2Resp.ContentData) Then
                                    Me.ClearMsg()
                                    _HasMessage = True
                                    _MsgText = "Die empfangenen Daten konnten nicht an- bzw. eingefügt werden."
                                    _MsgCode = 90
                                    _MsgTitle = "Datenverarbeitung (taskinfo) [DEX-ZWO]"

                                    '   Es hat Fehler bei der Datenverarbeitung gegeben
                                    Return False
                                End If

                                DataAdded = True

                                ' The proxy task is cast to KsDx2TaskObj to reach its TaskInfo.
                                ' All eight state fields, including both abort flags, are
                                ' overwritten with the server's values.
                                If Me._TaskObjP IsNot Nothing Then
                                    With DirectCast(Me._TaskObjP, KsDx2TaskObj).TaskInfo
                                        .TaskIsReady = DxTaskInfo.TaskIsReady
                                        .TaskMax = DxTaskInfo.TaskMax
                                        .TaskCurrent = DxTaskInfo.TaskCurrent
                                        .TaskErrCode = DxTaskInfo.TaskErrCode
                                        .TaskErrMsg = DxTaskInfo.TaskErrMsg
                                        .TaskHasError = DxTaskInfo.TaskHasError
                                        .TaskAborted = DxTaskInfo.TaskAborted
                                        .AbortTask = DxTaskInfo.AbortTask

                                        If .AbortTask Or .TaskAborted Then
                                            '   Die vorliegende Anforderung wurde abgebrochen oder der Abbruchwunsch wurde signalisiert
                                            Me.ClearMsg()
                                            _HasMessage = True
                                            ' For example, AbortTask True with TaskAborted False
                                            ' gives the "marked for abort" text, while TaskAborted
                                            ' True, with or without AbortTask, gives the "aborted"
                                            ' text.
                                            If .AbortTask And Not .TaskAborted Then
                                                _MsgText = "Die angefrage Aufgabe wurde durch den Benutzer zum Abbruch markiert."
                                            Else
                                                _MsgText = "Die angefrage Aufgabe wurde durch den Benutzer abgebrochen.."
                                            End If
                                            _MsgCode = 10
                                            _MsgTitle = "Datenverarbeitung (taskinfo) [DEX-ZWO]"

                                        End If
                                    End With
                                End If

                                ' The same copy is applied to the non-proxy task field, so a
                                ' worker that holds both task objects keeps them in step.
                                If Me._TaskObj IsNot Nothing Then
                                    With Me._TaskObj.TaskInfo
                                        .TaskIsReady = DxTaskInfo.TaskIsReady
                                        .TaskMax = DxTaskInfo.TaskMax
                                        .TaskCurrent = DxTaskInfo.TaskCurrent
                                        .TaskErrCode = DxTaskInfo.TaskErrCode
                                        .TaskErrMsg = DxTaskInfo.TaskErrMsg
                                        .TaskHasError = DxTaskInfo.TaskHasError
                                        .TaskAborted = DxTaskInfo.TaskAborted
                                        .AbortTask = DxTaskInfo.AbortTask

                                        If .AbortTask Or .TaskAborted Then
                                            '   Die vorliegende Anforderung wurde abgebrochen oder der Abbruchwunsch wurde signalisiert
                                            Me.ClearMsg()
                                            _HasMessage = True
                                            If .AbortTask And Not .TaskAborted Then
                                                _MsgText = "Die angefrage Aufgabe wurde durch den Benutzer zum Abbruch markiert."
                                            Else
                                                _MsgText = "Die angefrage Aufgabe wurde durch den Benutzer abgebrochen.."
                                            End If
                                            _MsgCode = 10
                                            _MsgTitle = "Datenverarbeitung (taskinfo) [DEX-ZWO]"

                                        End If
                                    End With
                                End If

                            Case Else
                                Me.SetDexRspMsg(Dx2Resp)
                                Return False
                        End Select

                        If DataAdded Then
                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg
                        End If

                    Else

                        '   Versuch einer automatischen Reconnection und erneuter eigener Aufruf
                        If _automRecon And Not _InternalRecon Then
                            Try
                                _InternalRecon = True
                                If Me.ConnectionAlive(True) Then
                                    Return GetTaskInfo(Task)
                                End If
                            Finally
                                _InternalRecon = False
                            End Try
                        End If
                        Return False

                    End If

                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.GetTaskInfo: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                SetErrMsg(ex, "Datenabfrage (DEX-ZWO)")
                GetTaskInfo = False
                Return False

            End Try

        End Function


        ''' <summary>
        ''' Sends an abort for the task's ID and expects status 233 together with the resulting task
        ''' state. Only the readiness, progress and error fields of Task.TaskInfo are updated here;
        ''' the abort flags are left to GetTaskInfo, which HandleTaskProxy calls on later passes
        ''' until TaskAborted is set.
        ''' </summary>
        Private Function AbortTask(ByVal Task As KsDx2TaskObjProxy) As Boolean

            Dim TaskAbort As KsDx2TaskAbort
            Dim HttpReq As KsHttpRequest
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response
            Dim DataAdded As Boolean
            Dim DxTaskInfo As KsDx2TaskInfo

            Try
                '	Evtl. Meldungen löschen
                AbortTask = True
                ClearMsg()

                '   Keine Datenübertragung, wenn bislang keine Verbindung vorliegt
                If Not _DexConnected Then
                    _HasMessage = True
                    _MsgText = "Datenabfragen sind erst nach einem Verbindungsaufbau möglich!"
                    _MsgCode = 90
                    _MsgTitle = "Verbindungsprüfung"
                    Return False
                End If


                '   Transportarchiv füllen
                TaskAbort = New KsDx2TaskAbort(Task.TaskInfo.TaskID)
                SetBaseDexData(TaskAbort)
                HttpReq = Nothing
                HttpRsp = Nothing

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(TaskAbort, HttpReq) Then

                    '   Persistente Verbindung einschalten
                    HttpReq.KeepAlive = True

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then

                        DataAdded = False

                        Select Case Dx2Resp.Status
                            Case 233 'OK
                                '   Meldung entgegennehmen
                                If String.IsNullOrEmpty(Dx2Resp.ContentData) Then
                                    Me.ClearMsg()
                                    _HasMessage = True
                                    _MsgText = "Obwohl Daten übertragen werden sollten fehlen diese in der aktuellen Übertragung"
                                    _MsgCode = 90
                                    _MsgTitle = "Datenverarbeitung (taskabort) [DEX-ZWO]"

                                    '   Es hat Fehler bei der Datenverarbeitung gegeben
                                    Return False
                                End If

                                '   Meldungsinhalt auspacken, prüfen und einsetzen
                                DxTaskInfo = New KsDx2TaskInfo
                                If Not DxTaskInfo.FromDataString(Dx2Resp.ContentData) Then
                                    Me.ClearMsg()
                                    _HasMessage = True
                                    _MsgText = "Die empfangenen Daten konnten nicht an- bzw. eingefügt werden."
                                    _MsgCode = 90
                                    _MsgTitle = "Datenverarbeitung (taskabort) [DEX-ZWO]"

                                    '   Es hat Fehler bei der Datenverarbeitung gegeben
                                    Return False
                                End If

                                DataAdded = True

                                ' Unlike GetTaskInfo, this writes into the Task argument itself
                                ' and leaves AbortTask and TaskAborted as they were.
                                With Task.TaskInfo
                                    .TaskIsReady = DxTaskInfo.TaskIsReady
                                    .TaskMax = DxTaskInfo.TaskMax
                                    .TaskCurrent = DxTaskInfo.TaskCurrent
                                    .TaskErrCode = DxTaskInfo.TaskErrCode
                                    .TaskErrMsg = DxTaskInfo.TaskErrMsg
                                    .TaskHasError = DxTaskInfo.TaskHasError
                                End With

                            Case Else
                                Me.SetDexRspMsg(Dx2Resp)
                                Return False
                        End Select

                        If DataAdded Then
                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg
                        End If

                    Else

                        '   Versuch einer automatischen Reconnection und erneuter eigener Aufruf
                        If _automRecon And Not _InternalRecon Then
                            Try
                                _InternalRecon = True
                                If Me.ConnectionAlive(True) Then
                                    Return AbortTask(Task)
                                End If
                            Finally
                                _InternalRecon = False
                            End Try
                        End If
                        Return False

                    End If

                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.AbortTask: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                SetErrMsg(ex, "Datenabfrage (DEX-ZWO)")
                AbortTask = False
                Return False

            End Try

        End Function

        'OK
        Private Function UserCheck() As Boolean

            ' Sends the user ID, the check string from ConnOpen and the encryption object as a
            ' KsDx2UserCheck, and expects status 203. It requires an open session and uses the
            ' same one-level reconnect retry as the other protocol calls.
            Dim ChkUsr As KsDx2UserCheck
            Dim HttpReq As KsHttpRequest
            Dim PostCache As Boolean
            Dim HttpRsp As KsHttpResponse
            Dim Dx2Resp As KsDx2Response

            Try
                '	Evtl. Meldungen löschen
                UserCheck = True
                ClearMsg()

                '   Keine Datenübertragung, wenn bislang keine Verbindung vorliegt
                If Not _DexConnected Then
                    _HasMessage = True
                    _MsgText = "Die Benutzerprüfung ist erst nach einem Verbindungsaufbau möglich!"
                    _MsgCode = 90
                    _MsgTitle = "Verbindungsprüfung"
                    Return False
                End If

                '   Transportarchiv füllen
                ChkUsr = New KsDx2UserCheck(_UserID, _CryptChkStr, _CryptObj)
                SetBaseDexData(ChkUsr)
                ChkUsr.IsComplete = True

                HttpReq = Nothing
                HttpRsp = Nothing
                PostCache = False

                '   DEX-ZWO-Archiv in einen HTTP-Container packen
                If Me.GetHttpReq(ChkUsr, HttpReq) Then

                    '   Persistente Verbindung einschalten
                    HttpReq.KeepAlive = True

                    '   Dataquery ausführen
                    Dx2Resp = Nothing
                    If Me.GetDx2Resp(HttpReq, Dx2Resp) Then
                        ' 203 is the only accepted status. A refused check keeps the session open
                        ' and leaves the server's message in the message fields.
                        If Dx2Resp.Status = 203 Then

                            _DxOkCode = Dx2Resp.Status
                            _DxOkMsg = Dx2Resp.StatusMsg
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        '   Versuch einer automatischen Reconnection und erneuter eigener Aufruf
                        If _automRecon And Not _InternalRecon Then
                            Try
                                _InternalRecon = True
                                If Me.ConnectionAlive(True) Then
                                    Return UserCheck()
                                End If
                            Finally
                                _InternalRecon = False
                            End Try
                        End If
                        Return False
                    End If
                End If

            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsDex2SvrPrxyCltStdWorker.UserCheck: ERROR [" & ex.GetType().Name & "] - " & ObleZa.Common.Server.KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                SetErrMsg(ex, "Benutzerprüfung (DEX-ZWO)")
                UserCheck = False
                Return False

            End Try

        End Function

#End Region

        ''' <summary>
        '''   Retrieves the timeoutvalues for the different
        '''   Dx2-Proxy-commands.
        ''' </summary>
        ''' <param name="Command">
        '''   The command on that the
        ''' </param>
        ''' <returns>
        '''   The value of the corresponding timeout >= 0 = Timeout in [ms]
        '''                                           -1 = default-timeouts used [ms]
        '''                                            known as DEFAULTTIMEOUT.
        ''' </returns>
        Default Public Property [Dx2TransmitTimeouts](ByVal Command As KxDx2ClientCmds) As Integer
            Get
                ' The command's integer value indexes the eight-entry array directly. A command
                ' whose value lies outside 0..7 therefore raises IndexOutOfRangeException instead
                ' of returning a default.
                Return _DxTimeOuts(Command)
            End Get
            Set(ByVal value As Integer)
                ' Values below 1 become -1, which makes SendRequest fall back to SendTimeOut and
                ' ReceiveTimeOut; values above 60000 are capped. Setting 0 thus yields -1 and the
                ' current defaults (30000 ms unless changed), not the socket's infinite wait.
                If value < 1 Then value = -1
                If value > 60000 Then value = 60000
                _DxTimeOuts(Command) = value
            End Set
        End Property


        ''' <summary>
        ''' Create and handle the tasks for sending and receiving
        ''' data from to a server.
        ''' </summary>
        Private Function SendRequest(ByVal Request As Http.KsHttpRequest, _
                                     ByRef Resp As Http.KsHttpResponse) As Boolean
            ' Passing -1 for both timeouts leaves the socket on the SendTimeOut and ReceiveTimeOut
            ' values.
            SendRequest = SendRequest(Request, Resp, -1, -1)
        End Function

        ''' <summary>
        ''' Opens a TCP-connection and sends a request to a server.
        ''' </summary>
        Private Function SendRequest(ByVal Request As KsHttpRequest, _
                                     ByRef Resp As KsHttpResponse, _
                                     ByVal SndTimeOut As Integer, _
                                     ByVal RecTimeOut As Integer) As Boolean

            ' Writes the serialized HTTP request to the cached socket, opening or replacing the
            ' socket as needed. It then reads 1024-byte chunks and hands them to
            ' Resp.AddReceivedData until the response object reports a finished state. True means
            ' a fully accepted response, or an HTTP protocol error taken from a WebException.
            ' False comes with _ReturnCode/_ReturnMsg set. Pos records the last step reached and
            ' is written into exception messages to locate the failure.
            Dim _currentState As KsMsgReceiveState
            Dim Pos As Integer = 0


            SendRequest = True

            Try
                '   Schrittzahl: Debugzwecke
                Pos = 1


                ' A request without a method gets a synthetic 601 response, which SetHttpRespMsg
                ' later shows as a client-side fault.
                If Request.Method = KsHttpMethods.METHODNONE Then
                    Resp = New KsHttpResponse()
                    Resp.StatusCode = 601
                    Resp.StatusMsg = "No valid method (clientside)"
                    SendRequest = False

                    '   Mehr geht nicht, also: fertig!
                    Exit Try
                End If

                SendRequest = True

                ' A pending stop is honoured before any socket work. Return still passes through
                ' the Finally block, which sets _Stopped again.
                If _StopWork Then
                    _Stopped = True
                    Return False
                End If

                _Stopped = False


                '   Errorcode und jegliche Details löschen
                _ReturnCode = 0
                _ReturnMsg = String.Empty


                '   Schrittzahl: Debugzwecke
                Pos = 2

                '   Was sofort geht
                Resp = New KsHttpResponse()


                '   Spezielle Sonderfälle
                'keine gültigen Übergabeparameter
                If Request Is Nothing Then
                    _ReturnCode = -100
                    _ReturnMsg = "No request data!"
                    Return False
                End If


                '   Schrittzahl: Debugzwecke
                Pos = 3


                '   Ermittlung, ob es sich um ein HTTPS-/TCP/SSL-Request handelt
                If String.IsNullOrEmpty(Request.URI) Then Request.URI = Request.GetUriOfTotReqStr()
                Dim SSLTrans As Boolean = Request.TotalRequestURL.ToLower().StartsWith("https://")

                'Socket initialisieren
                If _TcpConn Is Nothing Then

                    '   Schrittzahl: Debugzwecke
                    Pos = 4


                    _TcpConn = TcpConn(Request.GetServerOfTotReqStr(), Request.GetPortOfTotReqStr)


                    '   Test, ob das Anhalten angemeldet wurde
                    If _StopWork Then
                        Return False
                    End If

                ElseIf _TcpConn.Connected And _EndPointString.Equals(Request.GetEndPointOfTotReqStr()) And _UsedSSL = SSLTrans Then

                    'Verbindung offenbar vorhanden, prüfen ob zu lange
                    Dim CurDate As DateTime = Now
                    ' A socket is reused only if it is connected, has the same endpoint string and
                    ' uses the same TLS mode. For example, with a hold time of 7200 and a socket
                    ' opened 7300 s ago, TotalSeconds is 7300 > 7200, so the socket is closed and
                    ' reopened before sending.
                    Dim TDif As TimeSpan = CurDate.Subtract(_ConnStartTime)

                    If TDif.TotalSeconds > _ConnectionHoldTime Then
                        '   Schrittzahl: Debugzwecke
                        Pos = 5

                        '   Verbindung offenbar zu lange bestehend, daher alte schließen und eine neue Verbindung herstellen
                        TcpDisConn(False)

                        'Prüfung auf die Stopanforderung
                        If _StopWork Then
                            Return False
                        End If

                        _TcpConn = TcpConn(Request.GetServerOfTotReqStr(), Request.GetPortOfTotReqStr)
                    End If
                Else

                    '   Schrittzahl: Debugzwecke
                    Pos = 6

                    '   Es wurde ein anderer Serverendpoint angefordert, daher alte Verbindung schließen und eine neue Verbindung herstellen
                    TcpDisConn(False)

                    'Prüfung auf die Stopanforderung
                    If _StopWork Then
                        Return False
                    End If

                    ' The endpoint or TLS mode changed, or the socket dropped. TcpDisConn also
                    ' clears _DexConnected, so after a request on a reopened socket the next
                    ' HandleTaskProxy pass runs ConnectToDex2 again.
                    _TcpConn = TcpConn(Request.GetServerOfTotReqStr(), Request.GetPortOfTotReqStr)
                End If

                '   Schrittzahl: Debugzwecke
                Pos = 7

                'Keine Verbindung möglich, daher zurückgehen
                If _TcpConn Is Nothing Then
                    ' When TcpConn yields Nothing, the result is -101. Because that code is
                    ' negative, the Finally block copies it and the instance-prefixed text into
                    ' Resp.
                    _ReturnCode = -101
                    _ReturnMsg = InstanceID & "Connection not established!"
                    Return False
                End If

                ' Timeouts are set on every call because the socket is shared between commands. A
                ' per-command value such as 5000 from GetDx2Resp replaces the 30000 default only
                ' until the next call sets its own values.
                If SndTimeOut > -1 Then
                    _TcpConn.SendTimeout = SndTimeOut
                Else
                    _TcpConn.SendTimeout = _SendTimeOut
                End If
                If RecTimeOut > -1 Then
                    _TcpConn.ReceiveTimeout = RecTimeOut
                Else
                    _TcpConn.ReceiveTimeout = _ReceiveTimeOut
                End If
                'Benutzter Server speichern
                _EndPointString = Request.GetEndPointOfTotReqStr()
                ' The endpoint and TLS mode stored here are what the next call compares against to
                ' decide whether the socket can be reused.
                _UsedSSL = SSLTrans

                '   Schrittzahl: Debugzwecke
                Pos = 8

                ' ToTransportData supplies the bytes that are written in chunks below.
                Dim RqstBuff As New System.IO.MemoryStream(Request.ToTransportData)

                '   Schrittzahl: Debugzwecke
                Pos = 9

                ' An empty serialized request yields a synthetic 600 response and False, without
                ' touching the stream.
                If RqstBuff.Length = 0 Then
                    If Resp Is Nothing Then Resp = New KsHttpResponse

                    Resp.StatusCode = 600
                    Resp.StatusMsg = "No data to send available (clientside)"

                    SendRequest = False

                    '   Mehr geht nicht, also: fertig!
                    Exit Try

                End If


                ' 1024-byte buffers are used both for sending here and for receiving below.
                Dim TmpBytes(1023) As Byte
                Dim lastReadLength As Integer = 0
                Dim totReadLength As Long = 0


                '   Schrittzahl: Debugzwecke
                Pos = 10


                '   Kein Stream - neuen anlegen
                If _NwStream Is Nothing Then
                    ' The network stream is created once per socket and kept in _NwStream.
                    ' TcpDisConn clears it, so a new socket gets a new stream.
                    _NwStream = _TcpConn.GetStream
                End If

                If Not SSLTrans Then

                    Do
                        '   Schrittzahl: Debugzwecke
                        Pos = 11

                        ' The loop stops after the first read that returns fewer bytes than the
                        ' buffer holds. 2500 bytes go out as 1024, 1024 and 452. Exactly 2048
                        ' bytes need a third read that returns 0, and its write sends nothing.
                        lastReadLength = RqstBuff.Read(TmpBytes, 0, TmpBytes.Length)
                        _NwStream.Write(TmpBytes, 0, lastReadLength)
                        totReadLength += lastReadLength

                        '   Schrittzahl: Debugzwecke
                        Pos = 12

                    Loop Until lastReadLength < TmpBytes.Length Or _StopWork


                    '   Schrittzahl: Debugzwecke
                    Pos = 13

                    RqstBuff.Close()
                    RqstBuff.Dispose()
                    _NwStream.Flush()

                    If _StopWork Then Return False


                Else

                    '   Schrittzahl: Debugzwecke
                    Pos = 14


                    ' The TLS stream and its handshake are set up once per socket.
                    ' ValidateSslServerCert decides on the server certificate, and the host name
                    ' from the URL is the target name. Later requests on the same socket reuse the
                    ' authenticated stream.
                    If _SslStream Is Nothing Then
                        _SslStream = New System.Net.Security.SslStream(_NwStream, False, AddressOf ValidateSslServerCert, Nothing)

                        '   Schrittzahl: Debugzwecke
                        Pos = 15
                        _SslStream.AuthenticateAsClient(Request.GetServerOfTotReqStr)
                    End If

                    Do
                        '   Schrittzahl: Debugzwecke
                        Pos = 16

                        lastReadLength = RqstBuff.Read(TmpBytes, 0, TmpBytes.Length)

                        '   Schrittzahl: Debugzwecke
                        Pos = 17

                        _SslStream.Write(TmpBytes, 0, lastReadLength)
                        totReadLength += lastReadLength

                    Loop Until lastReadLength < TmpBytes.Length Or _StopWork


                    '   Schrittzahl: Debugzwecke
                    Pos = 18
                    RqstBuff.Close()
                    RqstBuff.Dispose()
                    _SslStream.Flush()

                    If _StopWork Then Return False

                End If

                '   Schrittzahl: Debugzwecke
                Pos = 19

                'Empfangsstatus
                Dim TmpBuff(1023) As Byte
                Dim TmpReceivedCount As Integer = 0
                Dim TmpReceivedCountSum As Long = 0
                Dim TmpLoops As Long = 0

                ' The request buffer variable is reused to collect the raw reply bytes. The parsed
                ' response is built separately from the chunks passed to AddReceivedData.
                RqstBuff = New System.IO.MemoryStream


                '   Schrittzahl: Debugzwecke
                Pos = 20


                ' Reads until Resp.AddReceivedData reports a state outside the three in-progress
                ' states, or StopWork is set. A read returning 0 bytes means the server closed the
                ' socket and ends the loop, and an unfinished response gives -102. A read running
                ' past ReceiveTimeout throws from the stream and ends in a Catch block with a
                ' negative code, which drops the socket.
                Do

                    ' Reads must come from the TLS stream whenever the request chose TLS, because
                    ' the plain network stream below it then carries only encrypted bytes.
                    If Not SSLTrans Then

                        '   Schrittzahl: Debugzwecke
                        Pos = 21

                        TmpReceivedCount = _NwStream.Read(TmpBuff, 0, TmpBuff.Length)

                    Else

                        '   Schrittzahl: Debugzwecke
                        Pos = 22

                        TmpReceivedCount = _SslStream.Read(TmpBuff, 0, TmpBuff.Length)

                    End If

                    If TmpReceivedCount > 0 Then

                        '   Schrittzahl: Debugzwecke
                        Pos = 23

                        RqstBuff.Write(TmpBuff, 0, TmpReceivedCount)

                        TmpReceivedCountSum += TmpReceivedCount
                        If TmpLoops <= 0 Then TmpLoops -= TmpReceivedCount

                        '   Schrittzahl: Debugzwecke
                        Pos = 24

                        ' Each chunk is passed as base64 of exactly the bytes read, so the parser
                        ' receives raw bytes whatever their encoding. The state it returns decides
                        ' whether the loop continues.
                        _currentState = Resp.AddReceivedData(Convert.ToBase64String(TmpBuff, 0, TmpReceivedCount))

                    Else
                        '   Schrittzahl: Debugzwecke
                        Pos = 25

                        Exit Do

                    End If

                    '   Check auf Unterbrechung und weiter
                Loop Until (_currentState <> KsMsgReceiveState.MSGNEEDS_PROCESSING And _
                            _currentState <> KsMsgReceiveState.MSGNOT_HANDLED And _
                            _currentState <> KsMsgReceiveState.MSGPROCESSED_REGARDED) Or _
                            _StopWork

                '   Schrittzahl: Debugzwecke
                Pos = 26

                ' A stop noticed after the reply loop returns False even when a complete response
                ' has arrived.
                If _StopWork Then Return False

                '   Schrittzahl: Debugzwecke
                Pos = 27

                ' Only MSGCOMPLETE_ACCEPTED counts as success. A loop ended by a 0-byte read
                ' leaves whatever state the parser last reported, so a reply cut off mid-stream
                ' gives -102 with that state's name in the message.
                If _currentState = KsMsgReceiveState.MSGCOMPLETE_ACCEPTED Then
                    SendRequest = True
                Else
                    SendRequest = False
                    _ReturnCode = -102
                    _ReturnMsg = InstanceID & "Response maybe corrupt. Resultstate: """ & _currentState.ToString & """"
                End If

                '   Schrittzahl: Debugzwecke
                Pos = 28

                '   Socket trennen?
                If Not (Request.KeepAlive Or Resp.KeepAlive) Or _ConnectionHoldTime = 0 Then
                    ' The socket is closed only when neither the request nor the response asked
                    ' for keep-alive, or always when ConnectionHoldTime is 0. The True argument is
                    ' passed on to Socket.Disconnect.
                    Me.TcpDisConn(True)
                End If

            Catch ex As SocketException

                ' A SocketException's ErrorCode is the native socket error, normally positive.
                ' Such a code stays above 0, so the Finally block neither drops the socket nor
                ' overwrites Resp's status; only 0 is mapped to -1.
                _ReturnCode = ex.ErrorCode
                'Wenn der ReturnCode auf 0 steht, setzen auf -1
                If _ReturnCode = 0 Then _ReturnCode = -1
                _ReturnMsg = InstanceID & "[" & ex.GetType().Name & "](" & Pos.ToString & ") -> " & ex.Message

                ' Resp is normally set before any socket work, so this only fills in a response
                ' when the exception came before Resp was created.
                If Resp Is Nothing Then

                    Resp = New KsHttpResponse()
                    Resp.StatusCode = _ReturnCode
                    Resp.StatusMsg = _ReturnMsg
                End If
                SendRequest = False

            Catch ex As System.Net.ProtocolViolationException
                ' The codes -2, -3, -5 and -6 mark ProtocolViolationException,
                ' NotSupportedException, InvalidOperationException and any other exception. All
                ' four are negative, so each drops the socket in the Finally block.
                _ReturnCode = -2
                _ReturnMsg = InstanceID & "[" & ex.GetType().Name & "](" & Pos.ToString & ") -> Parameters don't match to protocol -> " & ex.Message
                SendRequest = False

            Catch ex As NotSupportedException
                _ReturnCode = -3
                _ReturnMsg = InstanceID & "[" & ex.GetType().Name & "](" & Pos.ToString & ") -> Cache not allowed at datasending-requests -> " & ex.Message
                SendRequest = False

            Catch ex As WebException
                SendRequest = False
                _ReturnMsg = InstanceID & "[" & ex.GetType().Name & "](" & Pos.ToString & ") -> "
                ' WebException statuses map to the fixed codes -10 to -26. ProtocolError instead
                ' takes the HTTP status from the attached HttpWebResponse and sets the result to
                ' True.
                Select Case CType(ex.Status, Integer)

                    Case WebExceptionStatus.CacheEntryNotFound
                        '< Data required fromcache was not available.>
                        _ReturnCode = -10
                        _ReturnMsg &= "Cache entry not found. " & "Message: " & ex.Message

                    Case WebExceptionStatus.ConnectFailure
                        '< Connection failed at the transport layer (such as TCP), and the request could not be routed to a remote host. >
                        _ReturnCode = -11
                        _ReturnMsg &= "Can't connect to remote endpoint at transportlayer. " & "Message: " & ex.Message

                    Case WebExceptionStatus.ConnectionClosed
                        '< The connection was closed prematurely. at transportlayer. >
                        _ReturnCode = -12
                        _ReturnMsg &= "Connection closed unexpected. " & "Message: " & ex.Message

                    Case WebExceptionStatus.KeepAliveFailure
                        '< The connection to a Keep - alive request was closed.>
                        _ReturnCode = -13
                        _ReturnMsg &= "Connection closed even ""keep alive"" was sent. " & "Message: " & ex.Message

                    Case WebExceptionStatus.MessageLengthLimitExceeded
                        '< The message length limit was exceeded.For example, an excessively long URL may cause this error, as may a response header exceeding 64K.>
                        _ReturnCode = -14
                        _ReturnMsg &= "Request exceeded maximum size. " & "Message: " & ex.Message

                    Case WebExceptionStatus.NameResolutionFailure
                        '< A name resolver service could not resolve the host name.>
                        _ReturnCode = -15
                        _ReturnMsg &= "Can't resolve remotename. " & "Message: " & ex.Message

                    Case WebExceptionStatus.Pending
                        '< An internal asynchronous request is pending.>
                        _ReturnCode = -16
                        _ReturnMsg &= "An internal asynchronus process is pending. " & "Message: " & ex.Message

                    Case WebExceptionStatus.ProtocolError
                        '< The response received from the server was complete but indicated a protocol-level error.
                        '  For example, an HTTP protocol error such as 401 Access Denied would use this status. 
                        '  When Status has a value of ProtocolError, the Response property returns the HttpWebResponse
                        '  received from the Internet resource.>
                        Try
                            ' If the cast or the read fails, the inner Catch leaves _ReturnCode at
                            ' 0 and the result False, and the check after this Select turns 0 into
                            ' -4.
                            Dim twresp As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                            _ReturnCode = CType(twresp.StatusCode, Integer)
                            _ReturnMsg &= twresp.StatusDescription
                            twresp = Nothing

                            If Resp Is Nothing Then
                                Resp = New KsHttpResponse()
                                Resp.StatusCode = _ReturnCode
                                Resp.StatusMsg = _ReturnMsg
                            End If
                            SendRequest = True

                        Catch ex4 As Exception

                        End Try

                    Case WebExceptionStatus.ProxyNameResolutionFailure
                        '< A name resolver service could not resolve the proxy host name.>
                        _ReturnCode = -17
                        _ReturnMsg &= "Can't resolve proxyhostname. " & "Message: " & ex.Message

                    Case WebExceptionStatus.ReceiveFailure
                        '< A complete response was not received from the remote server.>
                        _ReturnCode = -18
                        _ReturnMsg &= "Serveranswer isn't complete. " & "Message: " & ex.Message

                    Case WebExceptionStatus.RequestCanceled
                        '< Trequest was canceled, the WebRequest.Abort method was called, or an unclassifiable error occurred.
                        '  This is the default value for Status .>
                        _ReturnCode = -19
                        _ReturnMsg &= "Request canceled, probably by ""request.abort"". " & "Message: " & ex.Message

                    Case WebExceptionStatus.RequestProhibitedByCachePolicy
                        '< The request was not permitted by the cache policy.
                        '  In general, this occurs when a request is not cacheable and the effective
                        '  policy prohibits sending the request to the server. You might receive this status
                        '  if a request method implies the presence of request data, such as POST or PUT, and
                        '  the effective policy is set to CacheOnly .>
                        _ReturnCode = -20
                        _ReturnMsg &= "Request prohibited by cachepolicy. " & "Message: " & ex.Message

                    Case WebExceptionStatus.RequestProhibitedByProxy
                        '< This request was not permitted by the proxy.>
                        _ReturnCode = -21
                        _ReturnMsg &= "Request prohibited by proxy. " & "Message: " & ex.Message

                    Case WebExceptionStatus.SecureChannelFailure
                        '< An error occurred while establishing a connection using SSL.>
                        _ReturnCode = -22
                        _ReturnMsg &= "Can't connect via SSL. " & "Message: " & ex.Message

                    Case WebExceptionStatus.SendFailure
                        '< A complete request could not be sent to the remote server.>
                        _ReturnCode = -23
                        _ReturnMsg &= "Can't send the request completly. " & "Message: " & ex.Message

                    ' Success has no statements of its own; Visual Basic cases do not fall
                    ' through, so Success keeps code 0, which becomes -4 below.
                    Case WebExceptionStatus.Success
                    Case WebExceptionStatus.Timeout
                        '< No response was received during the time-out period for a request.>
                        _ReturnCode = -24
                        _ReturnMsg &= "Timeout occures. " & "Message: " & ex.Message

                    Case WebExceptionStatus.TrustFailure
                        '< A server certificate could not be validated.>
                        _ReturnCode = -25
                        _ReturnMsg &= "Can't check server-certificate. " & "Message: " & ex.Message

                    Case WebExceptionStatus.UnknownError
                        _ReturnCode = -26
                        _ReturnMsg &= "Not specified error. " & "Message: " & ex.Message

                End Select
                ' Any status that set no code, such as Success or an unlisted value, ends as -4,
                ' so the Finally block treats it as a client-side failure.
                If _ReturnCode = 0 Then _ReturnCode = -4
                Exit Try

            Catch ex As InvalidOperationException
                _ReturnCode = -5
                _ReturnMsg = InstanceID & "[" & ex.GetType().Name & "](" & Pos.ToString & ") -> Invalid operation -> " & ex.Message
                SendRequest = False


            Catch ex As Exception
                _ReturnCode = -6
                _ReturnMsg = InstanceID & "[" & ex.GetType().Name & "](" & Pos.ToString & ") -> General exception -> " & ex.Message
                SendRequest = False


            Finally
                ' This runs on every exit path, including the early Returns. A negative code drops
                ' the socket and overwrites Resp's status with the client-side code and text,
                ' which SetHttpRespMsg later presents as a carrier message.
                If Resp Is Nothing Then Resp = New KsHttpResponse()
                If _ReturnCode < 0 Then
                    TcpDisConn(False)
                    Resp.StatusCode = _ReturnCode
                    Resp.StatusMsg = _ReturnMsg
                End If

                _Stopped = True

            End Try

        End Function


        ''' <summary>
        ''' Tears down the TLS stream, the network stream and the socket, in that order. Within each
        ''' object, nested Try/Finally blocks make sure that Close, Dispose and the field reset
        ''' still run when an earlier step throws. At the end it marks the protocol session as
        ''' closed, so every caller that drops the socket also forces a new ConnectToDex2 on the
        ''' next proxy pass.
        ''' </summary>
        Public Sub TcpDisConn(ByVal Reuse As Boolean)
            If _SslStream IsNot Nothing Then
                Try
                    _SslStream.Flush()
                Finally
                    Try
                        _SslStream.Close()
                    Finally
                        Try
                            _SslStream.Dispose()
                        Finally
                            _SslStream = Nothing
                        End Try
                    End Try
                End Try
            End If

            If _NwStream IsNot Nothing Then
                Try
                    _NwStream.Flush()
                Finally
                    Try
                        _NwStream.Close()
                    Finally
                        Try
                            _NwStream.Dispose()
                        Finally
                            _NwStream = Nothing
                        End Try
                    End Try
                End Try
            End If

            If _TcpConn IsNot Nothing Then
                Try
                    Try
                        '** Close Socket
                        Dim StartStopTime As DateTime = Now
                        Dim TimeDif As TimeSpan
                        ' Waits the full LingerTime in 10 ms sleeps before Shutdown; even at 0 one
                        ' 10 ms sleep runs. With the default of 1000 this blocks the calling
                        ' thread for about a second on every disconnect.
                        Do
                            System.Threading.Thread.Sleep(10)
                            TimeDif = Now.Subtract(StartStopTime)
                        Loop While Not TimeDif.TotalMilliseconds > _LingerTime

                        _TcpConn.Client.Shutdown(Sockets.SocketShutdown.Both)
                    Finally
                        Try
                            ' Close takes whole seconds: a LingerTime of 1000 gives 1, 1500 gives
                            ' 2 and 0 gives 0.
                            _TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
                        Finally
                            Try
                                _TcpConn.Client.Disconnect(Reuse)
                            Finally
                                Try
                                    _TcpConn.Close()
                                Finally
                                    ' Failures in the socket sequence are swallowed by the outer
                                    ' Catch. The field is cleared in both places, so the next
                                    ' SendRequest finds Nothing and opens a new socket.
                                    _TcpConn = Nothing
                                End Try
                            End Try
                        End Try
                    End Try
                Catch ex As Exception
                End Try
                _TcpConn = Nothing

            End If

            '   Jetzt ganz sicher nicht mehr verbunden
            _DexConnected = False

        End Sub

        ''' <summary>
        ''' Opens a synchronous TCP connection with Nagle's algorithm disabled and the default send
        ''' and receive timeouts. It records the connect time, which SendRequest compares with
        ''' ConnectionHoldTime, and the local endpoint text. The stored endpoint fields are blanked
        ''' first, so after a failed attempt RemoteEndPoint reports an empty last endpoint. On a
        ''' failed connect it shuts down and closes the partly built client and sets the result to
        ''' Nothing.
        ''' </summary>
        Private Function TcpConn(ByVal HostName As String, ByVal Port As Integer) As System.Net.Sockets.TcpClient
            TcpConn = Nothing

            _EndPointString = String.Empty
            _EndPointPort = 0
            _LocalEndPoint = String.Empty
            Try
                TcpConn = New System.Net.Sockets.TcpClient()
                With TcpConn
                    .NoDelay = True
                    .ReceiveTimeout = _ReceiveTimeOut
                    .SendTimeout = _SendTimeOut

                    '   Hier dann doch .net-framework 2.0, um detailliert die Endpuonkte ablesen zu können
                    .Connect(HostName, Port)
                    _ConnStartTime = Now
                    _LocalEndPoint = .Client.LocalEndPoint.ToString
                End With
                Exit Try

            Catch ex As Exception
                If TcpConn IsNot Nothing Then
                    Try
                        TcpConn.Client.Shutdown(Sockets.SocketShutdown.Both)
                    Finally
                        Try
                            TcpConn.Client.Close()
                        Finally
                            Try
                                TcpConn.Close()
                            Finally
                                TcpConn = Nothing
                            End Try
                        End Try
                    End Try
                End If
                Exit Try
            End Try
        End Function


        ''' <summary>
        ''' Accepts the server certificate only when SslPolicyErrors is None. The three checks below
        ''' cover every flag defined for SslPolicyErrors, so any other value sets the result to
        ''' False. An exception during the check also rejects the certificate.
        ''' </summary>
        Private Function ValidateSslServerCert(ByVal Sender As Object, _
                                               ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, _
                                               ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, _
                                               ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
            Try
                Dim errmsg As String
                If SslPolErr = Net.Security.SslPolicyErrors.None Then

                    ValidateSslServerCert = True

                    'No Error occurs - exit
                    Return True
                Else

                    errmsg = String.Empty
                    ValidateSslServerCert = True

                    '   The certificate chain could not be validated.
                    If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) = Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
                        errmsg &= "RemoteCertChainError" & vbCrLf
                        ValidateSslServerCert = False
                    End If

                    '   The certificate name does not match the requested host.
                    If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) = Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
                        errmsg &= "RemoteCertNameMismatch" & vbCrLf
                        ValidateSslServerCert = False
                    End If

                    '   No certificate was available.
                    If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) = Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then
                        errmsg &= "RemoteCertNotAvailable" & vbCrLf
                        ValidateSslServerCert = False
                    End If

                End If

            Catch ex As Exception

                Return False
            End Try
        End Function


#Region "Local   -   Methods -  Dx-Messages . . . "

        ''' <summary>
        ''' Resets both the user message and the accepted protocol status. Each protocol call runs
        ''' it first, and error paths run it again before writing a specific message, so earlier
        ''' text never mixes into the new one.
        ''' </summary>
        Private Sub ClearMsg()

            _HasMessage = False
            _MsgCode = 0
            _MsgText = String.Empty
            _MsgTitle = String.Empty
            _DxOkCode = 0
            _DxOkMsg = String.Empty

        End Sub


        ''' <summary>
        ''' Builds a code-99 message from the exception type, the given source label (or a fixed
        ''' placeholder when the label is empty) and the exception text. A null exception leaves all
        ''' message fields untouched.
        ''' </summary>
        Private Sub SetErrMsg(ByVal ex As Exception, ByVal Source As String)

            If ex IsNot Nothing Then

                _HasMessage = True
                _MsgCode = 99

                If String.IsNullOrEmpty(Source) Then
                    Source = "nicht angegeben"
                End If

                _MsgText = "Fehlertyp: [" & ex.GetType.Name & "]" & vbCrLf & _
                           "Fehlerquelle: " & Source & vbCrLf & vbCrLf & _
                           "Meldung:" & vbCrLf & _
                           "------------------------------------" & vbCrLf & _
                           ex.Message

                _MsgTitle = "Übertragungsfehler!"

            End If

        End Sub


        ''' <summary>
        ''' Maps the HTTP-level status from SendRequest to a message. A negative status, or one
        ''' above 699, is a connection failure with code 100. 2xx clears all messages. 600 and 601
        ''' are client-side faults with code 40, and the listed HTTP errors get code 50. The second
        ''' Select appends the raw code and text under a heading chosen by range. For example, -101
        ''' from a failed connect gives code 100 followed by a carrier block with -101 and the
        ''' instance-prefixed connect text.
        ''' </summary>
        Private Sub SetHttpRespMsg(ByVal Rsp As KsHttpResponse)

            Try
                Select Case Rsp.StatusCode
                    ' The ranges are tested in order, so 600 and 601 reach their own cases, while
                    ' 602..699 and unlisted HTTP statuses fall to the generic case.
                    Case Is < 0, Is > 699
                        _HasMessage = True
                        _MsgCode = 100
                        _MsgText = "Es sind schwerwiegende Verbindungsprobleme aufgetreten. Die Verbindung muß getrennt und neu aufgebaut werden!"
                        _MsgTitle = "Verbindungsprobleme zum Server [TCP/HTTP]"

                    ' 2xx clears the fields, so _HasMessage is False and the appending block below
                    ' is skipped.
                    Case 200 To 299
                        Me.ClearMsg()

                    Case 400
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Die Daten des konnten nicht aufbereitet werden oder das Datenziel und der übergebene Datentyp passen nicht zusammen."
                        _MsgTitle = "Server meldet Problem [HTTP / DEX-ZWO]"

                    Case 403
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Die angegeben Methode ist in diesem Zusammenhang nicht zulässig!"
                        _MsgTitle = "Server meldet Problem [HTTP]"

                    Case 401
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Die Abfrage ist erst nach erfolgreichem Verbindungsaufbau inkl. Handshake zulässig!"
                        _MsgTitle = "Server meldet Problem [HTTP / DEX-ZWO]"

                    Case 404
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Das Datenziel ist nicht verfügbar"
                        _MsgTitle = "Server meldet Problem [HTTP / DEX-ZWO]"

                    Case 415
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Der anbgegebene Datentyp (Transport) ist auf HTTP-Ebene nicht zulässig."
                        _MsgTitle = "Server meldet Problem [HTTP / DEX-ZWO]"

                    Case 500
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Der Server meldet ein schwerwiegendes Verarbeitungsproblem"
                        _MsgTitle = "Server meldet Fehler [HTTP / DEX-ZWO]"

                    Case 501
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Die abgefragte DEX-ZWO-Funktionalität wird von diesem Server nicht unterstützt"
                        _MsgTitle = "Server meldet Fehler [HTTP / DEX-ZWO]"

                    Case 600
                        _HasMessage = True
                        _MsgCode = 40
                        _MsgText = "Die übergebene Abfrage enthält keine Daten zum Senden. Vorgang ist nicht möglich."
                        _MsgTitle = "Client Übertragungsfehler [HTTP]"

                    Case 601
                        _HasMessage = True
                        _MsgCode = 40
                        _MsgText = "Die übergebene Abfrage enthält eine ungültige Methode. Der Vorgang ist nicht möglich."
                        _MsgTitle = "Client Übertragungsfehler [HTTP]"

                    Case Else
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Der Server hat das folgende Problem festgestellt: "
                        _MsgTitle = "Servermeldung [HTTP / DEX-ZWO]"

                End Select

                If _HasMessage Then
                    Select Case Rsp.StatusCode
                        Case Is < 0, Is > 699

                            _MsgText &= vbCrLf & vbCrLf & "Carrier-Meldung:" & vbCrLf & _
                                                "--------------------------------" & vbCrLf & _
                                                "Meldungskode: " & Rsp.StatusCode.ToString & vbCrLf & _
                                                "Meldungstext: " & Rsp.StatusMsg

                        ' 600..699 is the range of the synthetic client-side codes from
                        ' SendRequest, such as 600 for an empty request and 601 for a missing
                        ' method.
                        Case 600 To 699

                            _MsgText &= vbCrLf & vbCrLf & "Sender-Client-Meldung:" & vbCrLf & _
                                                "--------------------------------" & vbCrLf & _
                                                "Meldungskode: " & Rsp.StatusCode.ToString & vbCrLf & _
                                                "Meldungstext: " & Rsp.StatusMsg

                        Case Else

                            _MsgText &= vbCrLf & vbCrLf & "Servermeldung:" & vbCrLf & _
                                                "--------------------------------" & vbCrLf & _
                                                "Meldungskode: " & Rsp.StatusCode.ToString & vbCrLf & _
                                                "Meldungstext: " & Rsp.StatusMsg

                    End Select
                End If
            Catch ex As Exception

                Me.SetErrMsg(ex, "Meldunsauswertung [1] der Serverantwort")

            End Try

        End Sub


        ''' <summary>
        ''' Turns a protocol response into a message. For a 2xx status, an ErrorInfo payload
        ''' replaces the status number, text and source, so the Select below acts on the embedded
        ''' error number. For any other status, the ErrorInfo is kept apart and appended as a second
        ''' block. Example: status 210 carrying ErrorInfo number 1500 selects the 1000..2999 case
        ''' with code 60, while status 412 with the same payload gives the decryption text followed
        ''' by a block with 1500.
        ''' </summary>
        Private Sub SetDexRspMsg(ByVal DxRsp As KsDx2Response)

            Dim ErrNummContent As Integer
            Dim ErrSourceContent As String
            Dim ErrTextContent As String

            Dim ErrNumm As Integer
            Dim ErrSource As String
            Dim ErrText As String

            Try
                ClearMsg()

                ErrTextContent = DxRsp.StatusMsg
                ErrSourceContent = String.Empty
                ErrNummContent = DxRsp.Status

                ErrNumm = 0
                ErrText = String.Empty
                ErrSource = String.Empty

                ' Example for the 2xx branch: status 211 without ErrorInfo keeps 211 and the
                ' status text as the reported number and message.
                If ErrNummContent > 199 And ErrNummContent < 300 Then
                    If DxRsp.ContentDataType = "ErrorInfo" Then

                        With New KsDx2ErrorInfo(DxRsp.ContentData)
                            ErrTextContent = .ErrMsg
                            ErrNummContent = .ErrNr
                            ErrSourceContent = .ErrSource
                        End With

                    End If
                Else

                    'Verarbeitungsdaten extrahieren
                    If DxRsp.ContentDataType = "ErrorInfo" Then

                        With New KsDx2ErrorInfo(DxRsp.ContentData)
                            ErrNumm = .ErrNr
                            ErrSource = .ErrSource
                            ErrText = .ErrMsg
                        End With

                    End If

                End If

                Select Case ErrNummContent
                    Case 200 To 299

                        ' Without ErrorInfo the number here is the status itself, which is never 0
                        ' in this range, so every 2xx reply records a code-50 message. The
                        ' protocol calls judge success by the status, not by MsgAvailable.
                        If Not String.IsNullOrEmpty(ErrTextContent) Or ErrNummContent <> 0 Then
                            _HasMessage = True
                            _MsgCode = 50
                            If Not String.IsNullOrEmpty(ErrSourceContent) Then

                                _MsgText = "Die Datenverarbeitungsschichten haben ein Problem gemeldet:" & vbCrLf & vbCrLf & _
                                           "Fehlernummer: " & ErrNummContent.ToString & vbCrLf & _
                                           "Fehlerquelle: " & ErrSourceContent.ToString & vbCrLf & vbCrLf & _
                                           "Fehlermeldung: " & vbCrLf & "--------------------" & vbCrLf & _
                                           ErrTextContent

                            Else
                                _MsgText = "Die Datenverarbeitungsschichten haben ein Problem gemeldet:" & vbCrLf & vbCrLf & _
                                           "Fehlernummer: " & ErrNummContent.ToString & vbCrLf & vbCrLf & _
                                           "Fehlermeldung: " & vbCrLf & "--------------------" & vbCrLf & _
                                           ErrTextContent
                            End If
                            _MsgTitle = "Server meldet Problem [ANWENDUNG]"
                        End If

                    Case 400
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die übergebene Verarbeitungsnummer ist im System nicht bekannt oder sie ist nicht mehr vorhanden"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 401
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die abgefragte Aufgabe wurde mit einem Serverfehler abgeschlossen!"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 402
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die Verarbeitung der abgefragten Aufgabe hat das zur Verfügung stehende Zeitlimit überschritten"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 403
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Fehler bei der Verwaltung der Einzelaufgaben"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 404
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Nach der vollständigen Übertragung der Daten einer Abfrage oder wenn die Abfrage abgeschlossen wurde können keine weiteren Daten für diese Abfrage übermittelt werden."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 405
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die abgefragte Aufgabe wurde durch den Benutzer zum Abbruch markiert. Zugriffe auf diese Aufgabe sind nicht mehr möglich."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 406
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die abgefragte Aufgabe wurde durch den Benutzer abgebrochen. Zugriffe auf diese Aufgabe sind nicht mehr möglich."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 410
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Fehler im Datenformat."
                        _MsgTitle = "Server meldet einen Fehler [DEX-ZWO]"

                    Case 411
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Es wird ein anderes Datenformat als das übergebene erwartet."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 412
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Verschlüsselt übergebene Daten konnten nicht entschlüsselt werden. Entweder fehlt das richtige Passwort oder das Passwort ist nicht korrekt."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 413
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die zur Abfrage notwendige Verarbeitungsnummer wurde nicht mit der Abfrage übermittelt"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 414
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die zur Abfrage notwendige Benutzerkennung wurde nicht mit der Abfrage übermittelt"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 415
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die zur Abfrage notwendige Benutzerkennung ist dem Server nicht bekannt. Die Abfrage kann nicht ausgeführt werden."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 416
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Der Zugriff für diesen Benutzer wurde gesperrt. Bitte wenden Sie sich an Ihren Administrator."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 417
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Der Gültigkeitszeitraum für diesen Benutzer ist abgelaufen. Bitte wenden Sie sich an Ihren Administrator."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 418
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Abfragen unterschiedlicher Benutzer auf der selben Verbindung sind nicht statthaft. Die Abfrage wird nicht ausgeführt."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 419
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die Überprüfung des Benutzers schlug fehl. Prüfen Sie Ihre Passworteingabe."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 420
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die Verbindung wurde noch nicht vollständig aufgebaut oder befindet sich derzeit im Abbau." & vbCrLf & _
                                   "Die Abfrage ist nicht (mehr) zulässig"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 500
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Der Server meldet ein schwerwiegendes Verarbeitungsproblem"
                        _MsgTitle = "Server meldet Fehler [DEX-ZWO]"

                    Case 501
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Der Server meldet, daß er derzeit ausgelastet ist und erstmal keine weiteren Anfragen annehmen kann"
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 502
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die Daten der Serverantwort konnten nicht in den zum Senden benötigten Datenstrom überführt werden."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 503
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Die Aufgabenverwaltung ist auf diesem Server nicht verfügbar oder nicht implementiert."
                        _MsgTitle = "Server meldet Problem [DEX-ZWO]"

                    Case 1000 To 2999
                        _HasMessage = True
                        _MsgCode = 60
                        _MsgText = "Beim Ausführen der Abfragen traten ausführungsspezifische Probleme auf. Weiteres in der Servermeldung."
                        _MsgTitle = "Server meldet Problem [ANWENDUNG]"

                    ' Unlisted numbers, including 0 and 300..399, fall to a generic code-50
                    ' message that is followed by the raw details.
                    Case Else
                        _HasMessage = True
                        _MsgCode = 50
                        _MsgText = "Der Server hat das folgende Problem festgestellt: "
                        _MsgTitle = "Servermeldung [DEX-ZWO]"

                End Select

                If _HasMessage Then

                    ' A source line is added only when an ErrorInfo with a source replaced the 2xx
                    ' values.
                    If String.IsNullOrEmpty(ErrSourceContent) Then

                        _MsgText &= vbCrLf & vbCrLf & "Servermeldung:" & vbCrLf & _
                                            "--------------------------------" & vbCrLf & _
                                            "Meldungskode: " & ErrNummContent.ToString & vbCrLf & _
                                            "Meldungstext: " & ErrTextContent


                    Else
                        _MsgText &= vbCrLf & vbCrLf & "Servermeldung:" & vbCrLf & _
                                            "--------------------------------" & vbCrLf & _
                                            "Meldungskode: " & ErrNummContent.ToString & vbCrLf & _
                                            "Meldungsquelle: " & ErrSourceContent & vbCrLf & vbCrLf & _
                                            "Meldungstext: " & ErrTextContent


                    End If

                    ' ErrText and ErrNumm are filled only outside the 2xx range, so this block
                    ' appears only for error statuses that carry an ErrorInfo.
                    If Not String.IsNullOrEmpty(ErrText) Or ErrNumm <> 0 Then
                        If Not String.IsNullOrEmpty(ErrSource) Then

                            _MsgText &= vbCrLf & vbCrLf & vbCrLf & _
                                            "Meldung der Datenverarbeitungsschichten:" & vbCrLf & vbCrLf & _
                                            "Fehlernummer: " & ErrNumm.ToString & vbCrLf & _
                                            "Fehlerquelle: " & ErrSource.ToString & vbCrLf & vbCrLf & _
                                            "Fehlermeldung: " & vbCrLf & "--------------------" & vbCrLf & _
                                            ErrText

                        Else
                            _MsgText &= vbCrLf & vbCrLf & vbCrLf & _
                                        "Meldung der Datenverarbeitungsschichten:" & vbCrLf & vbCrLf & _
                                        "Fehlernummer: " & ErrNumm.ToString & vbCrLf & vbCrLf & _
                                        "Fehlermeldung: " & vbCrLf & "--------------------" & vbCrLf & _
                                        ErrText
                        End If
                        _MsgTitle = "Server meldet Problem [ANWENDUNG]"
                    End If


                End If

            Catch ex As Exception
                Me.SetErrMsg(ex, "Meldunsauswertung [2] der Serverantwort")
            End Try


        End Sub

#End Region


#Region "Local   -   Methods -  Dx-Transporter . . . "

        ''' <summary>
        ''' Each overload stamps the remote endpoint and the sender name onto one protocol object
        ''' type, but only while a socket exists; with no socket the object goes out without them.
        ''' The TaskAbort and TaskStates overloads also set the user ID under the same condition. A
        ''' failure records a code-99 message and returns False, a result the callers do not check.
        ''' </summary>
        Private Function SetBaseDexData(ByRef DxObj As KsDx2ConnOpen) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2ConnOpen = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        ' Reading the endpoint of a socket that is no longer usable can throw. The
                        ' Catch then records a message and returns False, and the request is still
                        ' sent.
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr
                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2ConnClose) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2ConnClose = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr
                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2DataPoll) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2DataPoll = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr
                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2IsAlive) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2IsAlive = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr

                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2Request) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2Request = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr
                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2TaskAbort) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2TaskAbort = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr
                        ' This assignment sits inside the socket check, so it is skipped when no
                        ' socket exists yet.
                        DxObj.UserID = _UserID
                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2TaskStates) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2TaskStates = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr
                        DxObj.UserID = _UserID
                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

        Private Function SetBaseDexData(ByRef DxObj As KsDx2UserCheck) As Boolean
            Try
                Dim tmpDx2Obj As KsDx2UserCheck = DxObj
                With tmpDx2Obj
                    If _TcpConn IsNot Nothing Then
                        .RemoteEndpoint = _TcpConn.Client.RemoteEndPoint.ToString
                        .SenderSoftware = GblValues.DX2HProxySvr

                    End If
                End With
                Return True
            Catch ex As Exception
                Me.SetErrMsg(ex, "Setzen von Basisdaten (DEX-ZWO)")
                Return False
            End Try
        End Function

#End Region


#Region "Local   -   Methods -  Special Dx-Messages <-> Http-Messages . . . "

        ''' <summary>
        ''' Serializes the protocol object into the request body and picks the HTTP method and URL
        ''' path from its exact runtime type: ConnClose, IsAlive and TaskStates use POST, the other
        ''' five use PUT. The path suffixes must stay identical to the EndsWith checks in
        ''' GetDx2Resp, including the spelling TastStates, or the command loses its own timeout. A
        ''' type outside the list gets no method or URL from here.
        ''' </summary>
        Private Function GetHttpReq(ByVal DxObj As KsDx2DataTransmissionBase, ByRef Rqst As KsHttpRequest) As Boolean

            Dim Command As String
            Dim DxObjTyp As Type
            Try

                GetHttpReq = True

                Rqst = New KsHttpRequest
                With Rqst
                    Command = String.Empty


                    If DxObj.ToSendData(.ContentUTF8) Then
                        .ContentType = "xApplication/DEX2"

                        DxObjTyp = DxObj.GetType()

                        ' Is GetType(...) compares exact types, so a subclass of any of these
                        ' types matches no branch.
                        Select Case DxObjTyp Is GetType(KsDx2ConnClose)

                            '   Verbindung schließen
                            Case True
                                .Method = KsHttpMethods.POST
                                .TotalRequestURL = _Server & "/DEX2/ConnClose"

                            Case Else
                                Select Case DxObjTyp Is GetType(KsDx2ConnOpen)

                                    Case True
                                        .Method = KsHttpMethods.PUT
                                        .TotalRequestURL = _Server & "/DEX2/ConnOpen"

                                    Case Else
                                        Select Case DxObjTyp Is GetType(KsDx2DataPoll)

                                            Case True
                                                .Method = KsHttpMethods.PUT
                                                .TotalRequestURL = _Server & "/DEX2/POLL"

                                            Case Else
                                                Select Case DxObjTyp Is GetType(KsDx2IsAlive)
                                                    '   Zu verwendende Methode
                                                    Case True
                                                        .Method = KsHttpMethods.POST
                                                        .TotalRequestURL = _Server & "/DEX2/IsAlive"

                                                    Case Else
                                                        Select Case DxObjTyp Is GetType(KsDx2Request)

                                                            '   Datenabfrage
                                                            Case True
                                                                .Method = KsHttpMethods.PUT
                                                                .TotalRequestURL = _Server & "/DEX2/Request"
                                                            Case Else
                                                                Select Case DxObjTyp Is GetType(KsDx2TaskAbort)

                                                                    '   Abbruch einer Aufgabe
                                                                    Case True
                                                                        .Method = KsHttpMethods.PUT
                                                                        .TotalRequestURL = _Server & "/DEX2/TaskAbort"

                                                                    Case Else
                                                                        Select Case DxObjTyp Is GetType(KsDx2TaskStates)

                                                                            '   Aufgabenstatus
                                                                            Case True
                                                                                .Method = KsHttpMethods.POST
                                                                                .TotalRequestURL = _Server & "/DEX2/TastStates"
                                                                            Case Else
                                                                                '   Zu verwendende Methode
                                                                                Select Case DxObjTyp Is GetType(KsDx2UserCheck)

                                                                                    '   Benutzerprüfung
                                                                                    Case True
                                                                                        .Method = KsHttpMethods.PUT
                                                                                        .TotalRequestURL = _Server & "/DEX2/ChkUsr"
                                                                                End Select
                                                                        End Select
                                                                End Select
                                                        End Select
                                                End Select
                                        End Select
                                End Select
                        End Select

                    Else

                        '   Fehler melden
                        _HasMessage = True
                        _MsgCode = 90
                        _MsgText = "Abfragedaten können nicht aufbereitet werden"
                        _MsgTitle = "Erstellen der HTTP-Abfrage"

                        '   Verarbeitung abschließen
                        Return False

                    End If

                End With

            Catch ex As Exception
                Me.SetErrMsg(ex, "Erstellen HTTP-Abfrage")
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Sends the request with the timeout of the command named by its URL suffix, using the
        ''' same value for send and receive, then parses the HTTP body into a protocol response.
        ''' True means a complete, readable protocol response whatever its status; callers check the
        ''' status themselves. An HTTP status outside 2xx, or a failed exchange, returns False with
        ''' a message from SetHttpRespMsg. An unexpected exception returns False and keeps whatever
        ''' message fields were already set.
        ''' </summary>
        Private Function GetDx2Resp(ByVal Rqst As KsHttpRequest, ByRef DxRsp As KsDx2Response) As Boolean

            Dim RecTimeOut As Integer
            Dim HttpResp As KsHttpResponse
            Dim STimeOut As Integer
            Try

                HttpResp = New KsHttpResponse
                STimeOut = -1
                RecTimeOut = -1

                Select Case True

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/ConnClose")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.Connclose)
                        RecTimeOut = Me(KxDx2ClientCmds.Connclose)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/IsAlive")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.IsAlive)
                        RecTimeOut = Me(KxDx2ClientCmds.IsAlive)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/ConnOpen")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.ConnOpen)
                        RecTimeOut = Me(KxDx2ClientCmds.ConnOpen)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/POLL")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.Poll)
                        RecTimeOut = Me(KxDx2ClientCmds.Poll)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/Request")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.Request)
                        RecTimeOut = Me(KxDx2ClientCmds.Request)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/TaskAbort")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.TaskAbort)
                        RecTimeOut = Me(KxDx2ClientCmds.TaskAbort)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/TastStates")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.TaskStates)
                        RecTimeOut = Me(KxDx2ClientCmds.TaskStates)

                    Case Rqst.TotalRequestURL.EndsWith("/DEX2/ChkUsr")
                        '   Sondertimeoutwert 
                        STimeOut = Me(KxDx2ClientCmds.UsrChk)
                        RecTimeOut = Me(KxDx2ClientCmds.UsrChk)

                End Select

                ' Example: a failed connect returns False with -101, and SetHttpRespMsg then sets
                ' a code-100 message, so the fallback code-90 text below is used only when no
                ' message was produced.
                If SendRequest(Rqst, HttpResp, STimeOut, RecTimeOut) Then
                    If HttpResp.StatusCode < 200 Or HttpResp.StatusCode > 299 Then
                        Me.SetHttpRespMsg(HttpResp)
                        Return False
                    End If

                    ' The response gets the session's encryption object. An encrypted reply it
                    ' cannot decode is rejected with code 80, which overwrites the message
                    ' SetDexRspMsg set just before.
                    DxRsp = New KsDx2Response(_CryptObj)
                    If DxRsp.AddReceivedData(HttpResp.ContentUTF8) Then
                        If DxRsp.IsComplete Then
                            SetDexRspMsg(DxRsp)
                            If DxRsp.IsCrypted And Not DxRsp.IsDecoded Then
                                _HasMessage = True
                                _MsgCode = 80
                                _MsgText = "Die empfangenen Daten wurden verschlüsselt übertragen - diesseitig fehlt jedoch ein entsprechendes Dekodierungsmodul!"
                                _MsgTitle = "Fehler in der Datenaufbereitung (Empfang)"
                                Return False
                            Else
                                ' Fehler aber auch empfangene Daten können jetzt verarbeitet werden
                                Return True
                            End If
                        Else
                            ' An incomplete protocol response after a finished HTTP exchange is
                            ' reported as a local fault with code 80.
                            _HasMessage = True
                            _MsgCode = 80
                            _MsgText = "Die empfangenen Daten wurden nicht vollständig übertragen!"
                            _MsgTitle = "Fehler in der Datenaufbereitung (Empfang)"
                            Return False
                        End If
                    Else
                        _HasMessage = True
                        _MsgCode = 80
                        _MsgText = "Die empfangenen Daten konnten nicht verarbeitet (hinzugefügt) werden"
                        _MsgTitle = "Fehler in der Datenaufbereitung (Empfang)"
                        Return False
                    End If
                Else
                    Me.SetHttpRespMsg(HttpResp)
                    If Not _HasMessage Then
                        _HasMessage = True
                        _MsgCode = 90
                        _MsgText = "Abfrage wurde nicht an den Server übertragen! Aufbau der Basisverbindung schlug fehl."
                        _MsgTitle = "Verbindungsaufbau"
                    End If
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

#End Region

#End Region


#Region "New()/Dispose'  .  .  ."


        ''' <summary>
        ''' Concatenating with String.Empty turns Nothing arguments into empty strings, so the
        ''' emptiness checks in ConnectToDex2 also cover missing values.
        ''' </summary>
        Public Sub New(ByVal WrkrID As String, ByVal Server As String, ByVal ProxyID As String, ByVal ProxyPWD As String)
            MyBase.New(WrkrID)

            'Server URI
            _Server = String.Empty & Server

            'Proxy-Anmeldung
            _UserID = String.Empty & ProxyID
            _UserPwd = String.Empty & ProxyPWD

        End Sub

#End Region


#Region "Protected  -   Methods . . . "


        ''' <summary>
        ''' Dies ist die Verarbeitungsroutine für eine einzelne Aufgabe und
        ''' wird bei jedem einzelnem Bearbeitungsgang einer Aufgabe aufegrufen.
        ''' </summary>
        ''' <remarks>
        ''' Alle Aufgabenbearbeitungsvorgänge für die Klasse KsDx2SvrPrxyCltStdWorker laufen 
        ''' über diesen einen Vorgang.
        ''' </remarks>
        Protected Overrides Sub HandleTask()
            ' This is the path for a non-proxy task. It skips tasks that are already ready or
            ' failed, hands the rest to HandleLocalTask and then clears IsInProgress and
            ' _IsWorking. Exceptions are swallowed.
            _TaskObj.IsInProgress = True

            Try
                If Not (_TaskObj.TaskInfo.TaskIsReady Or _TaskObj.TaskInfo.TaskHasError) Then
                    If Not Me.HandleLocalTask(Me._TaskObj) Then

                    End If
                End If

            Catch ex As Exception

            Finally

                _TaskObj.IsInProgress = False
            End Try

            ' _IsWorking is cleared after the Try block, so an exception inside it does not leave
            ' the worker marked busy.
            _IsWorking = False

        End Sub


        ''' <summary>
        ''' Verarbeitung einer Aufgrundvariante für den Fall, dass der Zielserver
        ''' lokal läuft. Muß für konkrete Instanzen der Klasse erweitert werden.
        ''' </summary>
        ''' <returns> Summary of the return value of this function </returns>
        Protected Overridable Function HandleLocalTask(ByRef Task As ObleZa.Common.Server.Dex2.KsDx2TaskObj) As Boolean

            ' The base version does no work and returns True for any non-null task; derived
            ' classes override it.
            Try

                HandleLocalTask = True

                'Die Arbeitsroutine für eine Aufgabe ist in jedem Fall lokal nicht anzutreffen
                If Task Is Nothing Then Return False

            Catch ex As Exception
                Return False

            End Try

        End Function


        ''' <summary>
        ''' Dies ist die Verarbeitungsroutine für eine einzelne Aufgabe und
        ''' wird bei jedem einzelnem Bearbeitungsgang einer Aufgabe aufegrufen.
        ''' </summary>
        ''' <remarks>
        ''' Alle Aufgabenbearbeitungsvorgänge für die Klasse KsDx2SvrPrxyCltStdWorker laufen 
        ''' über diesen einen Vorgang.
        ''' </remarks>
        Protected Overrides Sub HandleTaskProxy()

            '   Erstbearbeitung der Aufgabe
            If Not Me._DexConnected Then
                ' Runs one pass of the proxy task state machine, called repeatedly. For a normal
                ' task, pass 1 connects if needed and sends the task with TransmitTask. Later
                ' passes poll until _DxOkCode leaves 213; then 212 triggers GetTaskInfo and 219
                ' marks the task ready. Abort requests go out through AbortTask once the task has
                ' been sent, and are followed by GetTaskInfo until the server reports the abort.
                ' If the connect fails, the pass ends at once and leaves IsInProgress untouched.
                If Not Me.ConnectToDex2() Then
                    '   ... Fehler
                    Me._IsWorking = False
                    Exit Sub
                End If
            End If


            '   hiermit wird alles synchronisiert, damit nichts doppelt läuft
            _TaskObjP.IsInProgress = True

            Try

                ' Ready or failed tasks are skipped, so the 550 error set below also stops any
                ' further passes for that task.
                If Not (_TaskObjP.TaskInfo.TaskIsReady Or _TaskObjP.TaskInfo.TaskHasError) Then

                    If _TaskObjP.SentToServer Then

                        If _TaskObjP.SendAbortRqstToServer Then
                            '   Aufgabe wurde angefordert
                            _TaskObjP.TaskInfo.AbortTask = True

                            ' SendAbortRqstToServer is cleared only after the server accepts the
                            ' abort, so a failed attempt is repeated on the next pass.
                            If Me.AbortTask(_TaskObjP) Then
                                _TaskObjP.AbortSentToServer = True
                                _TaskObjP.SendAbortRqstToServer = False
                            Else
                                '   nur check aktuelle status
                            End If

                        ElseIf _TaskObjP.AbortSentToServer Then
                            '   Aufgabe wurde an den Server zum abbrechen übertragen. es liegt noch kein erfolgreicher Abbruch vor

                            If Not _TaskObjP.TaskInfo.TaskAborted Then
                                ' Runs on every pass until GetTaskInfo copies a TaskAborted value
                                ' of True from the server.
                                Me.GetTaskInfo(_TaskObjP)
                            End If
                        Else
                            '   Anfrage wird gerade auf dem Server verarbeitet
                            Do
                                ' Each 213 reply adds a part and asks again at once. Any other
                                ' outcome ends the loop, including a failed call whose ClearMsg
                                ' left _DxOkCode at 0.
                                Me.PollTask(_TaskObjP)

                            Loop While _DxOkCode = 213

                            Select Case _DxOkCode

                                Case 212
                                    'Die Aufgabe wurde abgeschlossen! Der Cache muß aktuallisert werden
                                    If Not Me.GetTaskInfo(Me._TaskObjP) Then
                                    End If


                                Case 219
                                    ' 219 marks completion locally, without another state request.
                                    _TaskObjP.TaskInfo.TaskIsReady = True

                                ' Failures and other statuses leave the task unchanged for the
                                ' next pass.
                                Case Else
                                    '   beim nächsten Durchgang wieder erneut
                            End Select
                        End If
                    Else
                        ' An abort requested before the task was ever sent is completed locally by
                        ' setting TaskAborted, without contacting the server.
                        If Not _TaskObjP.SendAbortRqstToServer And Not _TaskObjP.TaskInfo.AbortTask Then
                            If Not Me.TransmitTask(_TaskObjP) Then
                                ' A failed send marks the task as failed with code 550 and the
                                ' matching status text; the task is not sent again.
                                _TaskObjP.TaskInfo.TaskHasError = True
                                _TaskObjP.TaskInfo.TaskErrCode = 550
                                _TaskObjP.TaskInfo.TaskErrMsg = ObleZa.Common.Server.Dex2.KsDx2Helpers.GetDx2StatusMsg(550)
                            Else
                                _TaskObjP.SentToServer = True
                            End If
                        Else
                            _TaskObjP.TaskInfo.TaskAborted = True
                        End If
                    End If
                End If


            Catch ex As Exception
                'Fehler werden hier bewusst ignoriert
            Finally

                _TaskObjP.IsInProgress = False
            End Try

            _IsWorking = False

        End Sub


#End Region

    End Class

End Namespace
