' Runs a TCP accept loop for one IP endpoint on a background thread and passes accepted clients to
' callers through a locked queue. The constructor checks the endpoint data, Start launches DoWork,
' DoWork keeps one asynchronous accept running through BeginAsyncAccept and AsyncAccept, and
' callers poll GetNextConnection to take clients in arrival order. The worker and the accept
' callback coordinate only through the shared _myState field. Stop and Dispose signal the worker
' through _StopWork and then wait for it to clear _MyThread. _StopWork is never cleared, so an
' instance cannot be started again after Stop.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports ObleZa.Common.Server.HTTPv2

Namespace HTTPv2
''' <summary>
''' Klasse zum Ausführen eines HTTP-Servers
''' </summary>
Public Class KsSvrTcpListener
  Implements IDisposable

  ''' <summary>
  ''' States of the accept cycle shared by DoWork and the accept callback; DoWork begins a new
  ''' accept only in Initialized or AcceptFinished, and Exception makes it rebuild the listener.
  ''' </summary>
  Private Enum ListenStates
    Initialized = 0
    StartAccept = 1
    WaitForFinish = 2
    AcceptFinished = 3
    Exception = 99
  End Enum

  ''' <summary>
  ''' Endpoint text "address:port" used as the listener key and log source; stays empty when no
  ''' address was given.
  ''' </summary>
  Private _InstanceID As String = String.Empty
  Private _Logger As New KsTcpSvrCommLogWrapper
  ''' <summary>
  ''' Clients accepted by the callback and not yet taken; every access except the count read in
  ''' HasAcceptedConnections is under SyncLock on this queue.
  ''' </summary>
  Private _AccConnQueue As New Queue(Of TcpClient)
  ''' <summary>
  ''' Set by Stop and Dispose and never reset, so it ends the worker loop and blocks any later
  ''' Start.
  ''' </summary>
  Private _StopWork As Boolean = False
  ''' <summary>
  ''' Non-null while the worker runs; DoWork clears it on exit, and Stop and Dispose poll for that.
  ''' </summary>
  Private _MyThread As Thread

  Private _Listener As TcpListener = Nothing
  Private _IpAdr As IPAddress
  Private _Port As Integer
  ''' <summary>
  ''' False when the port or address failed the checks; Start and GetNextConnection refuse to work
  ''' then.
  ''' </summary>
  Private _DataValid As Boolean = False
  Private _LastAccpt As DateTime
  Private _myState As ListenStates = ListenStates.Initialized
  Private _UseSSL As Boolean
  Private _Protocoll As String = "HTTP"

  Public Sub New(ByVal xLgrEng As IKsHttpLogger, ByVal IpAdress As IPAddress, ByVal Port As Integer, ByVal xUseSSL As Boolean)
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
    _Logger.LoggerHttp = xLgrEng

    Try
      _DataValid = True
      ' Accepted range is 1 to 65535, so 0 (any free port) is rejected as well.
      If (Port > 0) And (Port <= 65535) Then
        _Port = Port
      Else
        _Logger.AddErrorEntry(sSrc, New ApplicationException("No valid port (port: " & Port.ToString & ") passed to listener!"))
        _DataValid = False
      End If
      If IpAdress Is Nothing Then
        _DataValid = False
        _Logger.AddErrorEntry(sSrc, New ApplicationException("No valid IP-ADRESS passed to listener!"))
      Else
        _IpAdr = IpAdress
        If (Port > 0) And (Port <= 65535) Then
          _InstanceID = _IpAdr.ToString & ":" & _Port.ToString
        Else
          _InstanceID = _IpAdr.ToString & ":?????"
        End If

      End If
      _UseSSL = xUseSSL
    Catch ex As Exception
      _DataValid = False
      _Logger.AddErrorEntry(sSrc, ex)
    End Try

  End Sub


  Public ReadOnly Property ListenerKey As String
    Get
      Try
        Return _InstanceID
      Catch ex As Exception
        Return "ERROR"
      End Try
    End Get
  End Property

  Public ReadOnly Property UseSSL As Boolean
    Get
      Return _UseSSL
    End Get
  End Property

  Public ReadOnly Property Protocoll As String
    Get
      Return _Protocoll
    End Get
  End Property

  Public ReadOnly Property DataValid As Boolean
    Get
      Return _DataValid
    End Get
  End Property

  Public ReadOnly Property IsWorking As Boolean
    Get
      ' True from Start until DoWork leaves its loop, including the time while a stop is pending.
      Return (Not (_MyThread Is Nothing))
    End Get
  End Property

  Public ReadOnly Property LastConnAcceptTime As DateTime
    Get
      Return _LastAccpt
    End Get
  End Property

  Public ReadOnly Property HasAcceptedConnections As Boolean
    Get
      ' Read without the lock, so the count may change right afterwards; GetNextConnection calls
      ' it inside the lock.
      Return (_AccConnQueue.Count > 0)
    End Get
  End Property

  ''' <summary>
  ''' Returns False without starting when disposed or disposing, after any Stop, when already
  ''' running, or when the constructor data was invalid. Otherwise it returns True once the thread
  ''' starts, before the socket is bound, so binding errors show up only in the log.
  ''' </summary>
  Public Function Start() As Boolean
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
    Try
      Start = True
      If (Me.IsDisposed Or _IsDisposing) Then
        _Logger.AddTraceEntryHTTP(sSrc & "Can't start listener. Instance is disposed")
        Start = False
        Exit Function
      End If

      If _StopWork Then
        _Logger.AddTraceEntryHTTP(sSrc & "Can't start listener. Stop is requested!")
        Start = False
        Exit Function
      End If

      If IsWorking Then
        _Logger.AddTraceEntryHTTP(sSrc & "Can't start listener. Instance is allready working!")
        Start = False
        Exit Function
      End If

      If Not _DataValid Then
        _Logger.AddTraceEntryHTTP(sSrc & "Can't start listener. Parameter not valid!")
        Start = False
        Exit Function
      End If

      _MyThread = New Thread(AddressOf DoWork)
      ' Background thread, so a still-running accept loop does not keep the process alive.
      _MyThread.IsBackground = True
      _MyThread.Start()
    Catch ex As Exception
      _Logger.AddErrorEntry(sSrc, ex)
      Start = False
    End Try
  End Function

  ''' <summary>
  ''' Waits at most about one second for the worker to exit on its own, then aborts it and waits
  ''' another second. Returns False only when the thread is still set or an error occurred. Queued
  ''' clients are closed in every case.
  ''' </summary>
  Public Function [Stop]() As Boolean
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
    Dim bSTP As DateTime
    [Stop] = True

    If Not (_MyThread Is Nothing) Then
      Try
        ' The worker loop reads this on its next 10 ms tick.
        _StopWork = True

        bSTP = DateTime.UtcNow
        Do
          Thread.Sleep(10)
        Loop Until (_MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(bSTP).TotalMilliseconds > 1000)

        If Not (_MyThread Is Nothing) Then
          _Logger.AddTraceEntryHTTP(sSrc & "Can't stop thread after 1 second! Try to abort!")

          Try
            _MyThread.Abort()
            bSTP = DateTime.UtcNow
            Do
              Thread.Sleep(10)
            Loop Until (_MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(bSTP).TotalMilliseconds > 1000)

            If (_MyThread Is Nothing) Then
              _Logger.AddTraceEntryHTTP(sSrc & "Listener stopped at second try!")
            Else
              _Logger.AddTraceEntryHTTP(sSrc & "Not able to stop listener at second try (abort!)!")
              [Stop] = False
            End If
          Catch ex As Exception
            _Logger.AddErrorEntry(sSrc, ex, sSrc)
            [Stop] = False
          End Try
        Else
          _Logger.AddTraceEntryHTTP(sSrc & "Listener stopped!")
        End If
      Catch ex As Exception
        _Logger.AddErrorEntry(sSrc, ex, sSrc)
        [Stop] = False
      End Try
    End If

    ' Closes connections nobody fetched; GetNextConnection refuses after a stop, so they would
    ' otherwise never be handed out.
    SyncLock _AccConnQueue
      While _AccConnQueue.Count > 0
        Try
          With _AccConnQueue.Dequeue
            .Client.Close()
            .Close()
          End With
        Catch ex As Exception
          _Logger.AddErrorEntry(sSrc, ex)
        End Try
      End While
    End SyncLock

  End Function


  ''' <summary>
  ''' Does not block: returns True with the oldest accepted client, or False with Result set to
  ''' Nothing when the queue is empty or the instance is stopped, disposed or invalid.
  ''' </summary>
  Public Function GetNextConnection(ByRef Result As TcpClient) As Boolean
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "

    Try
      Result = Nothing
      If (Me.IsDisposed) Or _StopWork Or (Not _DataValid) Then
        _Logger.AddTraceEntryHTTP(sSrc & "Can not return connection. Flags not valid")
        Return False
      End If

      If Not (_AccConnQueue Is Nothing) Then
        SyncLock _AccConnQueue
          If HasAcceptedConnections Then
            Result = _AccConnQueue.Dequeue()
            Return True
          Else
            Return False
          End If
        End SyncLock
      Else
        _Logger.AddTraceEntryHTTP(sSrc & "Can not return connection. No queue available!")
        Return False
      End If

    Catch ex As Exception
      _Logger.AddErrorEntry(sSrc, ex)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' At most one accept is pending at a time, because a new one starts only after the callback
  ''' reports AcceptFinished; the state is polled every 10 ms.
  ''' </summary>
  Private Sub DoWork()
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
    Dim bCrash As Boolean = False

    Try
      _Listener = New TcpListener(_IpAdr, _Port)
      _Listener.Start()

      _Logger.AddTraceEntryHTTP(sSrc & "TCP-Listener started with endpoint """ & _IpAdr.ToString & ":" & _Port.ToString & """")

      Dim asRes As IAsyncResult = Nothing

      Do
        ' Initialized covers the first pass and the pass after a rebuild.
        If (_myState = ListenStates.AcceptFinished) Or (_myState = ListenStates.Initialized) Then
          asRes = BeginAsyncAccept(_Listener)
        End If

        ' Set by BeginAsyncAccept or by the callback when accepting fails; the listener is stopped
        ' and recreated on the same endpoint, and the cycle starts again.
        If (_myState = ListenStates.Exception) Then
          _Logger.AddTraceEntryHTTP(sSrc & "Exception-state was set! Try to restart listener")
          _Logger.AddTraceEntryHTTP(sSrc & "Will call ""Listener.Stop""")
          _Listener.Stop()
          _Logger.AddTraceEntryHTTP(sSrc & "CALLED ""Listener.Stop""")
          _Listener = Nothing
          _Logger.AddTraceEntryHTTP(sSrc & "TCP-Listener set to nothing")
          _myState = ListenStates.WaitForFinish
          _Listener = New TcpListener(_IpAdr, _Port)
          _Logger.AddTraceEntryHTTP(sSrc & "New TCP-listener-instance created")
          _Listener.Start()
          _Logger.AddTraceEntryHTTP(sSrc & "TCP-listener started with endpoint """ & _IpAdr.ToString & ":" & _Port.ToString & """")
          _myState = ListenStates.Initialized
        End If
        Thread.Sleep(10)
      Loop Until _StopWork = True

    Catch ex As Exception
      bCrash = True
      _Logger.AddErrorEntry(sSrc, ex)
    End Try

    ' Cleared before cleanup so that Stop and Dispose, which poll this field, return without
    ' waiting for the listener to close.
    _MyThread = Nothing
    Try
      If bCrash Then
        _Logger.AddTraceEntryHTTP(sSrc & "TCP-Listener disposed CAUSED BY EXCEPTION!")
        ' After a crash the worker disposes the instance itself; _MyThread is already Nothing, so
        ' Dispose skips its wait.
        Me.Dispose()
      Else
        Try
          _Listener.Stop()
        Catch ex As Exception
        End Try
        _Listener = Nothing
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' The state is set before the call because the callback may finish on another thread, or
  ''' synchronously, before BeginAcceptTcpClient returns. Setting it afterwards could overwrite
  ''' AcceptFinished and stall the loop.
  ''' </summary>
  Private Function BeginAsyncAccept(ByVal Listener As TcpListener) As IAsyncResult
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
    Try
      Me._myState = ListenStates.StartAccept
      ' The listener is passed as state so the callback ends the accept on the instance that
      ' started it, even if _Listener has been replaced since.
      Return Listener.BeginAcceptTcpClient(AddressOf AsyncAccept, Listener)
    Catch ex As Exception
      Me._myState = ListenStates.Exception
      _Logger.AddErrorEntry(sSrc, ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Ends one accept, queues the client and sets the state that lets DoWork start the next accept.
  ''' Any failure, such as the listener having been stopped, sets Exception instead.
  ''' </summary>
  Private Sub AsyncAccept(ByVal ar As IAsyncResult)
    Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
    Try
      Dim Listener As TcpListener = CType(ar.AsyncState, TcpListener)
      Dim TcpClnt As TcpClient = Listener.EndAcceptTcpClient(ar)
      If Not (_AccConnQueue Is Nothing) Then
        SyncLock _AccConnQueue
          _AccConnQueue.Enqueue(TcpClnt)
        End SyncLock

        If Not TcpClnt Is Nothing Then
          _Logger.AddTraceEntryHTTP(sSrc & "Got new Client -> " & TcpClnt.Client.RemoteEndPoint.ToString)
        Else
          _Logger.AddTraceEntryHTTP(sSrc & "Finished with an empty client-object!")
        End If
      Else
        _Logger.AddTraceEntryHTTP(sSrc & "No PendConn-queue!")
      End If
      Me._myState = ListenStates.AcceptFinished
    Catch ex As Exception
      Me._myState = ListenStates.Exception
      _Logger.AddErrorEntry(sSrc, ex)
    End Try
    ' Updated on every callback, failed ones included.
    _LastAccpt = DateTime.UtcNow
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean = False        ' To detect redundant calls
  Private _IsDisposing As Boolean = False

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      ' Makes Start refuse while disposal is under way.
      _IsDisposing = True

      Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
      If disposing Then
      End If

      ' Same bounded stop sequence as Stop: wait up to one second for the worker to exit, then
      ' abort it and wait another second.
      If Not (_MyThread Is Nothing) Then
        Try
          _StopWork = True
          Dim bSTP As DateTime = DateTime.UtcNow
          Do
            Thread.Sleep(10)
          Loop Until (_MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(bSTP).TotalMilliseconds > 1000)

          If Not (_MyThread Is Nothing) Then
            _Logger.AddTraceEntryHTTP(sSrc & "Can't stop thread after 1 second! Try to abort!")

            Try
              _MyThread.Abort()
              bSTP = DateTime.UtcNow
              Do
                Thread.Sleep(10)
              Loop Until (_MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(bSTP).TotalMilliseconds > 1000)

              If (_MyThread Is Nothing) Then
                _Logger.AddTraceEntryHTTP(sSrc & "Listener stopped at second try!")
              Else
                _Logger.AddTraceEntryHTTP(sSrc & "Not able to stop listener at second try (abort!)!")
              End If
            Catch ex As Exception
              _Logger.AddErrorEntry(sSrc, ex)
            End Try
          Else
            _Logger.AddTraceEntryHTTP(sSrc & "Listener stopped!")
          End If
        Catch ex As Exception
          _Logger.AddErrorEntry(sSrc, ex)
        End Try
      End If

      ' Also covers a listener left running when the worker could not be stopped.
      If Not (_Listener Is Nothing) Then
        Try
          _Listener.Stop()
        Catch ex As Exception
          _Logger.AddErrorEntry(sSrc, ex)
        End Try
      End If

      ' Dispose queue
      SyncLock _AccConnQueue
        While _AccConnQueue.Count > 0
          Try
            With _AccConnQueue.Dequeue
              .Client.Close()
              .Close()
            End With
          Catch ex As Exception
            _Logger.AddErrorEntry(sSrc, ex)
          End Try
        End While
      End SyncLock
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Public ReadOnly Property IsDisposed() As Boolean
    Get
      Return Me.disposedValue
    End Get
  End Property

#End Region


End Class
End Namespace
