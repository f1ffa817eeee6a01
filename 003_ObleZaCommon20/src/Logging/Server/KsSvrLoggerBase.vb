' Buffers log lines in memory and appends them on a background thread to hourly text files, each
' with a binary index file beside it. AddData queues a line under a lock. StartLogger starts
' ThreadWork, which polls every 20 ms, rebuilds the file name from the UTC date and hour, runs
' retention once per new UTC day, and calls WriteData once the queue holds data and the write
' interval has passed. WriteData empties the queue, writing each line as UTF-8 plus a fixed
' 30-byte index record. StopLogger and Dispose end the worker and write whatever is still queued.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Threading
Imports System.Text
Imports System.IO
Imports System.Globalization
Imports System.Collections
Imports System.Runtime.CompilerServices
Imports Ks = ObleZa.Common20
Namespace Logging.Server
Public Class KsSvrLoggerBase
    Implements IDisposable


    ''' <summary>
    ''' Each log file's index file has the same path and name, with this extension in place of the
    ''' log extension.
    ''' </summary>
    Private Const cIndexFileExt As String = ".KPIX"

    Private _CIinvar As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Used only to parse the date part of file names during day-mode retention.
    ''' </summary>
    Private _CIdeu As New CultureInfo("de-DE")
    Private _encUTF As New UTF8Encoding
    Private _QueueData As New Generic.Queue(Of String)
    ''' <summary>
    ''' Only stored and exposed here; ThreadWork always builds file names from the UTC clock.
    ''' </summary>
    Private _UseUTC As Boolean = True
    Private _MyThread As Thread
    Private _ThreadStop As Boolean = False
    Private _LoggerName As String = String.Empty
    Private _Directory As String = String.Empty
    Private _FileBaseName As String = String.Empty
    Private _FileExtension As String = ".TXT"
    Private _CrntFileName As String = String.Empty
    Private _LastWrite As DateTime = Now
    Private _FileDate As DateTime = DateTime.UtcNow.Date
    ''' <summary>
    ''' Starts at the current UTC time, not midnight, so today's midnight FileDate is not later than
    ''' it. Retention therefore first runs after the next UTC day begins.
    ''' </summary>
    Private _DelDate As DateTime = DateTime.UtcNow
    Private _IsWorking As Boolean = False
    Private _WriteInterv As Integer = 5000
    ''' <summary>
    ''' Zero turns retention off; in count mode it is the number of newest files kept.
    ''' </summary>
    Private _MaxLogs As Integer = 0
    Private _MaxLogsAsDayCount As Boolean = True


    Public Property Directory() As String
        Get
            Return _Directory
        End Get
        Set(ByVal value As String)
            ' The setter is ignored while a worker thread exists, so the file name cannot change
            ' under a running writer. Concatenating with an empty string turns Nothing into "". A
            ' trailing backslash is added so the base name can be appended directly.
            If _MyThread Is Nothing Then
                _Directory = (String.Empty & value).Trim()
                If Not String.IsNullOrEmpty(_Directory) AndAlso Not _Directory.EndsWith("\") Then
                    _Directory &= "\"
                End If
            End If
        End Set
    End Property
    Public Property FileBaseName() As String
        Get
            Return _FileBaseName
        End Get
        Set(ByVal value As String)
            If _MyThread Is Nothing Then
                _FileBaseName = (String.Empty & value).Trim()
            End If
        End Set
    End Property
    Public Property FileExtension() As String
        Get
            Return _FileExtension
        End Get
        Set(ByVal value As String)
            If _MyThread Is Nothing Then
                ' The extension is upper-cased and given a leading dot, so "log" becomes ".LOG".
                ' Retention searches the directory with this extension.
                _FileExtension = (String.Empty & value).Trim().ToUpper()
                If Not String.IsNullOrEmpty(_FileExtension) AndAlso
                        Not _FileExtension.StartsWith(".") Then
                    _FileExtension = "." & _FileExtension
                End If
            End If
        End Set
    End Property
    Public Property UseUTC() As Boolean
        Get
            Return _UseUTC
        End Get
        Set(ByVal value As Boolean)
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
    Public Property WriteIntervall() As Integer
        Get
            Return _WriteInterv
        End Get
        Set(ByVal value As Integer)
            ' The interval is clamped to 20..60000 ms: 5 becomes 20 and 90000 becomes 60000. 20
            ' matches the worker's polling sleep.
            If value < 20 Then
                value = 20
            ElseIf value > 60000 Then
                value = 60000
            End If
            _WriteInterv = value
        End Set
    End Property
    Public Property MaxLogItems() As Integer
        Get
            Return _MaxLogs
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            End If
            _MaxLogs = value
        End Set
    End Property
    Public Property MaxLogItemsAsDayCount() As Boolean
        Get
            Return _MaxLogsAsDayCount
        End Get
        Set(ByVal value As Boolean)
            _MaxLogsAsDayCount = value
        End Set
    End Property


    Public ReadOnly Property IsWorking() As Boolean
        Get
            Return _IsWorking
        End Get
    End Property


    ''' <summary>
    ''' The method is synchronized on the instance, and the queue is also locked because WriteData
    ''' dequeues under the same lock on the worker thread. Empty or Nothing data is rejected, and a
    ''' disposed logger accepts nothing.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddData(ByVal Data As String) As Boolean
        Try
            If IsDisposed Then Return False
            If String.IsNullOrEmpty(Data) Then
                Return False
            End If
            SyncLock _QueueData
                _QueueData.Enqueue(Data)
            End SyncLock
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function StartLogger() As Boolean
        Try
            ' A second call while a worker thread exists returns False and starts nothing.
            ' IsBackground keeps the thread from holding the process open.
            If _MyThread IsNot Nothing Then
                Return False
            End If
            _ThreadStop = False
            _MyThread = New Thread(AddressOf ThreadWork)
            _MyThread.IsBackground = True
            _MyThread.Start()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function StopLogger() As Boolean
        Try
            If _MyThread Is Nothing Then
                Return True
            End If
            ' Setting the stop flag lets ThreadWork finish its loop, write the remaining queue and
            ' clear _MyThread itself. The loop busy-waits for that for up to 1500 ms, and any
            ' thread still present afterwards is aborted. On an exception the function falls
            ' through and returns False.
            Dim StartTime As DateTime = Now
            _ThreadStop = True
            Do
                Dim End1 As Boolean = _MyThread Is Nothing
                Dim ActTime As Date = Now
                Dim dtSpan As TimeSpan = ActTime.Subtract(StartTime)
                Dim Elapsed As Boolean = dtSpan.TotalMilliseconds > 1500D
                If End1 Or Elapsed Then
                    Exit Do
                End If
            Loop
            If _MyThread IsNot Nothing Then
                _MyThread.Abort()
                _MyThread = Nothing
            End If
            Return True
        Catch ex As Exception
            '   nur noch aufräumen
        End Try
    End Function
    Private Sub ThreadWork()
        ' Both locals start at DateTime's default value. The first pass therefore always builds a
        ' file name, and the first queued data is written without waiting a full interval.
        Dim FileDate As DateTime
        Dim LastWrite As DateTime
        Try
            Dim FileHour As Integer = DateTime.UtcNow.Hour
            Do
                _IsWorking = True
                ' A new file name is built whenever the UTC date or hour changes, so each file
                ' holds one hour. With base name "Srv" and hour 7 the name is Directory + "Srv" +
                ' "yyyy_MM_dd_" + "07" + ".TXT".
                If FileDate <> DateTime.UtcNow.Date Or
                        FileHour <> DateTime.UtcNow.Hour Then
                    FileDate = DateTime.UtcNow.Date
                    FileHour = DateTime.UtcNow.Hour
                    _CrntFileName = _Directory & _FileBaseName & FileDate.ToString("yyyy\_MM\_dd\_") & FileHour.ToString("00") & _FileExtension
                End If
                ' Both retention modes are called, but each checks MaxLogItemsAsDayCount and
                ' returns at once unless it is the selected mode.
                If FileDate > _DelDate Then
                    Call FileDeleteCountMode()
                    Call FileDeleteDayMode()
                    _DelDate = FileDate
                End If
                If _QueueData.Count > 0 And DateTime.UtcNow.Subtract(LastWrite).TotalMilliseconds > _WriteInterv Then
                    Call WriteData()
                    LastWrite = DateTime.UtcNow
                End If
                Thread.Sleep(20)
            Loop Until _ThreadStop
            _IsWorking = False
            ' After the loop, one last WriteData flushes lines queued since the previous write.
            Call WriteData()
        Catch ex As Exception
        End Try
        ' Clearing _MyThread tells StopLogger that the worker has ended, and it also unlocks the
        ' file-related setters.
        _IsWorking = False
        _MyThread = Nothing
    End Sub
    Private Function WriteData() As Boolean
        Dim LogFile As FileStream = Nothing
        Dim IndexFile As FileStream = Nothing
        Dim Writer As StreamWriter = Nothing
        Try
            WriteData = True
            ' An empty queue counts as success. A missing file name returns False and leaves the
            ' data queued for the next attempt.
            If _QueueData.Count = 0 Then
                _LastWrite = Now
                Return True
            End If
            If String.IsNullOrEmpty(_CrntFileName) Then Return False
            Dim FI As New FileInfo(_CrntFileName)
            If Not FI.Directory.Exists Then FI.Directory.Create()
            LogFile = New FileStream(_CrntFileName, FileMode.Append, FileAccess.Write, FileShare.Read)
            Dim IxFilePath As String = FI.FullName.Substring(0, FI.FullName.Length - FI.Extension.Length) & cIndexFileExt
            ' The log file allows other readers, while the index file is opened exclusively. Both
            ' are opened in append mode, so offsets continue from any earlier writes in the same
            ' hour.
            IndexFile = New FileStream(IxFilePath, FileMode.Append, FileAccess.Write, FileShare.None)
            Dim EntryDate As Date
            Dim Typ() As Byte
            Dim Line As String
            Dim LBA() As Byte
            Dim FilePos As Long
            SyncLock _QueueData
                Line = String.Empty
                Typ = Nothing
                FilePos = -1
                While _QueueData.Count > 0
                    Line = _QueueData.Dequeue()
                    Call AnalyseEntry(Line, Typ, EntryDate)
                    LBA = _encUTF.GetBytes(Line & vbNewLine)
                    ' FilePos is the position before the write, so each index entry points to the
                    ' first byte of its line.
                    FilePos = LogFile.Position
                    LogFile.Write(LBA, 0, LBA.Length)
                    ' Each index record is 30 bytes: bytes 0-7 hold the line's offset as an Int64,
                    ' bytes 8-15 hold EntryDate.ToBinary, and bytes 16-29 hold the 14-byte type
                    ' field. BitConverter uses the machine's byte order.
                    ReDim LBA(29)
                    Array.Copy(BitConverter.GetBytes(FilePos), 0, LBA, 0, 8)
                    Array.Copy(BitConverter.GetBytes(EntryDate.ToBinary), 0, LBA, 8, 8)
                    Array.Copy(Typ, 0, LBA, 16, 14)
                    IndexFile.Write(LBA, 0, LBA.Length)
                End While
            End SyncLock
            If Writer IsNot Nothing Then Writer.Flush()
            LogFile.Flush()
            IndexFile.Flush()
        Catch ex As Exception
            Return False
        Finally
            If Writer IsNot Nothing Then
                Try : Writer.Flush() : Catch : End Try
                Try : Writer.Close() : Catch : End Try
                Try : Writer.Dispose() : Catch : End Try
            End If
            If LogFile IsNot Nothing Then
                Try
                    If LogFile.CanWrite Then
                        Try : LogFile.Flush() : Catch : End Try
                        Try : LogFile.Close() : Catch : End Try
                    End If
                Catch
                End Try
                Try : LogFile.Dispose() : Catch : End Try
            End If
            If IndexFile IsNot Nothing Then
                Try
                    If IndexFile.CanWrite Then
                        Try : IndexFile.Flush() : Catch : End Try
                        Try : IndexFile.Close() : Catch : End Try
                    End If
                Catch
                End Try
                Try : IndexFile.Dispose() : Catch : End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' The line must follow a fixed layout: characters 15-17 are the type name, 21-23 the time
    ''' kind, and 27-49 a timestamp in the form "dd/MM/yyyy HH:mm:ss.fff". Text other than "UTC" in
    ''' the kind field makes the parsed time be treated as local and converted to UTC. A short line
    ''' or an unparsable timestamp lands in the Catch block.
    ''' </summary>
    Private Sub AnalyseEntry(ByVal Data As String, ByRef Type() As Byte, ByRef EntryDate As Date)
        Try
            Dim EntryTypName As String = Data.Substring(15, 3)
            Dim TimeKind As String = Data.Substring(21, 3)
            Dim TimeString As String = Data.Substring(27, 23)
            If TimeKind = "UTC" Then
                EntryDate = DateTime.ParseExact(TimeString, "dd/MM/yyyy HH:mm:ss.fff", _CIinvar)
            Else
                EntryDate = DateTime.ParseExact(TimeString, "dd/MM/yyyy HH:mm:ss.fff", _CIinvar).ToUniversalTime
            End If
            Dim ba() As Byte = _encUTF.GetBytes(EntryTypName)
            ' The type name's UTF-8 bytes are copied into a zero-filled 14-byte array, cut off
            ' after 14 bytes. For a three-letter ASCII name ix is 2, so bytes 3-13 stay zero.
            Dim ix As Integer = ba.GetUpperBound(0)
            If ix > 13 Then ix = 13
            ReDim Type(13)
            For i As Integer = 0 To ix
                Type(i) = ba(i)
            Next
        Catch ex As Exception
            ' On any parse failure the index entry gets an all-zero type and a default EntryDate,
            ' and the line is still written.
            ReDim Type(13) : Type(0) = 0 : Type(1) = 0 : Type(2) = 0 : Type(3) = 0
            Type(4) = 0 : Type(5) = 0 : Type(6) = 0 : Type(7) = 0 : Type(8) = 0
            Type(9) = 0 : Type(10) = 0 : Type(11) = 0 : Type(12) = 0 : Type(13) = 0
            EntryDate = Nothing
        End Try
    End Sub
    Private Function FileDeleteDayMode() As Boolean
        Try
            FileDeleteDayMode = True
            ' Day mode uses MaxLogItems only as an on/off switch. It deletes every file matching
            ' the extension whose name date falls before yesterday's UTC date, so today's and
            ' yesterday's files remain.
            If (_MaxLogs > 0) And _MaxLogsAsDayCount Then
                If _DelDate.Date < DateTime.UtcNow.Date Then
                    'erst alte Dateinamen löschen
                    Dim DIorg As New DirectoryInfo(If(String.IsNullOrEmpty(_Directory), ".", _Directory))
                    Dim FIA() As FileInfo = DIorg.GetFiles("*" & _FileExtension)
                    Dim FoundDate As String = String.Empty
                    Dim CmpDate As String = DateTime.UtcNow.Date.AddDays(-1D).ToString("yyyy\_MM\_dd")
                    Dim FI As FileInfo
                    For Each FI In FIA
                        FoundDate = String.Empty
                        ' The ten characters after the base name are read as the date. For base
                        ' name "Srv", "Srv" + "yyyy_MM_dd_07.TXT" yields "yyyy_MM_dd". A matching
                        ' file whose name is shorter or does not parse raises an exception outside
                        ' the inner Try. That ends the whole scan and returns False.
                        FoundDate = FI.Name.Substring(_FileBaseName.Length, 10)
                        If DateTime.ParseExact(FoundDate, "yyyy\_MM\_dd", _CIdeu) < DateTime.ParseExact(CmpDate, "yyyy\_MM\_dd", _CIdeu) Then
                            Try
                                ' The index file is deleted before its log file. A failure on one
                                ' file skips only that file.
                                Dim IxFilePath As String = FI.FullName.Substring(0, FI.FullName.Length - FI.Extension.Length) & cIndexFileExt
                                If File.Exists(IxFilePath) Then
                                    File.Delete(IxFilePath)
                                End If
                                FI.Delete()
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function FileDeleteCountMode() As Boolean
        Try
            FileDeleteCountMode = True
            ' Count mode sorts the matching files by name, which is chronological for names built
            ' by ThreadWork, and deletes all but the last MaxLogItems. For example, with 30 files
            ' and MaxLogItems 24 the loop runs for ix 0 to 5, deleting the six oldest. With fewer
            ' files than the limit, the loop does not run.
            If (_MaxLogs > 0) And Not _MaxLogsAsDayCount Then
                If _DelDate.Date < DateTime.UtcNow.Date Then
                    'erst alte Dateinamen löschen
                    Dim DIorg As New DirectoryInfo(If(String.IsNullOrEmpty(_Directory), ".", _Directory))
                    ' The pattern matches any file with the extension in that directory, not only
                    ' those starting with FileBaseName.
                    Dim FIA() As FileInfo = DIorg.GetFiles("*" & _FileExtension)
                    Array.Sort(FIA, New FileSorter)
                    Dim ix As Integer
                    For ix = 0 To FIA.Length - 1 - _MaxLogs
                        Try
                            Dim IxFilePath As String = FIA(ix).FullName.Substring(0, FIA(ix).FullName.Length - FIA(ix).Extension.Length) & cIndexFileExt
                            If File.Exists(IxFilePath) Then
                                File.Delete(IxFilePath)
                            End If
                            FIA(ix).Delete()
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _disposedValue
        End Get
    End Property
    Private _disposedValue As Boolean = False
    ''' <summary>
    ''' The worker is aborted and joined before WriteData runs, so the final write does not race the
    ''' thread over the queue. Once the flag is set, AddData refuses new data. A second call does
    ''' nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            Dim t As Thread = Me._MyThread
            If t IsNot Nothing Then
                t.Abort()
                t.Join()
            End If
            WriteData()
        End If
        Me._disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Compares FileInfo objects by name using String.CompareTo, putting Nothing first. The Boolean
    ''' constructor with True reverses the order by multiplying the result by -1. An object that is
    ''' not a FileInfo compares as equal.
    ''' </summary>
    Private Class FileSorter : Implements IComparer
        Private _Faktor As Integer = 1
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal Desc As Boolean)
            If Desc Then _Faktor = -1 Else _Faktor = 1
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim ret As Integer = 0
            Try
                Select Case True
                    Case x Is Nothing And y Is Nothing : ret = 0
                    Case Not x Is Nothing And y Is Nothing : ret = 1
                    Case x Is Nothing And Not y Is Nothing : ret = -1
                    Case Not x Is Nothing And Not y Is Nothing : ret = CType(x, FileInfo).Name.CompareTo(CType(y, FileInfo).Name)
                End Select
            Catch ex As Exception
                ret = 0
            End Try
            Return ret * _Faktor
        End Function
    End Class

End Class
End Namespace
