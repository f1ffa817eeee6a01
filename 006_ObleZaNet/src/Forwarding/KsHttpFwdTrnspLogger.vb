' Queues text lines from callers and writes them on one background thread into a daily text file,
' named by the UTC date, inside the directory set through LogDir. AddLogData adds entries to a
' shared queue under a lock. The worker DoWork empties the queue in batches, opens the stream when
' it is closed, and closes and reopens it when the UTC date changes. LogDir must be set before
' Start succeeds. Stop and Dispose raise a flag, wait for the worker to clear _MyThread, and abort
' the worker after one second. Errors and traces go to the wrapped server logger.
Option Strict On
Option Explicit On
Option Infer Off


Imports ObleZa.Common20.Logging.Server

Namespace Forwarding


  Friend Class KsHttpFwdTrnspLogger
  Implements IDisposable

#Region "Member"

  ''' <summary>
  ''' Used by LogStreamOpen to join the directory path and the daily file name.
  ''' </summary>
  Private _DirSep As String = IO.Path.DirectorySeparatorChar
  Private _MyThread As Threading.Thread
  ''' <summary>
  ''' The worker loop ends when this is set. Stop and Dispose set it, and the worker clears it on
  ''' exit unless disposal is under way, so Start can run again.
  ''' </summary>
  Private _StopWork As Boolean
  ''' <summary>
  ''' Shared by AddLogData callers and the worker thread. Every enqueue and dequeue happens inside
  ''' SyncLock on the queue itself.
  ''' </summary>
  Private _LogQueue As New Generic.Queue(Of String)
  Private _Logger As New KsSvrLogWrapper
  Private _Enc As New Text.UTF8Encoding
  Private _ProtTrnsDir As IO.DirectoryInfo = Nothing
  Private _ProtStrm As IO.StreamWriter = Nothing
  ''' <summary>
  ''' UTC date of the file currently open. DoWork compares it with today's UTC date to detect a day
  ''' change.
  ''' </summary>
  Private _ProtDate As Date = Date.UtcNow.Date
  ''' <summary>
  ''' Number of open attempts LogStreamOpen makes. The LogOpenTries setter keeps it at 1 or more.
  ''' </summary>
  Private _OpenTrys As Int32 = 5

#End Region

#Region "construct"

  Friend Sub New()
   MyBase.New()
  End Sub

  Friend Sub New(ByVal LogEng As KsSvrLoggerBase)
   MyBase.New()
   _Logger.Logger = LogEng
  End Sub

#End Region 'construct

#Region "Properties"

  Friend Property LogDir() As IO.DirectoryInfo
   Get
    Return _ProtTrnsDir
   End Get
   Set(ByVal value As IO.DirectoryInfo)
    ' Stops the worker before the directory is cleared. Start returns False while no directory is
    ' set.
    If value Is Nothing Then
     [Stop]()
     _ProtTrnsDir = Nothing
    Else
     _ProtTrnsDir = value
    End If
   End Set
  End Property

  Friend Property LogEngine() As KsSvrLoggerBase
   Get
    Return _Logger.Logger
   End Get
   Set(ByVal value As KsSvrLoggerBase)
    _Logger.Logger = value
   End Set
  End Property

  Public Property LogOpenTries() As Int32
   Get
    Return _OpenTrys
   End Get
   Set(ByVal value As Int32)
    ' Values below 1 become 1, so 0 or -3 still give LogStreamOpen a single attempt.
    If value < 1 Then value = 1
    _OpenTrys = value
   End Set
  End Property

  Friend ReadOnly Property IsWorking() As Boolean
   Get
    ' True only when a thread exists, has started and has not ended, and no stop or dispose has
    ' been requested.
    Return (Not _MyThread Is Nothing AndAlso (_MyThread.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped)) = 0) And Not (_StopWork Or _disposedValue Or _Disposing)
   End Get
  End Property

  Friend ReadOnly Property DoDispose() As Boolean
   Get
    Return _disposedValue Or _Disposing
   End Get
  End Property

#End Region

#Region "public_methods"

  ''' <summary>
  ''' Returns True when a worker is started or already running. Returns False when disposed, while a
  ''' stop is pending, without a directory, or when starting the thread throws. An existing
  ''' _MyThread short-circuits, so only one worker is ever created.
  ''' </summary>
  Friend Function Start() As Boolean
   Try
    Start = True
    If _disposedValue Or _Disposing Or _StopWork Or _ProtTrnsDir Is Nothing Then Return False
    If Not _MyThread Is Nothing Then Return True
    _MyThread = New Threading.Thread(AddressOf DoWork)
    With _MyThread
     ' A background thread does not keep the process alive at shutdown.
     .IsBackground = True
     .Name = "FwdTrnspLog"
     .Start()
    End With
   Catch ex As Exception
    _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.Start")
    Return False
   End Try
  End Function

  ''' <summary>
  ''' Sets the stop flag and polls every 10 ms, for up to one second, for the worker to clear
  ''' _MyThread. If the worker is still there, it aborts the thread and waits one more second. The
  ''' result tells whether the reference was cleared; with nothing to stop it returns True.
  ''' </summary>
  Friend Function [Stop]() As Boolean
   Try
    [Stop] = True
    If _disposedValue Or _Disposing Or _StopWork Or _MyThread Is Nothing Then Return True
    _StopWork = True
    Dim tDate As Date = Date.UtcNow
    Dim tTimeOut As Boolean = False
    Do
     tTimeOut = Date.UtcNow.Subtract(tDate).TotalMilliseconds > 1000
     Threading.Thread.Sleep(10)
    Loop Until _MyThread Is Nothing Or tTimeOut
    If Not _MyThread Is Nothing And tTimeOut Then
     _MyThread.Abort()
     tDate = Date.UtcNow
     tTimeOut = False
     Do
      tTimeOut = Date.UtcNow.Subtract(tDate).TotalMilliseconds > 1000
      Threading.Thread.Sleep(10)
     Loop Until _MyThread Is Nothing Or tTimeOut
    End If
    Return _MyThread Is Nothing
   Catch ex As Exception
    _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.Stop")
    Return False
   End Try
  End Function

  ''' <summary>
  ''' Synchronized serialises callers on the instance. The queue lock is still needed because the
  ''' worker locks only the queue.
  ''' </summary>
  <Runtime.CompilerServices.MethodImplAttribute(Runtime.CompilerServices.MethodImplOptions.Synchronized)> Friend Function AddLogData(ByVal LogEntry As String) As Boolean
   Try
    AddLogData = True
    ' Concatenation turns Nothing into an empty string, so null and empty entries are both dropped
    ' with a True result.
    LogEntry = String.Empty & LogEntry
    If String.IsNullOrEmpty(LogEntry) Then Return True
    SyncLock _LogQueue
     _LogQueue.Enqueue(LogEntry)
    End SyncLock
   Catch ex As Exception
    _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.Dispose")
    Return False
   End Try
  End Function

#End Region

#Region "private_methods"

  Private Sub DoWork()
   Try
    Do
     If _LogQueue.Count > 0 Then
      Dim tWrCnt As Int32 = 0
      ' On a UTC day change the stream is closed, the worker waits about 200 ms, and LogStreamOpen
      ' reopens the stream under the new date's file name.
      If _ProtDate <> Date.UtcNow.Date Then
       LogStreamClose()
       Dim tOut As Date = Date.UtcNow
       Do
        Threading.Thread.Sleep(20)
       Loop Until Date.UtcNow.Subtract(tOut).TotalMilliseconds > 200
       _Logger.AddEntryTrace("Will open transport-log (day-change)!", "KsHttpFwdTrnspLogger.DoWork")
       LogStreamOpen()
      ElseIf _ProtStrm Is Nothing Then
       _Logger.AddEntryTrace("Will open transport-log (log is closed)!", "KsHttpFwdTrnspLogger.DoWork")
       LogStreamOpen()
      End If
      ' While a batch is written, the queue lock is held, so AddLogData callers wait for that
      ' batch to finish.
      SyncLock _LogQueue
       ' At most 10 lines go out per pass, so the date check runs between batches. If the stream
       ' could not be opened, entries stay queued and the next pass tries again.
       Do While _LogQueue.Count > 0 And tWrCnt < 10 And Not _ProtStrm Is Nothing And Not (_disposedValue Or _Disposing Or _StopWork)
        tWrCnt += 1
        SyncLock _ProtStrm
         _ProtStrm.WriteLine(_LogQueue.Dequeue())
         ' Flushing after every line puts each entry in the file before the next one is written.
         _ProtStrm.Flush()
        End SyncLock
       Loop
      End SyncLock
     Else
      Threading.Thread.Sleep(10)
     End If
    Loop Until _StopWork Or _disposedValue Or _Disposing
   Catch ex As Exception
    _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.DoWork")
    ' An abort from Stop or Dispose is reset, so the lines below still clear the thread reference.
    If TypeOf ex Is Threading.ThreadAbortException Then Threading.Thread.ResetAbort()
   Finally
    LogStreamClose()
   End Try
   ' Start refuses to run while _StopWork is set, so a restart attempted before this line returns
   ' False.
   If Not (_disposedValue Or _Disposing) Then _StopWork = False
   ' Stop and Dispose poll for this reference to become Nothing.
   _MyThread = Nothing
  End Sub

  ''' <summary>
  ''' Each flush, close and dispose step has its own Try, so one failure does not skip the rest. If
  ''' the base stream cannot write, none of the steps run and _ProtStrm stays set, which the Finally
  ''' block reports.
  ''' </summary>
  Private Function LogStreamClose() As Boolean
   Try
    LogStreamClose = True
    If Not _ProtStrm Is Nothing Then
     If _ProtStrm.BaseStream.CanWrite Then
      Try
       _ProtStrm.Flush()
      Catch ex As Exception
       _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose[Flush]")
      End Try
      Try
       _ProtStrm.BaseStream.Flush()
      Catch ex As Exception
       _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose[Flush BS]")
      End Try
      Try
       _ProtStrm.Close()
      Catch ex As Exception
       _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose[Close]")
      End Try
      Try
       If Not _ProtStrm.BaseStream Is Nothing Then _ProtStrm.BaseStream.Close()
      Catch ex As Exception
       _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose[Close BS]")
      End Try
      Try
       _ProtStrm.Dispose()
      Catch ex As Exception
       _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose[Dispose]")
      End Try
      Try
       If Not _ProtStrm.BaseStream Is Nothing Then _ProtStrm.BaseStream.Dispose()
      Catch ex As Exception
       _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose[Dispose BS]")
      End Try
      _ProtStrm = Nothing
     End If
    End If
   Catch ex As Exception
    _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamClose")
    Return False
   Finally
    If LogStreamClose Then
     If Not _ProtStrm Is Nothing Then _Logger.AddEntryErr("Closing transportlog failed. Stream still open!")
    End If
   End Try
  End Function

  ''' <summary>
  ''' Returns True without opening anything during disposal. Otherwise it returns True when a stream
  ''' was opened. Any existing stream is closed first, followed by a 200 ms pause.
  ''' </summary>
  Private Function LogStreamOpen() As Boolean
   Try
    LogStreamOpen = True
    If _disposedValue Or _Disposing Then Return True
    If Not _ProtStrm Is Nothing Then
     _Logger.AddEntryTrace("Will close stream before reopen!", "KsHttpFwdTrnspLogger.LogStreamOpen")
     LogStreamClose()
     Dim tOut As Date = Date.UtcNow
     Do
      Threading.Thread.Sleep(20)
     Loop Until Date.UtcNow.Subtract(tOut).TotalMilliseconds > 200
    End If
    If (_ProtTrnsDir Is Nothing) Then
     _Logger.AddEntryWarn("No valid transport-log-directory!", "KsHttpFwdTrnspLogger.LogStreamOpen")
     Return False
    End If
    If _ProtDate <> Date.UtcNow.Date Then _ProtDate = Date.UtcNow.Date
    ' The file name is the year, month and day joined by underscores, followed by _LOG.TXT.
    Dim tFile As IO.FileInfo = New IO.FileInfo(_ProtTrnsDir.FullName & _DirSep & _ProtDate.ToString("yyyy_MM_dd_LOG.TXT"))
    With tFile
     If Not tFile.Directory.Exists Then
      tFile.Directory.Create()
      tFile.Refresh()
     End If
     Dim tTry As Int32 = _OpenTrys
     ' With the default of 5 tries, failures 1 to 4 log "try n of 5" and wait 200 ms. A failure on
     ' the fifth try is rethrown to the outer Catch, which returns False.
     Do While tTry > 0 And _ProtStrm Is Nothing
      tTry -= 1
      Try
       .Refresh()
       ' Append keeps earlier lines of the same day. FileShare.Read lets other processes read the
       ' file while it is open.
       _ProtStrm = New IO.StreamWriter(.Open(IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.Read), New Text.UTF8Encoding)
      Catch ex As Exception
       If tTry < 1 Then Throw ex
       _Logger.AddEntryWarn("Can not open log (try " & (_OpenTrys - tTry).ToString & " of " & _OpenTrys.ToString & ")", "KsHttpFwdTrnspLogger.LogStreamOpen")
       Dim tOut As Date = Date.UtcNow
       Do
        Threading.Thread.Sleep(20)
       Loop Until Date.UtcNow.Subtract(tOut).TotalMilliseconds > 200
      End Try
     Loop
    End With
   Catch ex As Exception
    _Logger.AddEntryErr(ex, "KsHttpFwdTrnspLogger.LogStreamOpen")
    Return False
   Finally
    If Not LogStreamOpen Then
     If _ProtStrm Is Nothing And Not (_Disposing Or _disposedValue) Then _Logger.AddEntryWarn("Could not open transport-log!", "KsHttpFwdTrnspLogger.LogStreamOpen")
     If Not _ProtStrm Is Nothing Then _Logger.AddEntryWarn("Open transport-log, failed, stream is (already) existing!", "KsHttpFwdTrnspLogger.LogStreamOpen")
    End If
   End Try
  End Function

#End Region

#Region "IDisposable-Implementierung"
  ''' <summary>
  ''' _Disposing is set when Dispose begins and _disposedValue when it ends. Start, the worker loop
  ''' and IsWorking all check both flags.
  ''' </summary>
  Private _disposedValue As Boolean = False
  Private _Disposing As Boolean = False

  ' Ressourcen bereinigen
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
   ' Set first so the worker loop exits and Start refuses while Dispose waits.
   _Disposing = True
   If Not _disposedValue Then
    Dim tStart As Date = Date.UtcNow
    If disposing Then
     ' Bereinigungsrelevante Member aufräumen
    End If
    ' Uses the same stop sequence as Stop: signal, wait one second, abort, then wait one second
    ' more.
    If Not _MyThread Is Nothing Then
     Try
      _StopWork = True
      Dim tOut As Date = Date.UtcNow
      Do
       Threading.Thread.Sleep(10)
      Loop Until _MyThread Is Nothing OrElse Date.UtcNow.Subtract(tOut).TotalMilliseconds > 1000
      If Not _MyThread Is Nothing Then
       _Logger.AddEntryWarn("Can't stop thread after 1 second! Try to abort!", "KsHttpFwdTrnspLogger.Dispose")
       Try
        _MyThread.Abort()
        tOut = Date.UtcNow
        Do
         Threading.Thread.Sleep(10)
        Loop Until _MyThread Is Nothing OrElse Date.UtcNow.Subtract(tOut).TotalMilliseconds > 1000
        If _MyThread Is Nothing Then
         _Logger.AddEntryTrace("Connection stopped at second try!", "KsHttpFwdTrnspLogger.Dispose")
        Else
         _Logger.AddEntryWarn("Not able to stop connection at second try (abort!)!", "KsHttpFwdTrnspLogger.Dispose")
        End If
       Catch ex2 As Exception
        _Logger.AddEntryErr(ex2, 0, "KsHttpFwdTrnspLogger.Dispose.StopThread2", True)
       End Try
      Else
       _Logger.AddEntryTrace("connection stopped!", "KsHttpFwdTrnspLogger.Dispose")
      End If
     Catch ex As Exception
      _Logger.AddEntryErr(ex, 0, "KsHttpFwdTrnspLogger.Dispose.StopThread", True)
     End Try
    End If
    ' Closes the stream in case the worker did not reach its Finally block.
    LogStreamClose()
    _Logger.AddEntryTime(tStart, Date.UtcNow, Me.GetType.Name, "KsHttpFwdTrnspLogger.Dispose", True)
   End If

   _disposedValue = True

  End Sub

#Region " IDisposable Support "
  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
   ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
   Dispose(True)
   GC.SuppressFinalize(Me)
  End Sub

  Public ReadOnly Property IsDisposed() As Boolean
   Get
    Return _disposedValue
   End Get
  End Property
#End Region

#End Region

 End Class

End Namespace
