' Runs a polling loop that walks every registered per-connection task collection and hands pending
' tasks to free workers from a normal worker factory and an optional proxy worker factory. The
' loop runs on the caller's thread or on a background thread. AddConnTskColl registers collections
' by connection ID in a shared Collection, and the loop locks that same Collection for each pass.
' Start launches the loop, and Stop raises the abort flag and waits for IsWorking to drop, falling
' back to aborting the thread. Dispose calls Stop once, and the logger properties forward each
' non-null logger into the shared wrapper used for all trace output.
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.Server.TCP


Namespace DEX2
Public Class KsDx2TskMultiplexer : Implements IDisposable

  ''' <summary>
  ''' Keyed by connection ID and holding KsDx2TaskObjCollection entries; it is also the lock object
  ''' shared by AddConnTskColl and DoWork.
  ''' </summary>
  Private _TskColl As New Collection
  Protected _Logger As New KsTcpSvrCommLogWrapper

  Private _Dx2Lg As IKsDx2Logger
  Private _DexLg As IKsDexLogger
  Private _HttpLg As IKsHttpLogger
  Private _ComnLg As KsTcpSvrCommonLogger
  ''' <summary>
  ''' Checked by DoWork before each pass; Stop sets it, and Start clears it just before the loop
  ''' begins.
  ''' </summary>
  Private _AbortWork As Boolean = False
  Private _MyThread As Threading.Thread
  ''' <summary>
  ''' Set when DoWork enters and cleared in its Finally block, so Start and Stop use it to tell
  ''' whether a loop is currently running.
  ''' </summary>
  Private _IsWorking As Boolean = False

  Private _WorkerFactory As IKsDx2WorkerFactory
  ''' <summary>
  ''' Optional; while it is Nothing, DoWork skips proxy tasks entirely.
  ''' </summary>
  Private _PrxWorkerFactory As IKsDx2WorkerFactory


  Public Property WorkerFactory() As IKsDx2WorkerFactory
    Get
      Return Me._WorkerFactory
    End Get
    Set(ByVal value As IKsDx2WorkerFactory)
      Me._WorkerFactory = value
    End Set
  End Property

  Public Property WorkerFactoryProxy() As IKsDx2WorkerFactory
    Get
      Return Me._PrxWorkerFactory
    End Get
    Set(ByVal value As IKsDx2WorkerFactory)
      Me._PrxWorkerFactory = value
    End Set
  End Property


  Public Property Dx2Logger() As IKsDx2Logger
    Get
      Return _Dx2Lg
    End Get
    Set(ByVal value As IKsDx2Logger)
      ' Assigning Nothing stores Nothing here but leaves the logger previously handed to the
      ' wrapper in place; the other logger setters behave the same way.
      Me._Dx2Lg = value
      If Not Me._Dx2Lg Is Nothing Then
        _Logger.LoggerDx2 = Me._Dx2Lg
      End If
    End Set
  End Property

  Public Property DexLogger() As IKsDexLogger
    Get
      Return _DexLg
    End Get
    Set(ByVal value As IKsDexLogger)
      Me._DexLg = value
      If Not Me._DexLg Is Nothing Then
        _Logger.LoggerDex = Me._DexLg
      End If
    End Set
  End Property

  Public Property HttpLogger() As IKsHttpLogger
    Get
      Return _HttpLg
    End Get
    Set(ByVal value As IKsHttpLogger)
      _HttpLg = value
      If Not Me._HttpLg Is Nothing Then
        Me._Logger.LoggerHttp = Me._HttpLg
      End If
    End Set
  End Property

  Public Property ComnLogger() As KsTcpSvrCommonLogger
    Get
      Return _ComnLg
    End Get
    Set(ByVal value As KsTcpSvrCommonLogger)
      _ComnLg = value
      If Not _ComnLg Is Nothing Then
        _Logger.Logger = value
      End If
    End Set
  End Property

  Public ReadOnly Property IsWorking() As Boolean
    Get
      Return _IsWorking
    End Get
  End Property


  ''' <summary>
  ''' Returns True only for a newly added collection; it returns False when disposed, for Nothing,
  ''' for an already registered ConnID, or on any exception.
  ''' </summary>
  Public Function AddConnTskColl(ByVal CnnTskColl As KsDx2TaskObjCollection) As Boolean
    If IsDisposed = True Then Return False
    If CnnTskColl Is Nothing Then
      Return False
    End If
    Try
      ' The alias refers to the same Collection object, so this lock excludes DoWork's pass over
      ' the registry.
      Dim _TskCol = _TskColl

      SyncLock _TskCol
        ' A duplicate ID is rejected here rather than letting the keyed Add throw.
        If _TskColl.Contains(CnnTskColl.ConnID) = True Then
          Return False
        End If
        _TskColl.Add(CnnTskColl, CnnTskColl.ConnID)
      End SyncLock
      Return True

    Catch ex As Exception
      Return False

    End Try
  End Function

  ''' <summary>
  ''' With RunAsynch False the call blocks inside DoWork until Stop is called from another thread,
  ''' and then returns True.
  ''' </summary>
  Public Function Start(ByVal RunAsynch As Boolean) As Boolean
    Try
      If Me.IsDisposed = True Then
        Return False
      End If

      ' Sets the default result; the early exits below override it with False.
      Start = True
      If Me.IsWorking = True Then
        _Logger.AddTraceEntry("KsDx2TskMultiplexer.Start: Multiplexer allready running")
        Return False
      End If

      If RunAsynch = False Then

        _AbortWork = False
        DoWork()

      Else
        '/ ########################################################################
        '/ ###
        '/ ### Code below only for asynch execution of module
        '/ ###
        '/ ########################################################################
        If Not _MyThread Is Nothing Then
          ' A leftover thread that is dead or stopped is simply discarded; a live one must first
          ' be stopped within 500 ms.
          If _MyThread.IsAlive = False Then
            _MyThread = Nothing

          ElseIf (_MyThread.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Then
            _MyThread = Nothing

          Else
            'Thread still running
            _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Start: An old thread is still running. Try to abort by calling ""Stop""-Method")

            If Me.Stop(500) = False Then
              _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Start: Can't stop old thread!")
              Return False
            Else
              _MyThread = Nothing
            End If
          End If
        End If

        _AbortWork = False
        _MyThread = New Threading.Thread(AddressOf Me.DoWork)
        ' Marked as a background thread so the loop does not keep the process alive.
        _MyThread.IsBackground = True
        _MyThread.Start()

        _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Start: Multiplexer started successfully in asynchron mode")
      End If

    Catch ex As Exception
      _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2TskMultiplexer.Start: "))
      Return False

    End Try
  End Function


  ''' <summary>
  ''' Returns False only when an exception occurs or the thread is still not stopped after the abort
  ''' attempt; an already disposed instance returns True at once.
  ''' </summary>
  Public Function [Stop](ByVal WaitTime As Integer) As Boolean
    Try
      If Me.IsDisposed = True Then
        Return True
      End If
      [Stop] = True

      Dim _TmStart As Date = Now()
      _AbortWork = True
      ' Polls every 5 ms; for example, a WaitTime of 500 allows roughly 100 checks before falling
      ' back to aborting.
      Do
        Threading.Thread.Sleep(5)
      Loop Until IsWorking = False Or Now.Subtract(_TmStart).TotalMilliseconds > WaitTime

      If IsWorking = True Then
        _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Stop: Multiplexer not stopped after " & WaitTime.ToString & " ms")

        If Not _MyThread Is Nothing Then
          _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Stop: Try to abort thread")
          Try
            _TmStart = Now()
            ' The second wait also lasts up to WaitTime, so a full Stop can take about twice
            ' WaitTime.
            _MyThread.Abort()
            Do
              Threading.Thread.Sleep(5)
            Loop Until Now.Subtract(_TmStart).TotalMilliseconds > WaitTime Or (_MyThread.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped

            If (_MyThread.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Then
              _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Stop: Mulitplexer STOPPED by abort thread!")
              _MyThread = Nothing

            Else
              _Logger.AddTraceEntry("KsDx2TskMultiplexer.Stop: Mulitplexer NOT(!) stopped. Abort thread FAILED!")
              _MyThread = Nothing
              Return False

            End If

          Catch ex As Exception
            _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Stop: Abort thread failed with exception -> " & KsDx2Helpers.GetErrMsgToLine(ex))
            Return False
          End Try
        End If

      Else
        _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.Stop: Multiplexer STOPPED!")

      End If

    Catch ex As Exception
      _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2TskMultiplexer.Stop: "))
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Each pass locks the whole registry and then each connection collection in turn. At most one
  ''' normal task and one proxy task per connection are dispatched per pass, and only when a factory
  ''' supplies a free worker. Otherwise the task stays queued for a later pass.
  ''' </summary>
  Protected Overridable Sub DoWork()
    Try

      Dim _ToDo As KsDx2TaskObjCollection
      Dim _WorkerFree As Collection
      Dim _Worker As IKsDx2Worker

      _IsWorking = True

      Do While _AbortWork = False

        SyncLock _TskColl

          Try
            For Each _ToDo In _TskColl
              SyncLock _ToDo
                ' Despite its name, this collects the IDs of expired tasks for this connection.
                ' They are removed after the enumeration because removing items inside For Each
                ' would break the enumerator.
                _WorkerFree = New Collection

                Try
                  Try
                    If _ToDo.HasTaskToHandle = True Then
                      _Worker = Nothing
                      ' On True the factory has filled the passed-in variable with a worker, which
                      ' then receives the task object and is started.
                      If _WorkerFactory.GetNextFreeWorker(_Worker) = True Then
                        _Worker.TaskObject = _ToDo.GetTskObjToHandle
                        _Worker.HasExtraThread = True
                        _Worker.StartWork()
                      End If
                    End If
                  Catch ex As Exception
                    _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.DoWork: " & KsDx2Helpers.GetErrMsgToLine(ex))

                  End Try


                  If Not _PrxWorkerFactory Is Nothing Then
                    Try
                      If _ToDo.HasProxyTaskToHandle = True Then
                        _Worker = Nothing
                        If _PrxWorkerFactory.GetNextFreeWorker(_Worker) = True Then
                          _Worker.TaskObjectProxy = _ToDo.GetProxyTskObjToHandle
                          _Worker.HasExtraThread = True
                          _Worker.StartWork()
                        End If
                      End If
                    Catch ex As Exception
                      _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.DoWork: " & KsDx2Helpers.GetErrMsgToLine(ex))

                    End Try
                  End If


                  '*** evtl alte Tasks wegräumen
                  Dim _TaskInfo As KsDx2TaskObj
                  Dim _RmCnt As Integer

                  For Each _TaskInfo In _ToDo
                    _RmCnt = _TaskInfo.RemainValidSeconds
                    ' A task counts as expired once its remaining validity reaches 0 or below.
                    If _TaskInfo.RemainValidSeconds < 1 Then   'Time out
                      _WorkerFree.Add(_TaskInfo.TaskInfo.TaskID)
                    End If
                  Next

                  Dim _RmTskId As String
                  '*** falls vorhanden alte Tasks entfernen
                  For Each _RmTskId In _WorkerFree
                    Try
                      _ToDo.Remove(_RmTskId)
                    Catch ex As Exception
                      _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.DoWork: " & KsDx2Helpers.GetErrMsgToLine(ex))
                    End Try
                  Next

                Catch ex As Exception
                  _Logger.AddTraceEntryDx2("KsDx2TskMultiplexer.DoWork: " & KsDx2Helpers.GetErrMsgToLine(ex))

                End Try

              End SyncLock

            Next
          Catch ex As Exception
          End Try

        End SyncLock

        ' The short pause between passes releases the registry lock so AddConnTskColl can get in.
        System.Threading.Thread.Sleep(5)
      Loop

    Catch ex As Exception
      _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2TskMultiplexer.DoWork: "))
      Exit Sub

    Finally
      ' Cleared even when the loop exits through an exception, so Stop's wait loop can end.
      _IsWorking = False

    End Try
  End Sub


#Region " IDisposable Support "

  Private _disposedValue As Boolean = False

  Public ReadOnly Property IsDisposed() As Boolean
    Get
      Return _disposedValue
    End Get
  End Property


  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Only the first call does any work; later calls just set the flag again.
    If Not Me._disposedValue Then
      If disposing Then
      End If

      ' Stop must run before the flag is set, because Stop returns immediately once IsDisposed is
      ' True.
      Me.Stop(500)

    End If
    Me._disposedValue = True
  End Sub


  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub


#End Region

End Class
End Namespace
