''' <summary>
''' Event-Argument-Datentyp für Ereignisse des Klassentyps <see cref="KsSvrTcpListener">TCP-Listener</see>.
''' </summary>
Public Class KsSvrListenerEventArgs : Inherits EventArgs

  ''' <summary>
  ''' Erstellt ein Objekt des Typs <c>KsSvrListenerEventArgs</c>
  ''' </summary>
  ''' <param name="LstnrType">Name des Listeners</param>
  ''' <param name="xTcpClient">New client-object</param>
  Public Sub New(ByVal LstnrType As String, ByVal xTcpClient As Net.Sockets.TcpClient)
    ' Concatenating with String.Empty turns Nothing into an empty string before Trim.
    _ListenerType = (String.Empty & LstnrType).Trim
    _TcpClient = xTcpClient
    ' xTcpClient must not be Nothing and its socket must still be connected, because
    ' RemoteEndPoint is read here. The result has the form "address:port".
    _ClientIP = xTcpClient.Client.RemoteEndPoint.ToString
  End Sub

  Private _ListenerType As String
  Private _TcpClient As Net.Sockets.TcpClient
  Private _ClientIP As String
  Private _Stop As Boolean
  Private _RcCode As Integer

  ''' <summary>
  ''' Name des Listeners
  ''' </summary>
  Public ReadOnly Property ListenerType() As String
    Get
      Return _ListenerType
    End Get
  End Property

  ''' <summary>
  ''' Verbindungs-Objekt zum verbundenen Client oder <c>Nothing</c>, wenn keine Verbindung zustade kommt.
  ''' </summary>
  Public ReadOnly Property NewClient() As Net.Sockets.TcpClient
    Get
      Return _TcpClient
    End Get
  End Property

  ''' <summary>
  ''' <p>Client-IP-Adresse mit Port-Nummer</p>
  ''' </summary>
  Public ReadOnly Property ClientIP() As String
    Get
      Return _ClientIP
    End Get
  End Property

  ''' <summary>
  ''' Auf <c>True</c> setzen, um den TCP-Listener zu beenden.
  ''' </summary>
  Public Property [Stop]() As Boolean
    Get
      Return _Stop
    End Get
    Set(ByVal value As Boolean)
      _Stop = value
    End Set
  End Property

  ''' <summary>
  ''' Gibt einen Rückgabe-Code zurück. Wird verwendet für Listener,
  ''' die auf HTTP- oder DEX-Basiereren.
  ''' </summary>
  ''' <value>R/W-Rückagbecode einer Komponente</value>
  Public Property ReturnCode() As Integer
    Get
      Return _RcCode
    End Get
    Set(ByVal value As Integer)
      _RcCode = value
    End Set
  End Property

End Class

''' <summary>
''' <p>Ermöglicht das Arbeiten mit TCP-Verbindungen, als Server.<br>
''' Der Ablauf ist nicht-blockierend. Es können mehrere Instanzen auf unterschiedlichen ports erstellt werden.</br></p>
''' </summary>
Public Class KsSvrTcpListener : Inherits KsSvrThreadWrapperBase

  Private _Port As Integer
  Private _IpAdress As Net.IPAddress
  Private _StopListen As Boolean = False
  Private _ListenerType As String = String.Empty
  Private _LoopErrOccurred As Boolean = False
  ''' <summary>
  ''' Starting at Now keeps HasLoopErr False for the first 2000 ms before the loop runs.
  ''' </summary>
  Private _LoopLastAction As DateTime = Now
  Private _LoopErrMsg As String = String.Empty
  ''' <summary>
  ''' WithEvents is required for the Handles clause on AsyncLst_StateChange.
  ''' </summary>
  Private WithEvents AsyncLst As AcceptConns = Nothing
  Private _myState As ListenStates = ListenStates.Initialized
  Protected _Logger As LstLogWrp = Nothing

  ''' <summary>
  ''' Wird nach dem Verbindungsaufbau für einen neuen Client ausgelöst
  ''' </summary>
  Public Event NewClient As KsSvrTcpListenerEvtHandler

  ''' <summary>
  ''' Wird ausgelöst, wenn ein Fehler in der Verbindungsschleife auftritt.
  ''' </summary>
  Public Event CatchedException As KsSvrCatchedExceptionHandler

  ''' <summary>
  ''' Erstellt ein Objekt des Typs <c>KsSvrTcpListener</c>
  ''' </summary>
  ''' <param name="ListenerType">Typ-Text des Listeners</param>
  ''' <param name="IpAdress">IP-Adresse, auf der gelauscht wird (z.B. 127.0.0.1 für Loopback oder 0.0.0.0. für alle lokalen Adresssen</param>
  ''' <param name="Port">Port, auf dem gelauscht wird</param>
  ''' <param name="ThreadLogFileName">Name des Logdatei (Text-Appender wird genutzt)</param>
  Public Sub New(ByVal ListenerType As String, ByVal IpAdress As Net.IPAddress, ByVal Port As Integer, ByVal ThreadLogFileName As String)
    MyBase.New(True, ListenerType, ThreadLogFileName)
    _ListenerType = ListenerType
    _Port = Port
    _IpAdress = IpAdress
    _Logger = New LstLogWrp
    AsyncLst = New AcceptConns(_Logger)
    ' Starts the worker thread here. All fields read by DoWork must be assigned before this
    ' call.
    MyBase.Start(True)
  End Sub

  ''' <summary>
  ''' Konstruktor für die Ableitung von Klassen.
  ''' </summary>
  ''' <param name="Wrapper">Call-Back-Interface-Objekt des wrappers <see cref="Http.KsHttpLogWrapper">KsHttpLogWrapper</see> oder <see cref="DEX.KsDexLogWrapper">KsDexLogWrapper</see> der die Komponente nutzt</param>
  Public Sub New(ByVal ListenerType As String, ByVal IpAdress As Net.IPAddress, ByVal Port As Integer, ByVal ThreadLogFileName As String, ByVal Wrapper As Object)
    MyBase.New(True, ListenerType, ThreadLogFileName)
    _ListenerType = ListenerType
    _Port = Port
    _IpAdress = IpAdress
    ' Only KsHttpLogWrapper or KsDexLogWrapper objects are kept. Any other object leaves tracing
    ' without effect.
    _Logger = New LstLogWrp(Wrapper)
    AsyncLst = New AcceptConns(_Logger)
    MyBase.Start(True)
  End Sub

  ''' <summary>
  ''' Verbindungsschleife des TCP-Listeners
  ''' </summary>
  Protected Overrides Sub DoWork()
    Dim _Lst As Net.Sockets.TcpListener = Nothing

    Try
      If _IpAdress IsNot Nothing Then
        _Logger.AddTraceEntry("KsSvrTcpListener.DoWork: Try start TCP-Listener with IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)
        _Lst = New Net.Sockets.TcpListener(_IpAdress, _Port)
      Else
        ' Without a configured address, the first DNS address of the local host is used; it may
        ' be IPv4 or IPv6. It is stored in the field so the trace lines show the address
        ' actually used.
        _IpAdress = Net.Dns.GetHostEntry(Net.Dns.GetHostName).AddressList(0)
        _Logger.AddTraceEntry("KsSvrTcpListener.DoWork: Try start TCP-Listener with IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)
        _Lst = New Net.Sockets.TcpListener(_IpAdress, _Port)
      End If

      Dim _ResultState As IAsyncResult = Nothing
      _Lst.Start()
      _Logger.AddTraceEntry("KsSvrTcpListener.DoWork: TCP-Listener started with IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)

      ' Reset after Start so the time spent on the address lookup and bind does not count toward
      ' the 2000 ms timeout.
      _LoopLastAction = Now
      Do Until _StopListen
        ' A new accept is started only at the beginning or after the previous one delivered a
        ' client, so at most one accept is pending. After an Exception state a new accept is
        ' started as well.
        If _myState = ListenStates.AcceptFinished Or _myState = ListenStates.Initialized Or _myState = ListenStates.Exception Then

          ' BeginAsyncAccept raises StartAccept and then WaitForFinish before it returns, so
          ' _myState has already left AcceptFinished/Initialized when the next loop pass checks
          ' it.
          _ResultState = AsyncLst.BeginAsyncAccept(_Lst)

        End If
        MyBase.ThreadSleep(20)
        _LoopLastAction = Now
      Loop

    Catch erro As Exception
      _LoopErrOccurred = True
      _LoopErrMsg = KsSvrHelpers.ExceptMsgToLineFormat(erro.Message)
      _Logger.AddTraceEntry("KsSvrTcpListener.DoWork: Exception -> " & _LoopErrMsg)
      RaiseEvent CatchedException(Me, New KsSvrCatchedExceptionEventArgs("Listener.DoWork", erro))
    Finally
      Try
        ' _Lst is Nothing if the lookup or the constructor failed. The exception this raises is
        ' only logged here.
        _Lst.Stop()
        _Logger.AddTraceEntry("KsSvrTcpListener.DoWork: Listener stopped")
      Catch ex As Exception
        _Logger.AddTraceEntry("KsSvrTcpListener.DoWork: Exception on stop listener -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Gibt an, ob ein Fehler in der Hintergrund-Schleife aufgetreten ist.
  ''' </summary>
  Public ReadOnly Property HasLoopErr() As Boolean
    Get
      Dim LastAction As DateTime = _LoopLastAction
      ' The loop refreshes _LoopLastAction about every 20 ms. A gap of more than 2000 ms counts
      ' as an error. This also becomes True 2 s after the loop ends normally through StopListen.
      Return _LoopErrOccurred Or (Now.Subtract(LastAction).TotalMilliseconds > 2000)
    End Get
  End Property

  ''' <summary>
  ''' Gibt die Meldung (<c>Exception.Message</c>) des letzten Fehlers in der Hintergrund-Schleife zurück.
  ''' </summary>
  Public ReadOnly Property LoopErrMsg() As String
    Get
      ' Concatenation guards against Nothing. When no message is stored, the text depends on the
      ' same loop timeout.
      If (String.Empty & _LoopErrMsg).Trim.Length = 0 Then
        Dim LastAction As DateTime = _LoopLastAction
        ' Uses the same 2000 ms threshold as HasLoopErr. Change both together.
        If Now.Subtract(LastAction).TotalMilliseconds > 2000 Then
          Return "Loop-Timeout"
        Else
          Return "No message available"
        End If
      Else
        Return _LoopErrMsg
      End If
    End Get
  End Property

  ''' <summary>
  ''' Setzen der <c>True</c> beendet den Listener-Thread nicht-abrupt
  ''' </summary>
  Public Property StopListen() As Boolean
    Get
      Return _StopListen
    End Get
    Set(ByVal value As Boolean)
      _StopListen = value
    End Set
  End Property

  ''' <summary>
  ''' Warten, bis die Arbeit beendet ist und erst dann den <see cref="P:System.Threading.Thread.IsAlive">Iinternen Thread stoppen</see>. 
  ''' </summary>
  Public Overloads Sub Kill()
    ' Stops the base thread directly without setting StopListen first.
    MyBase.Stop()
  End Sub

  Public Overrides Sub [Stop]()
    Dim StartWaiting As DateTime = Now
    Me.StopListen = True
    ' Polls without sleeping for up to 5 seconds, then stops the thread through the base class.
    Do Until MyBase.IsCompleted Or Now.Subtract(StartWaiting).TotalSeconds > 5
    Loop
    If Not MyBase.IsCompleted Then MyBase.Stop()
  End Sub

  Private Sub AsyncLst_StateChange(ByVal NewState As ListenStates) Handles AsyncLst.StateChange
    ' Written from both the loop thread (inside BeginAsyncAccept) and the accept callback
    ' thread.
    _myState = NewState
    Select Case NewState
      Case ListenStates.Initialized

      Case ListenStates.StartAccept

      Case ListenStates.Exception
        RaiseEvent CatchedException(Me, New KsSvrCatchedExceptionEventArgs("Listener.AcceptConns", AsyncLst.Exception))

      Case ListenStates.WaitForFinish

      Case ListenStates.AcceptFinished
        ' This runs on the thread that completes BeginAcceptTcpClient, not on the listener loop
        ' thread, so handlers must be thread-safe.
        RaiseEvent NewClient(Me, New KsSvrListenerEventArgs(_ListenerType, AsyncLst.NewClient))

    End Select
  End Sub

  Private Enum ListenStates
    Initialized = 0
    StartAccept = 1
    WaitForFinish = 2
    AcceptFinished = 3
    ''' <summary>
    ''' Kept apart from the numbered sequence 0–3. No step leads to it except a failure.
    ''' </summary>
    Exception = 99
  End Enum

  Protected Class LstLogWrp

    Public Sub New()
    End Sub

    Public Sub New(ByVal Wrapper As Object)
      Try
        If TypeOf Wrapper Is Http.KsHttpLogWrapper Then _WrpHttp = Wrapper
        If TypeOf Wrapper Is DEX.KsDexLogWrapper Then _WrpDex = Wrapper
      Catch ex As Exception
        _WrpDex = Nothing
        _WrpHttp = Nothing
      End Try
    End Sub

    Private _WrpHttp As Http.KsHttpLogWrapper
    Private _WrpDex As DEX.KsDexLogWrapper

    Public Sub AddTraceEntry(ByVal Data As String)
      ' Logging errors are swallowed so that tracing can never end the listener loop or the
      ' accept callback.
      Try
        If _WrpDex IsNot Nothing Then
          _WrpDex.AddTraceEntry(Data)
        End If
        If _WrpHttp IsNot Nothing Then
          _WrpHttp.AddTraceEntry(Data)
        End If
      Catch ex As Exception

      End Try
    End Sub

  End Class

  Private Class AcceptConns

    Private _TcpLst As Net.Sockets.TcpListener
    Private _NewClient As Net.Sockets.TcpClient
    Private _LastEx As Exception
    Private _xLogger As LstLogWrp

    Friend Sub New(ByVal Wrapper As LstLogWrp)
      _LastEx = Nothing
      _xLogger = Wrapper
    End Sub

    Friend Function BeginAsyncAccept(ByVal Listener As Net.Sockets.TcpListener) As IAsyncResult
      Try
        _LastEx = Nothing
        RaiseEvent StateChange(ListenStates.StartAccept)
        _NewClient = Nothing
        ' The listener is passed as the state object so the callback can end the accept on the
        ' same instance.
        RaiseEvent StateChange(ListenStates.WaitForFinish)

        Dim state As IAsyncResult = Listener.BeginAcceptTcpClient(AddressOf AsyncAccept, Listener)

        Return state
      Catch ex As Exception
        _xLogger.AddTraceEntry("KsSvrTcpListener.AcceptConns.BeginAsyncAccept: Exception -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        _LastEx = ex
        RaiseEvent StateChange(ListenStates.Exception)
        Return Nothing
      End Try
    End Function

    Friend Sub AsyncAccept(ByVal ar As IAsyncResult)
      Dim XClient As Net.Sockets.TcpClient = Nothing
      Try
        _LastEx = Nothing
        Dim Listener As Net.Sockets.TcpListener = CType(ar.AsyncState, Net.Sockets.TcpListener)
        ' If the listener is stopped while an accept is pending, the callback still runs and
        ' EndAcceptTcpClient throws, which is reported as the Exception state.
        XClient = Listener.EndAcceptTcpClient(ar)
        _NewClient = XClient
        If Not _NewClient Is Nothing Then
          _xLogger.AddTraceEntry("KsSvrTcpListener.AcceptConns.AsyncAccept: Got new Client -> " & _NewClient.Client.RemoteEndPoint.ToString)
        Else
          _xLogger.AddTraceEntry("KsSvrTcpListener.AcceptConns.AsyncAccept: Finished with an empty client-object!")
        End If
        RaiseEvent StateChange(ListenStates.AcceptFinished)
      Catch ex As Exception
        _xLogger.AddTraceEntry("KsSvrTcpListener.AcceptConns.AsyncAccept: Exception -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        If XClient IsNot Nothing Then XClient.Close()
        _NewClient = Nothing
        _LastEx = ex
        RaiseEvent StateChange(ListenStates.Exception)
      End Try
    End Sub

    Friend ReadOnly Property NewClient() As Net.Sockets.TcpClient
      Get
        Return _NewClient
      End Get
    End Property

    Friend ReadOnly Property Exception() As Exception
      Get
        Return _LastEx
      End Get
    End Property

    Friend Event StateChange(ByVal NewState As ListenStates)

  End Class

End Class
