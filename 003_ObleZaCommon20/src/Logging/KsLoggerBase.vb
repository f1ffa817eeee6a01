' Buffers text lines in memory and has a background thread append them to a log file whose name
' changes with the time period. Callers queue lines through the protected AddData overloads, which
' cut overlong lines and enqueue them under a lock on the queue. StartLogger creates the worker,
' and from then on the file settings reject changes. Every 20 ms the worker checks whether the
' seconds since the last write exceed TriggerTime or the queue holds TriggerLines lines; if so it
' recomputes the file name and drains the queue. StopLogger and Dispose end the worker and flush
' what remains.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading


Namespace Logging
  Public MustInherit Class KsLoggerBase : Implements IDisposable


    ''' <summary>
    ''' Shared by caller threads that enqueue and the worker that dequeues; both sides hold SyncLock
    ''' on this object while changing it.
    ''' </summary>
    Private _QueueData As New Queue(Of String)()
    ''' <summary>
    ''' Int32.MaxValue means lines are never cut in practice; the MaxLineLength setter never goes
    ''' below 50.
    ''' </summary>
    Private _MaxLineLength As Integer = Int32.MaxValue
    Private _TriggerTime As Integer = 30
    Private _TriggerLines As Integer = 200
    Private _FileChangeInterv As KsLogFileChangeInverv = KsLogFileChangeInverv.Hour04
    Private _Directory As String = String.Empty
    Private _FileBaseName As String = String.Empty
    Private _FileExtension As String = ".TXT"

    Private _CrntFileName As String = String.Empty
    ''' <summary>
    ''' Set at construction, so the first time trigger counts from when the object was created.
    ''' </summary>
    Private _LastWrite As DateTime = Now
    Private _UseUTC As Boolean = True

    ''' <summary>
    ''' A value other than Nothing means a worker exists: the file setters check it, ThreadWork
    ''' clears it on exit and StopLogger polls for that.
    ''' </summary>
    Private _MyThread As Thread
    Private _ThreadStop As Boolean = False

    Private _LoggerName As String = String.Empty


    Public Property Directory() As String
      Get
        Return _Directory
      End Get
      Set(ByVal value As String)
        ' Once the worker exists, a new value is dropped without any error.
        If _MyThread Is Nothing Then
          ' Concatenating with String.Empty turns Nothing into an empty string before Trim.
          _Directory = (String.Empty & value).Trim()
          ' The trailing backslash lets GetFileName join directory and base name directly; an
          ' empty directory stays empty, so the name is relative.
          If Not String.IsNullOrEmpty(_Directory) AndAlso Not (_Directory.EndsWith("\")) Then _Directory = _Directory & "\"
        End If
      End Set
    End Property

    Public Property FileBaseName() As String
      Get
        Return _FileBaseName
      End Get
      Set(ByVal value As String)
        If _MyThread Is Nothing Then _FileBaseName = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property FileExtension() As String
      Get
        Return _FileExtension
      End Get
      Set(ByVal value As String)
        If _MyThread Is Nothing Then
          ' For example " log " becomes ".LOG", since the next line adds the missing dot.
          _FileExtension = (String.Empty & value).Trim().ToUpper()
          If Not String.IsNullOrEmpty(_FileExtension) AndAlso Not _FileExtension.StartsWith(".") Then _FileExtension = "." & _FileExtension
        End If
      End Set
    End Property

    Public Property FileChangeInterv() As KsLogFileChangeInverv
      Get
        Return _FileChangeInterv
      End Get
      Set(ByVal value As KsLogFileChangeInverv)
        If _MyThread Is Nothing Then _FileChangeInterv = value
      End Set
    End Property

    Public Property TriggerLines() As Integer
      Get
        Return _TriggerLines
      End Get
      Set(ByVal value As Integer)
        If _MyThread Is Nothing Then
          Select Case value
            ' A value of 0 makes the worker's count test always true, so every 20 ms pass checks
            ' the file name.
            Case Is < 1
              _TriggerLines = 0
            Case Is > 10000
              _TriggerLines = 10000
            Case Else
              _TriggerLines = value
          End Select
        End If
      End Set
    End Property

    Public Property TriggerTime() As Integer
      Get
        Return _TriggerTime
      End Get
      Set(ByVal value As Integer)
        If _MyThread Is Nothing Then
          Select Case value
            ' With 0 the time test is true as soon as any time has passed since the last write.
            Case Is < 1
              _TriggerTime = 0
            Case Is > 120
              _TriggerTime = 120
            Case Else
              _TriggerTime = value
          End Select
        End If
      End Set
    End Property

    Public Property MaxLineLength() As Integer
      Get
        Return _MaxLineLength
      End Get
      Set(ByVal value As Integer)
        If _MyThread Is Nothing Then
          Select Case value
            ' The floor of 50 keeps MaxLineLength - 6 positive for the Substring in AddData.
            Case Is < 50
              _MaxLineLength = 50
            Case Else
              _MaxLineLength = value
          End Select
        End If
      End Set
    End Property

    Public Property UseUTC() As Boolean
      Get
        Return _UseUTC
      End Get
      Set(ByVal value As Boolean)
        ' No worker check here, so a change takes effect on the next file name and on every later
        ' prefix.
        _UseUTC = value
      End Set
    End Property


    Public Property LoggerName() As String
      Get
        Return _LoggerName
      End Get
      Set(ByVal value As String)
        _LoggerName = (String.Empty & value).Trim()
      End Set
    End Property


    ''' <summary>
    ''' Synchronized locks on the instance; the extra SyncLock on the queue is what guards against
    ''' the worker.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddData(ByVal Data As String) As Boolean
      Try
        If IsDisposed Then Return False
        If String.IsNullOrEmpty(Data) Then Return False
        ' The result is exactly MaxLineLength characters: with 50, the first 44 characters plus
        ' the six characters " <...>".
        If Data.Length > _MaxLineLength Then Data = Data.Substring(0, _MaxLineLength - 6) & " <...>"
        SyncLock _QueueData
          _QueueData.Enqueue(Data)
        End SyncLock
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function AddData(ByVal Data As IKsLogEntry) As Boolean
      Try
        If IsDisposed Then Return False
        ' If Data is Nothing this throws, and the Catch turns that into False.
        Dim loc_Data As String = Data.GetDataLine()
        If String.IsNullOrEmpty(loc_Data) Then Return False
        If loc_Data.Length > _MaxLineLength Then loc_Data = loc_Data.Substring(0, _MaxLineLength - 6) & " <...>"
        SyncLock _QueueData
          _QueueData.Enqueue(loc_Data)
        End SyncLock
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function


    Public Function StartLogger() As Boolean
      Try
        ' A second start while a worker exists returns False and leaves it running.
        If _MyThread IsNot Nothing Then Return False
        _ThreadStop = False
        _MyThread = New Thread(AddressOf ThreadWork)
        ' As a background thread it does not keep the process alive on exit.
        _MyThread.IsBackground = True
        _MyThread.Start()
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function


    Public Function StopLogger() As Boolean
      Try
        If _MyThread Is Nothing Then Return True
        Dim loc_StartTime As DateTime = Now
        ' The worker sees this flag after its current 20 ms sleep, writes once more and clears
        ' _MyThread.
        _ThreadStop = True
        Dim loc_CrntTime As DateTime
        Dim loc_Diff As TimeSpan
        Dim loc_DiffMSec As Double
        Dim loc_Test As Boolean
        ' Spins without sleeping for up to 1500 ms, waiting for the worker to clear _MyThread. An
        ' exception anywhere in this method makes it return False, the default value.
        Do
          loc_Test = (_MyThread Is Nothing)
          loc_CrntTime = Now
          loc_Diff = loc_CrntTime.Subtract(loc_StartTime)
          loc_DiffMSec = loc_Diff.TotalMilliseconds
        Loop Until loc_Test Or loc_DiffMSec > 1500
        If _MyThread IsNot Nothing Then
          ' Reached only if the worker did not finish in time.
          _MyThread.Abort()
          _MyThread = Nothing
        End If
        Return True
      Catch ex As Exception
      End Try
    End Function


    Private Sub ThreadWork()
      Try
        Dim loc_Filename As String
        Do
          ' Until a write happens, _LastWrite stays old, so once the time test is true it stays
          ' true and the file name is recomputed on each pass.
          If (Now.Subtract(_LastWrite).TotalSeconds > _TriggerTime) Or (_QueueData.Count >= _TriggerLines) Then
            ' Check Filename...
            loc_Filename = GetFileName(_FileChangeInterv)
            ' A new period gives a new name, so the next write starts a new file and earlier files
            ' are left as they are.
            If loc_Filename <> _CrntFileName Then _CrntFileName = loc_Filename
            If _QueueData.Count > 0 Then WriteData()
          End If
          Thread.Sleep(20)
        Loop Until _ThreadStop
        ' A final drain of lines queued after the last write; an exception here or in the loop
        ' ends the worker quietly.
        WriteData()
      Catch ex As Exception
      End Try
      ' StopLogger waits for this assignment.
      _MyThread = Nothing
    End Sub

    ''' <summary>
    ''' Appends every queued line to _CrntFileName and returns True on success or on an empty queue;
    ''' on failure the lines already dequeued are lost.
    ''' </summary>
    Private Function WriteData() As Boolean
      Dim fsMyFile As FileStream = Nothing
      Dim swStream As StreamWriter = Nothing
      Try
        WriteData = True
        If _QueueData.Count = 0 Then
          ' An empty drain still counts as a write, so the time trigger starts again.
          _LastWrite = Now
          Return True
        End If
        ' Before the worker has chosen a name nothing is written and the queue keeps its lines.
        If String.IsNullOrEmpty(_CrntFileName) Then Return False
        Dim file As New FileInfo(_CrntFileName)
        If Not (file.Directory.Exists) Then file.Directory.Create()

        ' Append mode adds to an existing file for the same period, and FileShare.None locks the
        ' file only while this write runs.
        fsMyFile = New FileStream(_CrntFileName, FileMode.Append, FileAccess.Write, FileShare.None)
        swStream = New StreamWriter(fsMyFile, New UTF8Encoding())
        ' Holding the lock for the whole drain makes AddData callers wait until the write is done.
        SyncLock _QueueData
          Do While _QueueData.Count > 0
            swStream.WriteLine(_QueueData.Dequeue())
          Loop
        End SyncLock
        swStream.Flush()
        fsMyFile.Flush()
        _LastWrite = Now
      Catch ex As Exception
        WriteData = False
      Finally
        ' Each cleanup step has its own Try, so a failed Flush or Close does not skip the Dispose
        ' calls that follow.
        If swStream IsNot Nothing Then
          Try
            swStream.Flush()
          Catch ex As Exception
          End Try
          Try
            swStream.Close()
          Catch ex As Exception
          End Try
          Try
            swStream.Dispose()
          Catch ex As Exception
          End Try
        End If
        If fsMyFile IsNot Nothing Then
          Try
            If fsMyFile.CanWrite Then
              Try
                fsMyFile.Flush()
              Catch ex As Exception
              End Try
              Try
                fsMyFile.Close()
              Catch ex As Exception
              End Try
            End If
          Catch ex As Exception
          End Try
          Try
            fsMyFile.Dispose()
          Catch ex As Exception
          End Try
        End If
      End Try
    End Function


    ''' <summary>
    ''' Builds Directory + FileBaseName + period part + FileExtension from the current UTC or local
    ''' time; any error yields an empty string, which WriteData treats as no file.
    ''' </summary>
    Private Function GetFileName(ByVal Interval As KsLogFileChangeInverv) As String
      Try
        Dim loc_IntPart As String = String.Empty
        Dim loc_Time As DateTime
        If _UseUTC Then
          loc_Time = DateTime.UtcNow
        Else
          loc_Time = Now()
        End If
        ' Each case joins the date with the index of the current slice of the day or hour and a
        ' fixed tag that differs by interval.
        Select Case Interval
          Case KsLogFileChangeInverv.Monthly
            ' first to last day of the month
            loc_IntPart = loc_Time.ToString("yyyy\_MM") & "_00x00"
          Case KsLogFileChangeInverv.Daily
            ' 00:00 --> 23:59
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_00x00"
          Case KsLogFileChangeInverv.Hour12
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & (loc_Time.Hour \ 12).ToString("00") & "x01"
          Case KsLogFileChangeInverv.Hour08
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & (loc_Time.Hour \ 8).ToString("00") & "x02"
          Case KsLogFileChangeInverv.Hour06
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & (loc_Time.Hour \ 6).ToString("00") & "x03"
          Case KsLogFileChangeInverv.Hour04
            ' For example at 14:xx the index is 14 \ 4 = 3, giving "yyyy_MM_dd_03x05".
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & (loc_Time.Hour \ 4).ToString("00") & "x05"
          Case KsLogFileChangeInverv.Hour03
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & (loc_Time.Hour \ 3).ToString("00") & "x07"
          Case KsLogFileChangeInverv.Hour02
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & (loc_Time.Hour \ 2).ToString("00") & "x11"
          Case KsLogFileChangeInverv.Hour01
            ' xx00 --> xx59
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd") & "_" & loc_Time.Hour.ToString("00") & "x23"
          Case KsLogFileChangeInverv.HalfHour
            ' xx00 --> xx29 and xx30 --> xx59
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd\_HH") & "_" & (loc_Time.Minute \ 30).ToString("00") & "x47"
          Case KsLogFileChangeInverv.Quarter
            ' xx00 --> xx14 , xx15 --> xx29 , xx30 --> xx44 , xx45 --> xx59
            loc_IntPart = loc_Time.ToString("yyyy\_MM\_dd\_HH") & "_" & (loc_Time.Minute \ 15).ToString("00") & "x95"
          Case KsLogFileChangeInverv.NoChange
            ' No change ever
            loc_IntPart = String.Empty
        End Select
        Return _Directory & _FileBaseName & loc_IntPart & _FileExtension
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function


#Region "IDisposable Support"

    ''' <summary>
    ''' Once true, both AddData overloads return False.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean
      Get
        Return _disposedValue
      End Get
    End Property

    Private _disposedValue As Boolean = False        ' So ermitteln Sie redundante Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not _disposedValue Then
        ' Abort does not wait for the worker, and the following write runs on the caller's thread.
        If _MyThread IsNot Nothing Then _MyThread.Abort()
        ' Writes to the last chosen file name; if the worker never picked one, nothing is written.
        WriteData()
      End If
      ' Set in every case, so a second call does nothing.
      _disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) oben ein.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

  End Class
End Namespace
