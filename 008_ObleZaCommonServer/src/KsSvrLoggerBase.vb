' Buffers log lines in four in-memory queues (traffic, data, user and trace) and writes them on a
' background worker to dated text files. Callers use the protected Add methods to stamp and queue
' entries. DoWork calls HandleData about every 50 ms, and HandleData only writes once
' WriteInterval seconds have passed since the last write. Each write opens the file in append
' mode, drains the queue into it and closes it again. Failures while writing the first three logs
' are queued as trace lines, so they land in the trace file, which is written last in the same
' pass. Stop, Dispose and Kill end the worker, and Stop and Dispose also force one final immediate
' write.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Threading
Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' Every method marked Synchronized takes the lock on this instance. The Add methods and HandleData
''' therefore never touch the queues at the same time, and the nested calls from HandleData into
''' OpenFile, WriteData and CloseFile re-enter a lock the thread already holds.
''' </summary>
Public MustInherit Class KsSvrLoggerBase : Inherits KsSvrThreadWrapperBase : Implements IKsSvrLogger, IDisposable
#Region " Private constants "

    ''' <summary>
    ''' This default timestamp format prefixes every queued entry, and the EntryDateFormat setter
    ''' falls back to it when it rejects a value.
    ''' </summary>
    Private Const cENTRYDATEFORMAT As String = "dd/MM/yyyy HH:mm:ss.fff"
    Private Const cFILEDATEFORMAT As String = "yyyyMMdd\_HH:mm"
    Private Const cFILEEXTENSION As String = ".txt"
    ''' <summary>
    ''' These are the default truncation limits per log kind. A limit of 0 turns truncation off,
    ''' because each Add method truncates only when its limit is greater than 0.
    ''' </summary>
    Private Const cMAXDATAENTRYLEN As Integer = 512
    Private Const cMAXTRACEENTRYLEN As Integer = 256
    Private Const cMAXTRAFICENTRYLEN As Integer = 384
    Private Const cMAXUSERENTRYLEN As Integer = 256
    ''' <summary>
    ''' HandleData writes only after more than this many seconds since the last write. WriteInterval
    ''' keeps the value between 1 and cMAXWRITEINTERVAL.
    ''' </summary>
    Private Const cWRITEINTERVAL As Integer = 5 ' seconds
    Private Const cMAXWRITEINTERVAL As Integer = 300 ' seconds
    ''' <summary>
    ''' The Max…EntryLength setters raise any positive limit up to 128 to this floor, so a positive
    ''' limit can never cut entries shorter than 128 characters.
    ''' </summary>
    Private Const cMINENTRYLEN As Integer = 128

#End Region

#Region " Private members "

    Private _EntryDateFormat As String = cENTRYDATEFORMAT
    Private _FileDateFormat As String = cFILEDATEFORMAT
    Private _FileExtension As String = cFILEEXTENSION
    Private _MaxDataEntryLength As Integer = cMAXDATAENTRYLEN
    Private _MaxTraceEntryLength As Integer = cMAXTRACEENTRYLEN
    Private _MaxTraficEntryLength As Integer = cMAXTRAFICENTRYLEN
    Private _MaxUserEntryLength As Integer = cMAXUSERENTRYLEN
    Private _NewDataLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Daily
    Private _NewTraceLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Daily
    Private _NewTraficLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Daily
    Private _NewUserLogInterval As KshsLoggerFileChangeInterv = KshsLoggerFileChangeInterv.Daily
    ''' <summary>
    ''' Every entry carries this text between the timestamp and the message. It stays
    ''' "&lt;UNKNOWN&gt;" when the single-argument constructor is used.
    ''' </summary>
    Protected _ServerIP As String = "<UNKNOWN>"
    Private _DataLogFile As String = String.Empty
    Private _TraceLogFile As String = String.Empty
    Private _TraficLogFile As String = String.Empty
    Private _UserLogFile As String = String.Empty
    Private _WriteInterval As Integer = cWRITEINTERVAL
    Private _ActualDate As System.DateTime = Now
    ''' <summary>
    ''' This date label sits in the middle of each file name. OpenFile overwrites it on every call,
    ''' so all four logs share it and each call first recomputes it for that log's interval.
    ''' </summary>
    Private _MyDate As String = String.Empty
    ''' <summary>
    ''' These queues are filled by the Add methods and drained by WriteData. Entries stay here until
    ''' a write to their file succeeds.
    ''' </summary>
    Private _QueueTrafic As New Generic.Queue(Of String)
    Private _QueueTrace As New Generic.Queue(Of String)
    Private _QueueData As New Generic.Queue(Of String)
    Private _QueueUser As New Generic.Queue(Of String)
    ''' <summary>
    ''' DoWork checks this flag after each pass. Stop sets it through StopWork.
    ''' </summary>
    Private _Stop As Boolean
    ''' <summary>
    ''' This is the time of the last timed write. It starts at construction, so the first timed
    ''' write happens more than WriteInterval seconds after the object is created.
    ''' </summary>
    Private _LastWork As System.DateTime = Now

#End Region

#Region " Private class "

#End Region

#Region " Constructor "

    ''' <summary>
    ''' This constructor leaves ServerIP at its "&lt;UNKNOWN&gt;" default. The other two
    ''' constructors set it through the property, which turns Nothing into an empty string.
    ''' </summary>
    Public Sub New(ByVal ThreadLogFile As String)

        MyBase.New(ThreadLogFile)

    End Sub

    Public Sub New(ByVal xServerIP As String, ByVal ThreadLogFile As String)

        MyBase.New(ThreadLogFile)
        ServerIP = xServerIP

    End Sub

    Public Sub New(ByVal xServerIP As String, ByVal ThreadName As String, ByVal ThreadLogFile As String)

        MyBase.New(ThreadName, ThreadLogFile)
        ServerIP = xServerIP

    End Sub

#End Region

#Region " Property realization from interface/abstract base class "

    Public Property DataLogFile() As String Implements IKsSvrLogger.DataLogFile
        Get

            Return _DataLogFile

        End Get
        Set(ByVal Value As String)

            ' Concatenating with String.Empty turns Nothing into "" before trimming. An empty name
            ' later makes AddDataLog drop entries and OpenFile return Nothing.
            _DataLogFile = (String.Empty & Value).Trim()

        End Set
    End Property

    Public Property EntryDateFormat() As String Implements IKsSvrLogger.EntryDateFormat
        Get

            Return _EntryDateFormat

        End Get
        Set(ByVal Value As String)

            ' A format is accepted only if formatting the current time with it does not throw.
            ' Blank or rejected values restore the default format instead of keeping the previous
            ' one.
            If (String.Empty & Value).Trim().Length = 0 Then
                _EntryDateFormat = cENTRYDATEFORMAT
            Else
                Dim tmpString2 As String
                Try
                    tmpString2 = Now.ToString(Value.Trim)
                    _EntryDateFormat = Value.Trim
                Catch ex As Exception
                    _EntryDateFormat = cENTRYDATEFORMAT
                End Try
            End If

        End Set
    End Property

    Public Property FileDateFormat() As String Implements IKsSvrLogger.FileDateFormat
        Get

            Return _FileDateFormat

        End Get
        Set(ByVal Value As String)

            ' This uses the same test as EntryDateFormat: try the trimmed format on Now and fall
            ' back to cFILEDATEFORMAT if it is blank or throws.
            If (String.Empty & Value).Trim().Length = 0 Then
                _FileDateFormat = cFILEDATEFORMAT
            Else
                Dim tmpString2 As String
                Try
                    tmpString2 = Now.ToString(Value.Trim)
                    _FileDateFormat = Value.Trim
                Catch ex As Exception
                    _FileDateFormat = cFILEDATEFORMAT
                End Try
            End If

        End Set
    End Property

    Public Property FileExtension() As String Implements IKsSvrLogger.FileExtension
        Get

            Return _FileExtension

        End Get
        Set(ByVal Value As String)

            ' A dot is added when it is missing, so "log" becomes ".log", ".csv" stays as it is,
            ' and blank input becomes ".txt".
            If (String.Empty & Value).Trim().Length = 0 Then
                _FileExtension = cFILEEXTENSION
            ElseIf Not Value.Trim.StartsWith(".") Then
                _FileExtension = "." & Value.Trim
            Else
                _FileExtension = Value.Trim
            End If

        End Set
    End Property

    Public Property MaxDataEntryLength() As Integer Implements IKsSvrLogger.MaxDataEntryLength
        Get

            Return _MaxDataEntryLength

        End Get
        Set(ByVal Value As Integer)

            ' Zero and negative values become 0, which means no truncation, and values from 1 to
            ' 128 become 128. For example, 50 is stored as 128, -5 as 0 and 300 as 300.
            Select Case Value
                Case Is < 1
                    Value = 0
                Case 1 To cMINENTRYLEN
                    Value = cMINENTRYLEN
            End Select
            _MaxDataEntryLength = Value

        End Set
    End Property

    Public Property MaxTraceEntryLength() As Integer Implements IKsSvrLogger.MaxTraceEntryLength
        Get

            Return _MaxTraceEntryLength

        End Get
        Set(ByVal Value As Integer)

            ' This applies the same clamping as MaxDataEntryLength: below 1 gives 0 (unlimited),
            ' and 1 to 128 gives 128.
            Select Case Value
                Case Is < 1
                    Value = 0
                Case 1 To cMINENTRYLEN
                    Value = cMINENTRYLEN
            End Select
            _MaxTraceEntryLength = Value

        End Set
    End Property

    Public Property MaxTraficEntryLength() As Integer Implements IKsSvrLogger.MaxTraficEntryLength
        Get

            Return _MaxTraficEntryLength

        End Get
        Set(ByVal Value As Integer)

            Select Case Value
                Case Is < 1
                    Value = 0
                Case 1 To cMINENTRYLEN
                    Value = cMINENTRYLEN
            End Select
            _MaxTraficEntryLength = Value

        End Set
    End Property

    Public Property MaxUserEntryLength() As Integer Implements IKsSvrLogger.MaxUserEntryLength
        Get

            Return _MaxUserEntryLength

        End Get
        Set(ByVal Value As Integer)

            Select Case Value
                Case Is < 1
                    Value = 0
                Case 1 To cMINENTRYLEN
                    Value = cMINENTRYLEN
            End Select
            _MaxUserEntryLength = Value

        End Set
    End Property

    Public Property NewDataLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewDataLogInterval
        Get

            Return _NewDataLogInterval

        End Get
        Set(ByVal Value As KshsLoggerFileChangeInterv)

            _NewDataLogInterval = Value

        End Set
    End Property

    Public Property NewTraceLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewTraceLogInterval
        Get

            Return _NewTraceLogInterval

        End Get
        Set(ByVal Value As KshsLoggerFileChangeInterv)

            _NewTraceLogInterval = Value

        End Set
    End Property

    Public Property NewTraficLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewTraficLogInterval
        Get

            Return _NewTraficLogInterval

        End Get
        Set(ByVal Value As KshsLoggerFileChangeInterv)

            _NewTraficLogInterval = Value

        End Set
    End Property

    Public Property NewUserLogInterval() As KshsLoggerFileChangeInterv Implements IKsSvrLogger.NewUserLogInterval
        Get

            Return _NewUserLogInterval

        End Get
        Set(ByVal Value As KshsLoggerFileChangeInterv)

            _NewUserLogInterval = Value

        End Set
    End Property

    Public Property ServerIP() As String Implements IKsSvrLogger.ServerIP
        Get

            Return _ServerIP

        End Get
        Set(ByVal Value As String)

            _ServerIP = String.Empty & Value

        End Set
    End Property

    Public Property TraceLogFile() As String Implements IKsSvrLogger.TraceLogFile
        Get

            Return _TraceLogFile

        End Get
        Set(ByVal Value As String)

            _TraceLogFile = String.Empty & Value

        End Set
    End Property

    Public Property TraficLogFile() As String Implements IKsSvrLogger.TraficLogFile
        Get

            Return _TraficLogFile

        End Get
        Set(ByVal Value As String)

            _TraficLogFile = String.Empty & Value

        End Set
    End Property

    Public Property WriteInterval() As Integer Implements IKsSvrLogger.WriteInterval
        Get

            Return _WriteInterval

        End Get
        Set(ByVal Value As Integer)

            ' The value is kept between 1 and 300 seconds. For example, 0 becomes 1, 1000 becomes
            ' 300 and 10 stays 10.
            Select Case Value
                Case Is < 1
                    _WriteInterval = 1
                Case Is > cMAXWRITEINTERVAL
                    _WriteInterval = cMAXWRITEINTERVAL
                Case Else
                    _WriteInterval = Value
            End Select

        End Set
    End Property

    Public Property UserLogFile() As String Implements IKsSvrLogger.UserLogFile
        Get

            Return _UserLogFile

        End Get
        Set(ByVal Value As String)

            _UserLogFile = String.Empty & Value

        End Set
    End Property

#End Region

    ''' <summary>
    ''' This overload passes a temporary exception variable, so the error detail is discarded and
    ''' only Nothing versus a stream tells the caller the outcome.
    ''' </summary>
    Private Function OpenFile(ByVal FileName As String, ByVal NewFileInterval As KshsLoggerFileChangeInterv) As FileStream

        Return OpenFile(FileName, NewFileInterval, New Exception)

    End Function

    ''' <summary>
    ''' Opens FileName plus the current date label plus FileExtension for appending, and returns
    ''' Nothing with the error in Excp on failure. If the file is missing, its folder is created
    ''' first. In both branches the open is tried up to 10 times, with a 50 ms pause between tries,
    ''' which is at most 450 ms of waiting.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function OpenFile(ByVal FileName As String, ByVal NewFileInterval As KshsLoggerFileChangeInterv, ByRef Excp As System.Exception) As FileStream

        Try
            Excp = Nothing

            ' The label comes from KsSvrHelpers for the given interval. A different label yields a
            ' different file name, so a new file begins whenever the label changes.
            Dim tmpNewDateString As String = KsSvrHelpers.GetNewDateString(NewFileInterval)
            If Not (_MyDate.Equals(tmpNewDateString)) Then
                ' Das neue Datum ist anders als das alte „Label“, welches hier verwendet wurde
                _MyDate = tmpNewDateString
            End If

            OpenFile = Nothing

            ' An empty base name means that log is not configured. The result is Nothing with no
            ' exception, which HandleData reports as an open failure.
            If FileName.Length = 0 Then
                ' Filename leer, Abbruch
                OpenFile = Nothing
                Exit Function
            End If

            ' For example, a base name "trace_", a label L and the default extension give
            ' "trace_L.txt".
            Dim tmpFullFileName As String = FileName & _MyDate & FileExtension
            Dim tmpFInfo As New System.IO.FileInfo(tmpFullFileName)
            If tmpFInfo.Exists Then
                ' Die zu öffnende Datei existiert bereits

                ' In einer Schleife versuchen, sie zu öffnen
                Dim counter As Integer = 10
                ' The counter is set to 0 on success to end the loop. On failure it counts down
                ' from 10, and when it reaches 0 the last exception is returned.
                Do
                    Try
                        ' FileShare.None opens the file exclusively, so another process or writer
                        ' holding it makes the open throw and triggers the retry.
                        OpenFile = New FileStream(tmpFullFileName, FileMode.Append, FileAccess.Write, FileShare.None)

                        ' Datei erfolgreich geöffnet!
                        counter = 0

                    Catch ex2 As System.Exception
                        counter -= 1
                        If counter = 0 Then
                            Excp = ex2
                            OpenFile = Nothing
                            Exit Function
                        Else
                            ThreadSleep(50)
                        End If

                    End Try
                Loop Until counter = 0

            Else
                ' Die zu öffnende Datei existiert NICHT -> Datei öffnen, notfalls neu anlegen

                If Not tmpFInfo.Directory.Exists Then
                    ' Falls das „Directory“ (der Ordner) nicht existiert: erzeugen!
                    tmpFInfo.Directory.Create()
                End If

                ' In einer Schleife versuchen, sie zu öffnen
                Dim counter As Integer = 10
                Do
                    Try
                        OpenFile = New FileStream(tmpFullFileName, FileMode.Append, FileAccess.Write, FileShare.None)

                        ' Datei erfolgreich geöffnet!
                        counter = 0

                    Catch ex2 As System.Exception
                        counter -= 1
                        If counter = 0 Then
                            Excp = ex2
                            OpenFile = Nothing
                            Exit Function
                        Else
                            ThreadSleep(50)
                        End If

                    End Try
                Loop Until counter = 0
            End If

        Catch ex3 As System.Exception
            ' Any other error, such as a failed folder creation or an invalid path, ends the call
            ' with Nothing and the exception in Excp.
            Excp = ex3
            OpenFile = Nothing
            Exit Function

        End Try

    End Function

    Private Function CloseFile(ByRef FStream As FileStream) As Boolean

        ' This overload passes a temporary variable, so close errors are not reported to the
        ' caller.
        Return CloseFile(FStream, New Exception)

    End Function

    ''' <summary>
    ''' Flushes, closes and disposes the stream, then sets the caller's variable to Nothing through
    ''' ByRef. The result is False only when Close throws. Errors from Dispose or the reset are put
    ''' into Excp while the result stays True.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function CloseFile(ByRef FStream As FileStream, ByRef Excp As System.Exception) As Boolean

        Try
            Excp = Nothing
            CloseFile = True

            ' A stream that is Nothing counts as already closed, so calling this twice on the same
            ' variable is harmless.
            If FStream Is Nothing Then
                CloseFile = True
                Exit Function
            End If

            ' A failed flush is ignored so that Close is still attempted.
            Try
                FStream.Flush()

            Catch ex As Exception
                ' Error (ignore down here)
            End Try

            ' Close FileStream
            FStream.Close()

            ' Resetting FStream here is what lets HandleData's Finally blocks see Nothing after a
            ' successful close and skip the second close.
            Try
                ' Dispose of FileStream
                FStream.Dispose()

                Try
                    ' Set Object to NULL
                    FStream = Nothing
                Catch ex As Exception
                    Excp = ex
                End Try

            Catch ex As Exception
                Excp = ex
            End Try

        Catch ex As Exception
            Excp = ex
            CloseFile = False
            Exit Function

        End Try

    End Function

    Private Function WriteData(ByRef DataQueue As Queue(Of String), ByRef FStream As FileStream) As Boolean

        ' This overload passes a temporary variable, so the caller sees only the Boolean result.
        Return WriteData(DataQueue, FStream, New Exception)

    End Function

    ''' <summary>
    ''' Writes every queued entry as one UTF-8 line and then flushes the writer and the stream. A
    ''' stream that is Nothing gives False without dequeuing anything, so the entries wait for the
    ''' next pass.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function WriteData(ByRef DataQueue As Queue(Of String), ByRef FStream As FileStream, ByRef Excp As System.Exception) As Boolean

        Try
            WriteData = True
            Excp = Nothing
            If FStream Is Nothing Then
                WriteData = False
                Exit Function
            End If

            ' The writer is flushed but not disposed, so the underlying stream stays open for
            ' CloseFile to close.
            Dim FWriter As New StreamWriter(FStream, New UTF8Encoding())
            ' The queue is drained until empty. Entries added meanwhile by another thread are
            ' included, because the Add methods cannot run while this instance lock is held.
            Do While DataQueue.Count > 0
                FWriter.WriteLine(DataQueue.Dequeue)
            Loop
            ' Alle noch offenen Daten schreiben (und in die Datei pumpen)
            FWriter.Flush()
            FStream.Flush()

        Catch ex As Exception
            ' If an exception occurs midway, entries already dequeued are not put back. Only the
            ' entries not yet dequeued remain for the next attempt.
            Excp = ex
            WriteData = False
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Performs one write pass when the interval has elapsed or WriteImmediate is True. It
    ''' processes traffic, then data, then user, and finally the trace queue. Each section has its
    ''' own Try, so a failure in one log does not stop the others, and the result is False only if
    ''' an exception escapes all of them.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function HandleData(ByVal WriteImmediate As Boolean) As Boolean

        Dim tmpFStream As FileStream = Nothing
        Try
            HandleData = True

            Dim Excp As System.Exception = Nothing
            Dim ErrorMessage As String = String.Empty
            ' For example, with WriteInterval 5 and a pass 5.02 s after _LastWork, the difference
            ' is greater than 5 and the write runs. At 4.9 s the method returns True and does
            ' nothing.
            If Now().Subtract(_LastWork).TotalSeconds > WriteInterval Or WriteImmediate Then
                ' Zeit zum Schreiben der Logdata!!!
                Try
                    ' A file is opened only when there is something to write, so an idle log
                    ' creates no file.
                    If _QueueTrafic.Count > 0 Then
                        tmpFStream = OpenFile(TraficLogFile, NewTraficLogInterval, Excp)
                        ' On an open failure the traffic entries stay queued and an error line
                        ' goes to the trace queue. The trace line is not stamped with time or
                        ' ServerIP, unlike the lines from AddTrace.
                        If (tmpFStream Is Nothing) Or (Excp IsNot Nothing) Then
                            SyncLock _QueueTrace
                                ErrorMessage = String.Empty
                                If Excp IsNot Nothing Then
                                    ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                End If
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Verkehrsdaten-Datei!" & ErrorMessage)
                            End SyncLock
                        Else
                            ' After a successful write, CloseFile sets tmpFStream to Nothing.
                            ' After a failed write the stream stays open until the Finally block
                            ' below closes it.
                            SyncLock tmpFStream
                                If WriteData(_QueueTrafic, tmpFStream, Excp) Then
                                    If Not CloseFile(tmpFStream, Excp) Then
                                        ' Closing failed -> trace log
                                        SyncLock _QueueTrace
                                            ErrorMessage = String.Empty
                                            If Excp IsNot Nothing Then
                                                ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                            End If
                                            _QueueTrace.Enqueue("Verkehrsdatendatei nicht geschlossen!" & ErrorMessage)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrafic
                                        ' Writing failed -> trace log
                                        ErrorMessage = String.Empty
                                        If Excp IsNot Nothing Then
                                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                        End If
                                        _QueueTrace.Enqueue("Fehler beim Schreiben der Verkehrsdaten" & ErrorMessage)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex2 As Exception
                    ' An unexpected exception in this section is only recorded as a trace line.
                    ' The traffic entries remain queued if they were not yet dequeued.
                    SyncLock _QueueTrafic
                        ' Writing failed -> trace log
                        ErrorMessage = String.Empty
                        Excp = ex2
                        If Excp IsNot Nothing Then
                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                        End If
                        _QueueTrace.Enqueue("Fehler beim Schreiben der Verkehrsdaten (ex2)" & ErrorMessage)
                    End SyncLock
                Finally
                    ' This is reached with an open stream only when it was not closed above, for
                    ' example after a failed write. The stream is closed here, and a trace line is
                    ' queued whether or not this close reports an error.
                    If tmpFStream IsNot Nothing Then
                        CloseFile(tmpFStream, Excp)
                        SyncLock _QueueTrafic
                            ErrorMessage = String.Empty
                            If Excp IsNot Nothing Then
                                ErrorMessage = " (Meldung: " & Excp.Message & ")"
                            End If
                            _QueueTrace.Enqueue("Fehler beim Schließen der Verkehrsdaten (ex3)" & ErrorMessage)
                        End SyncLock
                    End If
                End Try

                ' The data log goes through the same open, write, close and error-reporting steps
                ' as the traffic log, using DataLogFile and NewDataLogInterval.
                Try
                    If _QueueData.Count > 0 Then
                        tmpFStream = OpenFile(DataLogFile, NewDataLogInterval, Excp)
                        If (tmpFStream Is Nothing) Or (Excp IsNot Nothing) Then
                            SyncLock _QueueTrace
                                ErrorMessage = String.Empty
                                If Excp IsNot Nothing Then
                                    ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                End If
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Datenlog-Datei!" & ErrorMessage)
                            End SyncLock
                        Else
                            SyncLock tmpFStream
                                If WriteData(_QueueData, tmpFStream, Excp) Then
                                    If Not CloseFile(tmpFStream, Excp) Then
                                        ' Closing failed -> trace log
                                        SyncLock _QueueTrace
                                            ErrorMessage = String.Empty
                                            If Excp IsNot Nothing Then
                                                ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                            End If
                                            _QueueTrace.Enqueue("Datenlog-Datei nicht geschlossen!" & ErrorMessage)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrace
                                        ' Writing failed -> trace log
                                        ErrorMessage = String.Empty
                                        If Excp IsNot Nothing Then
                                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                        End If
                                        _QueueTrace.Enqueue("Fehler beim Schreiben des Datenlogs" & ErrorMessage)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex2 As Exception
                    SyncLock _QueueTrace
                        ' Writing failed -> trace log
                        ErrorMessage = String.Empty
                        Excp = ex2
                        If Excp IsNot Nothing Then
                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                        End If
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Datenlogs (ex2): " & ErrorMessage)
                    End SyncLock
                Finally
                    If tmpFStream IsNot Nothing Then
                        CloseFile(tmpFStream, Excp)
                        ErrorMessage = String.Empty
                        If Excp IsNot Nothing Then
                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                        End If
                        _QueueTrace.Enqueue("Fehler beim Schließen des Datenlogs (ex3)" & ErrorMessage)
                    End If
                End Try

                ' The user log follows the same steps again, using UserLogFile and
                ' NewUserLogInterval.
                Try
                    If _QueueUser.Count > 0 Then
                        tmpFStream = OpenFile(UserLogFile, NewUserLogInterval, Excp)
                        If (tmpFStream Is Nothing) Or (Excp IsNot Nothing) Then
                            SyncLock _QueueTrace
                                ErrorMessage = String.Empty
                                If Excp IsNot Nothing Then
                                    ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                End If
                                _QueueTrace.Enqueue("Fehler beim Öffnen der Userlog-Datei!" & ErrorMessage)
                            End SyncLock
                        Else
                            SyncLock tmpFStream
                                If WriteData(_QueueUser, tmpFStream, Excp) Then
                                    If Not CloseFile(tmpFStream, Excp) Then
                                        ' Closing failed -> trace log
                                        SyncLock _QueueTrace
                                            ErrorMessage = String.Empty
                                            If Excp IsNot Nothing Then
                                                ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                            End If
                                            _QueueTrace.Enqueue("Userlog-Datei nicht geschlossen!" & ErrorMessage)
                                        End SyncLock
                                    End If
                                Else
                                    SyncLock _QueueTrace
                                        ' Writing failed -> trace log
                                        ErrorMessage = String.Empty
                                        If Excp IsNot Nothing Then
                                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                                        End If
                                        _QueueTrace.Enqueue("Fehler beim Schreiben des Userlogs" & ErrorMessage)
                                    End SyncLock
                                End If
                            End SyncLock
                        End If
                    End If
                Catch ex2 As Exception
                    SyncLock _QueueTrace
                        ' Writing failed -> trace log
                        ErrorMessage = String.Empty
                        Excp = ex2
                        If Excp IsNot Nothing Then
                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                        End If
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Userlogs (ex2): " & ErrorMessage)
                    End SyncLock
                Finally
                    If tmpFStream IsNot Nothing Then
                        CloseFile(tmpFStream, Excp)
                        ErrorMessage = String.Empty
                        If Excp IsNot Nothing Then
                            ErrorMessage = " (Meldung: " & Excp.Message & ")"
                        End If
                        _QueueTrace.Enqueue("Fehler beim Schließen des Userlogs (ex3)" & ErrorMessage)
                    End If
                End Try

                ' The trace log is written last so that error lines queued by the three sections
                ' above reach the file in the same pass. If the open fails, WriteData returns
                ' False and the trace entries stay queued for a later pass.
                Try
                    If _QueueTrace.Count > 0 Then
                        SyncLock _QueueTrace
                            tmpFStream = OpenFile(TraceLogFile, NewTraceLogInterval, New Exception)
                            ' Both overloads used here discard error details, so trace-file
                            ' problems are not reported anywhere.
                            If WriteData(_QueueTrace, tmpFStream) Then
                                CloseFile(tmpFStream)
                            End If
                        End SyncLock
                    End If
                Catch ex2 As Exception
                    SyncLock _QueueTrace
                        ' Writing failed -> trace log
                        _QueueTrace.Enqueue("Fehler beim Schreiben des Datenlogs (ex2): " & ex2.Message)
                    End SyncLock
                Finally
                    If tmpFStream IsNot Nothing Then
                        CloseFile(tmpFStream)
                    End If
                End Try

                ' The timer restarts only after a pass has run, so forced writes from Stop and
                ' Dispose also reset it.
                _LastWork = Now()
            End If

        Catch ex As Exception
            ' The failure is only signalled through the result. DoWork ignores this result and
            ' simply tries again on its next pass.
            HandleData = False

        End Try

    End Function

    ''' <summary>
    ''' Overrides the base worker routine. It calls HandleData about every 50 ms until _Stop is set,
    ''' so actual writes follow WriteInterval rather than this loop rate. An exception ends the loop
    ''' without being reported.
    ''' </summary>
    Protected Overrides Sub DoWork()

        Try
            Do
                HandleData(False)

                ' Give the CPU a rest!
                ThreadSleep(50)
            Loop Until _Stop
        Catch ex As System.Exception

        End Try

    End Sub


    ''' <summary>
    ''' Setting this to True ends the DoWork loop after its current pass and sleep. Stop uses it to
    ''' request an orderly end.
    ''' </summary>
    Public Property StopWork() As Boolean
        Get
            StopWork = _Stop
        End Get
        Set(ByVal Value As Boolean)
            _Stop = Value
        End Set
    End Property

    Public Overrides Sub [Stop]()
        [Stop](2) ' 2 seconds wait for non completed thread
    End Sub

    ''' <summary>
    ''' Queues a trace entry as "timestamp ServerIP: Data", cut to MaxTraceEntryLength. Unlike the
    ''' traffic, data and user methods, it queues even when TraceLogFile is empty.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddTrace(ByVal Data As String) As Boolean

        Try
            If Data Is Nothing Then
                AddTrace = False
                Exit Function
            End If

            ' For example, with a limit of 256 and 300 characters of Data, the first 256
            ' characters are kept and " <...>" is appended, giving 262 characters.
            If _MaxTraceEntryLength > 0 Then
                If Data.Length > _MaxTraceEntryLength Then
                    Data = Data.Substring(0, _MaxTraceEntryLength) & " <...>"
                End If
            End If

            ' The entry is stamped when it is queued, not when it is written, so the file times
            ' show when each event happened even though writing is delayed by up to WriteInterval
            ' seconds.
            Dim tmpNow As String = Now.ToString(_EntryDateFormat)

            Dim tmpEx As String
            tmpEx = tmpNow
            tmpEx &= " " & _ServerIP
            tmpEx &= ": " & Data


            If Not (_QueueTrace Is Nothing) Then
                _QueueTrace.Enqueue(tmpEx)
            End If
            AddTrace = True

        Catch ex As Exception
            AddTrace = False

        End Try

    End Function

    ''' <summary>
    ''' This method builds the same trace-queue line as AddTrace but skips truncation, so error text
    ''' of any length is kept in full.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddError(ByVal Data As String) As Boolean

        Try
            If Data Is Nothing Then
                AddError = False
                Exit Function
            End If

            Dim tmpNow As String = Now.ToString(_EntryDateFormat)

            Dim tmpEx As String
            tmpEx = tmpNow
            tmpEx &= " " & _ServerIP
            tmpEx &= ": " & Data


            If Not (_QueueTrace Is Nothing) Then
                _QueueTrace.Enqueue(tmpEx)
            End If
            AddError = True

        Catch ex As Exception
            AddError = False

        End Try

    End Function

    ''' <summary>
    ''' Queues a traffic entry only when TraficLogFile is set. An empty name makes the method return
    ''' True without queuing, so the entry is dropped while the caller still sees success. Nothing
    ''' input returns False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddTrafic(ByVal Data As String) As Boolean

        Try
            If Data Is Nothing Then
                AddTrafic = False
                Exit Function
            End If
            ' Checking the name here keeps the queue from filling with entries that OpenFile could
            ' never write.
            If _TraficLogFile.Length = 0 Then
                AddTrafic = True
                Exit Function
            End If

            If _MaxTraficEntryLength > 0 Then
                If Data.Length > _MaxTraficEntryLength Then
                    Data = Data.Substring(0, _MaxTraficEntryLength) & " <...>"
                End If
            End If

            ' Queuing immediate!
            _QueueTrafic.Enqueue(Now.ToString(_EntryDateFormat) & " " & _ServerIP & ": " & Data)
            AddTrafic = True

        Catch ex As Exception
            AddTrafic = False

        End Try

    End Function

    ''' <summary>
    ''' This method applies the same rules as AddTrafic to the data queue, using DataLogFile and
    ''' MaxDataEntryLength.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddDataLog(ByVal Data As String) As Boolean

        Try
            If Data Is Nothing Then
                AddDataLog = False
                Exit Function
            End If
            If _DataLogFile.Length = 0 Then
                AddDataLog = True
                Exit Function
            End If

            If _MaxDataEntryLength > 0 Then
                If Data.Length > _MaxDataEntryLength Then
                    Data = Data.Substring(0, _MaxDataEntryLength) & " <...>"
                End If
            End If
            ' Queuing immediate!
            _QueueData.Enqueue(Now.ToString(_EntryDateFormat) & " " & _ServerIP & ": " & Data)

            AddDataLog = True

        Catch ex As Exception
            AddDataLog = False

        End Try

    End Function

    ''' <summary>
    ''' This method applies the same rules as AddTrafic to the user queue, using UserLogFile and
    ''' MaxUserEntryLength.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddUserLog(ByVal Data As String) As Boolean

        Try
            If Data Is Nothing Then
                AddUserLog = False
                Exit Function
            End If
            If _UserLogFile.Length = 0 Then
                AddUserLog = True
                Exit Function
            End If

            If _MaxUserEntryLength > 0 Then
                If Data.Length > _MaxUserEntryLength Then
                    Data = Data.Substring(0, _MaxUserEntryLength) & " <...>"
                End If
            End If
            ' Queuing immediate!
            _QueueUser.Enqueue(Now.ToString(_EntryDateFormat) & " " & _ServerIP & ": " & Data)

            AddUserLog = True

        Catch ex As Exception
            AddUserLog = False

        End Try

    End Function

    ''' <summary>
    ''' Stops the base thread at once, without setting StopWork or forcing a final write, so queued
    ''' entries are not written here.
    ''' </summary>
    Public Function Kill() As Boolean Implements IKsSvrLogger.Kill

        MyBase.Stop()
        Return True

    End Function

    ''' <summary>
    ''' This method starts the base thread whose work routine is DoWork. Queued entries are only
    ''' written while that thread runs or when Stop or Dispose forces a write.
    ''' </summary>
    Public Overloads Function Start() As Boolean Implements IKsSvrLogger.Start

        MyBase.Start()

    End Function

    ''' <summary>
    ''' Requests an orderly end, waits for the worker, forces a final write, and stops the thread
    ''' the hard way if it did not finish. StopTime is in seconds and has a minimum of 2.
    ''' </summary>
    Public Overloads Function [Stop](ByVal StopTime As Integer) As Boolean Implements IKsSvrLogger.Stop

        If StopTime <= 2 Then StopTime = 2

        Dim _StartStop As System.DateTime = Now()
        StopWork = True
        ' This empty loop polls without sleeping until the base reports completion or StopTime
        ' seconds have passed. For example, with StopTime 2 it gives up after just over 2 s.
        Do
        Loop Until IsCompleted Or (Now.Subtract(_StartStop).TotalSeconds > StopTime)

        ' The forced pass writes everything still queued, regardless of WriteInterval and even if
        ' the worker has not finished.
        HandleData(True)
        ' This covers the case where the worker did not finish in time, such as a pass stuck in
        ' file retries. The base Stop is then called to end it.
        If Not IsCompleted Then
            MyBase.Stop()
        End If
        Return True

    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose call so that later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The thread is stopped before the final write so that the last HandleData pass does not
        ' overlap a running DoWork pass.
        If Not Me.disposedValue Then
            If disposing Then
                MyBase.Stop()
                HandleData(True)
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(bool disposing).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' The single Dispose(True) call stops the worker and writes any remaining entries. The
        ' finalizer is suppressed because cleanup has already run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
