' Base for running a derived class's DoWork either on its own thread or on the caller's thread,
' chosen at construction. Start runs DoWork directly or through StartTask on the thread, and
' brackets it with the IsCompleted flag. When a log file name is set, it also writes START and
' ENDE lines. Stop aborts the thread and logs an Abbord line. FireNotifyEvent hands _xChgeObj to
' an injected KsSvrThreadNotifyEventClass and takes back the object the handlers left. WriteLog
' adds detail lines to the same file, but only while DetailedLog is on.
Imports System.Threading
Imports System.Threading.Thread
Imports System.IO
Imports System.Text

Public MustInherit Class KsSvrThreadWrapperBase

    ' HINWEIS: Wenn ein Wrap in einem extra Thread ausgeführt werden soll, muss es hier erzeut werden. In der Funktion Start wird dann
    '          der Task gestartet. Läuft er Synchron in der letzten Task, wird einfach DoWork ausgeführt
    Private MyThread As Thread

    ''' <summary>
    ''' False until DoWork returns. Stop also sets it True, and IsCompleted reads it.
    ''' </summary>
    Private _BooWorkIsDone As Boolean = False
    Private _WorkDoneAt As Date

    ' Job wird in eiegenem Thread ausgeführt
    Private _BooAsExtraThread As Boolean = True
    Private _ThreadLogFileName As String = String.Empty
    Private _DetailedLog As Boolean = False

    ''' <summary>
    ''' The thread is created here but started only in Start. Without a name it gets a GUID, so log
    ''' lines from different runs can be told apart.
    ''' </summary>
    Sub New(ByVal ThreadLogFileName As String)
        _ThreadLogFileName = (String.Empty & ThreadLogFileName).Trim()
        If _BooAsExtraThread = True Then
            MyThread = New Thread(AddressOf StartTask)
            MyThread.Name = Guid.NewGuid.ToString()
        End If
    End Sub

    ''' <summary>
    ''' With AsExtraThread False, no thread object exists, and the thread members below skip their
    ''' work or fall back.
    ''' </summary>
    Sub New(ByVal AsExtraThread As Boolean, ByVal ThreadLogFileName As String)
        _ThreadLogFileName = (String.Empty & ThreadLogFileName).Trim()
        _BooAsExtraThread = AsExtraThread
        If _BooAsExtraThread = True Then
            MyThread = New Thread(AddressOf StartTask)
            MyThread.Name = Guid.NewGuid.ToString()
        End If
    End Sub

    ''' <summary>
    ''' A name that is Nothing or only blanks trims to length 0 and falls back to a GUID.
    ''' </summary>
    Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String)
        _ThreadLogFileName = (String.Empty & ThreadLogFileName).Trim()
        If _BooAsExtraThread = True Then
            MyThread = New Thread(AddressOf StartTask)
            If (String.Empty & ThreadName).Trim().Length > 0 Then
                MyThread.Name = (String.Empty & ThreadName).Trim()
            Else
                MyThread.Name = Guid.NewGuid.ToString()
            End If
        End If
    End Sub

    Sub New(ByVal AsExtraThread As Boolean, ByVal ThreadName As String, ByVal ThreadLogFileName As String)
        ' The mode is set before the check below, so passing False leaves MyThread as Nothing.
        _BooAsExtraThread = AsExtraThread
        _ThreadLogFileName = (String.Empty & ThreadLogFileName).Trim()
        If _BooAsExtraThread = True Then
            MyThread = New Thread(AddressOf StartTask)
            If (String.Empty & ThreadName).Trim().Length > 0 Then
                MyThread.Name = (String.Empty & ThreadName).Trim()
            Else
                MyThread.Name = Guid.NewGuid.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' In synchronous mode there is no thread, so this reads False.
    ''' </summary>
    Protected ReadOnly Property IsBackgroundThread() As Boolean
        Get
            If (Not MyThread Is Nothing) Then
                IsBackgroundThread = (MyThread.IsBackground = True)
            Else
                IsBackgroundThread = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' In synchronous mode this always reports Unstarted, even while DoWork runs.
    ''' </summary>
    Protected ReadOnly Property ThreadState() As Threading.ThreadState
        Get
            If (Not MyThread Is Nothing) Then
                ThreadState = (MyThread.ThreadState)
            Else
                ThreadState = (Threading.ThreadState.Unstarted)
            End If
        End Get
    End Property

    Public ReadOnly Property WorkDoneAt() As Date
        Get
            WorkDoneAt = _WorkDoneAt
        End Get
    End Property

    Public Property DetailedLog() As Boolean
        Get
            Return _DetailedLog
        End Get
        Set(ByVal Val As Boolean)
            _DetailedLog = Val
        End Set
    End Property

    Protected Sub ThreadSleep(ByVal Interval As Integer)
        ' In synchronous mode the sleep is skipped, so a polling loop in DoWork runs without pause
        ' on the caller's thread.
        If _BooAsExtraThread = True Then
            Thread.Sleep(Interval)
        End If
    End Sub

    Protected Sub ThreadInterupt()
        ' On the thread, DoWork receives a ThreadInterruptedException at its next blocking wait.
        ' StartTask does not catch it, so DoWork has to handle it itself. In synchronous mode this
        ' does nothing.
        If _BooAsExtraThread = True Then
            MyThread.Interrupt()
        End If
    End Sub

    ''' <summary>
    ''' In synchronous mode there is no MyThread, and the name of the calling thread is given.
    ''' </summary>
    Protected ReadOnly Property ThreadName() As String
        Get
            ' In synchronous mode the log lines carry the caller's thread name, which is Nothing
            ' for an unnamed thread, leaving only the prefix.
            If MyThread Is Nothing Then
                ThreadName = Thread.CurrentThread.Name
            Else
                ThreadName = (MyThread.Name)
            End If
        End Get
    End Property

    ' Methode: Neuer Taks starten
    Overridable Sub Start()
        ' A Thread starts only once, so a second Start in threaded mode throws
        ' ThreadStateException. In synchronous mode, DoWork runs again on each call. This overload
        ' writes no log lines in synchronous mode, unlike Start(Boolean).
        If _BooAsExtraThread = True Then
            MyThread.Start()
        Else
            _BooWorkIsDone = False
            DoWork()
            _BooWorkIsDone = True
        End If
    End Sub

    Overridable Sub Start(ByVal AsBackgroundThread As Boolean)
        If _BooAsExtraThread = True Then
            ' IsBackground has to be set before Start. A background thread does not keep the
            ' process alive.
            MyThread.IsBackground = AsBackgroundThread
            ' StartTask writes the START line.
            MyThread.Start()
        Else
            _BooWorkIsDone = False
            ThreadLog(True, False)
            DoWork()
            _BooWorkIsDone = True
            ThreadLog(False, False)
        End If
    End Sub

    Overridable Sub [Stop]()
        ' In synchronous mode Stop does nothing. A thread aborted inside DoWork never reaches the
        ' ENDE line in StartTask, so its log shows START and then Abbord. Abort does not wait for
        ' the thread to end, yet IsCompleted reads True right away.
        If _BooAsExtraThread = True Then
            MyThread.Abort()
            ThreadLog(False, True)
            _BooWorkIsDone = True
        End If
    End Sub

    ReadOnly Property IsCompleted() As Boolean
        Get
            Return _BooWorkIsDone
        End Get
    End Property

    ReadOnly Property IsExtraThread() As Boolean
        Get
            Return _BooAsExtraThread
        End Get
    End Property

    Public Property ThreadLogFileName() As String
        Get
            Return _ThreadLogFileName
        End Get
        Set(ByVal Val As String)
            _ThreadLogFileName = (String.Empty & Val).Trim()
        End Set
    End Property

    ' Methode zur Vorbereitung des Starts im Host-Thraed
    Protected MustOverride Sub DoWork()

    ''' <summary>
    ''' A derived DoWork sets _xChgeObj before calling FireNotifyEvent and reads the possibly
    ''' replaced object afterwards.
    ''' </summary>
    Protected _NotifyClass As KsSvrThreadNotifyEventClass
    Protected _xChgeObj As Object

    ''' <summary>
    ''' Set this before Start. Without it, FireNotifyEvent returns False and does nothing.
    ''' </summary>
    Overridable WriteOnly Property NotifyClass() As KsSvrThreadNotifyEventClass
        Set(ByVal value As KsSvrThreadNotifyEventClass)
            _NotifyClass = value
        End Set
    End Property

    ''' <summary>
    ''' The flag is cleared before the START line and set only after the ENDE line. A poller that
    ''' sees IsCompleted True therefore finds ENDE already written.
    ''' </summary>
    Private Sub StartTask()
        _BooWorkIsDone = False
        ThreadLog(True, False)
        DoWork()
        ThreadLog(False, False)
        _BooWorkIsDone = True
    End Sub

    ''' <summary>
    ''' The result is assigned only on success. If no notify class is set or FireEvent fails, it
    ''' returns False and _xChgeObj keeps its value.
    ''' </summary>
    Protected Overridable Function FireNotifyEvent() As Boolean
        If (Not _NotifyClass Is Nothing) Then
            ' In synchronous mode there is no MyThread, and the thread name stays unset.
            If (Not MyThread Is Nothing) Then
                _NotifyClass.ThreadName = (MyThread.Name)
            End If
            _NotifyClass.ObjectOfThread = (_xChgeObj)
            If (_NotifyClass.FireEvent = True) Then
                FireNotifyEvent = True
                _xChgeObj = (_NotifyClass.ObjectOfThread)
            End If
        End If
    End Function

    ''' <summary>
    ''' An empty file name turns logging off. A missing directory is created, a new file is started
    ''' through CreateText, and an existing one is appended to. Any IO error is swallowed.
    ''' </summary>
    Private Sub ThreadLog(ByVal Start As Boolean, ByVal Abborded As Boolean)
        If (String.Empty & _ThreadLogFileName).Trim().Length = 0 Then
            Exit Sub
        End If
        Dim LogFileI As FileInfo
        Dim LogFileStrWri As StreamWriter
        Dim LogStr As String
        Try
            LogFileI = New FileInfo(_ThreadLogFileName)
            LogFileStrWri = Nothing
            If LogFileI.Exists() = False Then
                If LogFileI.Directory.Exists() = False Then
                    LogFileI.Directory.Create()
                End If
                LogFileStrWri = LogFileI.CreateText()
            Else
                LogFileStrWri = New StreamWriter(New FileStream(_ThreadLogFileName, FileMode.Append))
            End If
            ' In a custom format, / is the current culture's date separator, so the stamp may show
            ' other separators under other cultures.
            LogStr = Now.ToString("dd/MM/yyyy HH:mm:ss.ffff")
            If Start = True Then
                LogStr &= "---> START:  " & ThreadName()
            Else
                If Abborded = True Then
                    LogStr &= "---> Abbord: " & ThreadName()
                Else
                    LogStr &= "---> ENDE:   " & ThreadName()
                End If
            End If
            LogFileStrWri.WriteLine(LogStr)
            LogFileStrWri.Flush()
            LogFileStrWri.Close()

        Catch ex As Exception

        End Try
    End Sub

    '=== WriteLog ==========================================================
    Protected Sub WriteLog(ByVal Text As String)
        Dim Stream As FileStream = Nothing
        Dim StreamWriter As StreamWriter = Nothing
        Try
            ' Detail lines need DetailedLog on and a non-empty file name; otherwise nothing is
            ' written.
            If Not _DetailedLog Then
                Exit Sub
            End If
            If String.IsNullOrEmpty(_ThreadLogFileName) Then
                Exit Sub
            End If
            Dim LogFileInf As FileInfo
            LogFileInf = New FileInfo(_ThreadLogFileName)
            If LogFileInf.Exists = False Then
                If LogFileInf.Directory.Exists = False Then
                    LogFileInf.Directory.Create()
                End If
                Stream = New FileStream(_ThreadLogFileName, FileMode.Create)
            Else
                Stream = New FileStream(_ThreadLogFileName, FileMode.Append)
            End If
            StreamWriter = New StreamWriter(Stream, New UTF8Encoding())
            LogFileInf = Nothing
            ' The escaped characters add a literal " -> " after a two-digit year stamp, unlike
            ' ThreadLog's four-digit year and "--->" prefix.
            Text = Now.ToString("dd/MM/yy HH:mm:ss.fff\ \-\>\ ") & Text
            StreamWriter.WriteLine(Text)
        Catch ex As Exception

        Finally
            ' Each cleanup step sits in its own Try/Finally, so a failing Flush still lets Close
            ' and Dispose run.
            If Not StreamWriter Is Nothing Then
                Try
                    StreamWriter.Flush()
                Finally
                    Try
                        StreamWriter.Close()
                    Finally
                        Try
                            StreamWriter.Dispose()
                        Finally
                            StreamWriter = Nothing
                        End Try
                    End Try
                End Try
            End If
            ' Closing the writer already closes the stream, so CanWrite is False and only Dispose
            ' runs. This branch matters when the writer was never built, for example when creating
            ' the StreamWriter failed.
            If Not Stream Is Nothing Then
                Try
                    If Stream.CanWrite Then
                        Try
                            Stream.Flush()
                        Finally
                            Try
                                Stream.Close()
                            Catch ex As Exception
                            End Try
                        End Try
                    End If
                Finally
                    Try
                        Stream.Dispose()
                    Finally
                        Stream = Nothing
                    End Try
                End Try
            End If
        End Try

    End Sub

End Class
