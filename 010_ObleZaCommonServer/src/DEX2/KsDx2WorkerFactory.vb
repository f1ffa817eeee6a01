' Keeps a pool of workers in a Collection keyed by worker ID and hands out idle ones.
' GetNextFreeWorker reuses the first worker that is neither busy nor at end of life. It creates a
' new one through the overridable MakeWorker only when none is idle and the pool is below the
' limit, and a limit of zero or less means no limit. CountBussyWorkers and CountFreeWorkers also
' prune workers at end of life, appending each one's statistics line to an optional file before
' removal. Every access to the pool happens under a lock on the collection itself.
Imports ObleZa.Common.Server.DEX2
Imports System.Text

Namespace DEX2
Public Class KsDx2WorkerFactory
    Implements IKsDx2WorkerFactory

    ''' <summary>
    ''' Prefix built once per factory from the UTC creation time to the second; with the counter, it
    ''' forms each worker's key in the pool.
    ''' </summary>
    Private _fctID As String = "fct_" & DateTime.UtcNow.ToString("yyyyMMddHHmmss") & "_"
    Private _wrkrCnt As ULong = 0
    ''' <summary>
    ''' Defaults to one worker; zero or less turns off the limit in GetNextFreeWorker.
    ''' </summary>
    Private _MaxWrkr As Integer = 1
    ''' <summary>
    ''' Workers are added with their WorkerID as key, so lookups and removals go by ID.
    ''' </summary>
    Private _WrkrCol As New Collection
    Private _ObjSettings As Object
    Private _Logger As New KsTcpSvrCommLogWrapper
    Private _Dx2Lggr As IKsDx2Logger
    Private _WrkrStatFile As String = String.Empty


    Public Function CountBussyWorkers() As Integer Implements IKsDx2WorkerFactory.CountBussyWorkers
        Try

            SyncLock _WrkrCol
                CountBussyWorkers = 0
                Dim wOutDat As New Collection
                For Each Wrkr As KsDx2WorkerBase In _WrkrCol
                    If Wrkr.IsWorking Then CountBussyWorkers += 1
                    ' A worker at end of life still counts as busy while it is working, but it is
                    ' marked for removal either way.
                    If Wrkr.EndOfLifeTime Then wOutDat.Add(Wrkr.WorkerID)
                Next

                ' Removal runs in a second pass over the collected IDs; a failure on one worker is
                ' ignored so the others are still pruned.
                For Each workerID As String In wOutDat
                    Try
                        Dim Wrkr As KsDx2WorkerBase = _WrkrCol(workerID)
                        ' Statistics are written before the worker leaves the pool, so each pruned
                        ' worker adds one line when a statistics file is set.
                        WriteWrkrStatistics(Wrkr)
                        Wrkr = Nothing
                        _WrkrCol.Remove(workerID)
                    Catch ex3 As Exception

                    End Try
                Next
            End SyncLock
        Catch ex As Exception
            CountBussyWorkers = 0
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2WorkerFactory.CountBussyWorkers: "))
        End Try
    End Function

    Public Function CountFreeWorkers() As Integer Implements IKsDx2WorkerFactory.CountFreeWorkers
        Try

            SyncLock _WrkrCol
                CountFreeWorkers = 0
                Dim wOutDat As New Collection
                For Each Wrkr As KsDx2WorkerBase In _WrkrCol
                    ' Only workers that are idle and not at end of life count as free, the same
                    ' test GetNextFreeWorker uses to pick one.
                    If Not Wrkr.IsWorking And Not Wrkr.EndOfLifeTime Then CountFreeWorkers += 1
                    If Wrkr.EndOfLifeTime Then wOutDat.Add(Wrkr.WorkerID)
                Next

                For Each workerID As String In wOutDat
                    Try
                        Dim Wrkr As KsDx2WorkerBase = _WrkrCol(workerID)
                        WriteWrkrStatistics(Wrkr)
                        Wrkr = Nothing
                        _WrkrCol.Remove(workerID)
                    Catch ex3 As Exception

                    End Try
                Next
            End SyncLock
        Catch ex As Exception
            CountFreeWorkers = 0
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2WorkerFactory.CountFreeWorkers: "))
        End Try
    End Function

    Public Overridable Function GetNextFreeWorker(ByVal ThreadWorker As Boolean, _
    ByRef NewWorker As IKsDx2Worker) As Boolean Implements IKsDx2WorkerFactory.GetNextFreeWorker
        Dim retVal As Boolean
        Try
            retVal = False
            ' Zero or less means no limit, so a new worker is made whenever none is free.
            If _MaxWrkr <= 0 Then
                ' CountFreeWorkers also prunes end-of-life workers before this decision.
                If CountFreeWorkers() < 1 Then
                    SyncLock _WrkrCol
                        Dim wrkr As KsDx2WorkerBase = MakeWorker()
                        If Not wrkr Is Nothing Then
                            ' Whether the worker gets its own thread is set again on every
                            ' hand-out, for new and reused workers alike.
                            wrkr.HasExtraThread = ThreadWorker
                            _WrkrCol.Add(wrkr, wrkr.WorkerID)
                            NewWorker = wrkr
                            retVal = True
                        End If
                    End SyncLock
                Else
                    SyncLock _WrkrCol
                        For Each wrkr As KsDx2WorkerBase In _WrkrCol
                            If Not wrkr.IsWorking And Not wrkr.EndOfLifeTime Then
                                wrkr.HasExtraThread = ThreadWorker
                                NewWorker = wrkr
                                retVal = True
                                Exit For
                            End If
                        Next
                    End SyncLock
                End If
            Else
                If CountFreeWorkers() < 1 Then
                    SyncLock _WrkrCol
                        ' At the limit nothing is created and the call returns False with
                        ' NewWorker unchanged; with a limit of 2 and two busy workers, the caller
                        ' gets no worker.
                        If _WrkrCol.Count < _MaxWrkr Then
                            Dim wrkr As KsDx2WorkerBase = MakeWorker()
                            If Not wrkr Is Nothing Then
                                wrkr.HasExtraThread = ThreadWorker
                                _WrkrCol.Add(wrkr, wrkr.WorkerID)
                                NewWorker = wrkr
                                retVal = True
                            End If
                        End If
                    End SyncLock
                Else
                    SyncLock _WrkrCol
                        For Each wrkr As KsDx2WorkerBase In _WrkrCol
                            If Not wrkr.IsWorking And Not wrkr.EndOfLifeTime Then
                                wrkr.HasExtraThread = ThreadWorker
                                NewWorker = wrkr
                                retVal = True
                                Exit For
                            End If
                        Next
                    End SyncLock
                End If
            End If


        Catch ex As Exception
            retVal = False
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2WorkerFactory.GetNextFreeWorker(1): "))
        End Try
        Return retVal
    End Function
    Public Overridable Function GetNextFreeWorker(ByRef NewWorker As IKsDx2Worker) As Boolean Implements IKsDx2WorkerFactory.GetNextFreeWorker
        Try
            ' Shorthand that asks for a worker with its own thread; if an exception is caught, the
            ' function returns the default False.
            Return GetNextFreeWorker(True, NewWorker)
        Catch ex As Exception
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2WorkerFactory.GetNextFreeWorker(2): "))
        End Try
    End Function

    Public WriteOnly Property Logger() As IKsDx2Logger Implements IKsDx2WorkerFactory.Logger
        Set(ByVal value As IKsDx2Logger)
            ' All trace entries of this class go through this wrapper.
            _Logger.LoggerDx2 = value
            _Dx2Lggr = value
        End Set
    End Property

    Public Property MaxAllowedWorker() As Integer
        Get
            Return _MaxWrkr
        End Get
        Set(ByVal value As Integer)
            ' Negatives become -1 while 0 stays 0, whereas MaxWorkerCount maps anything below 1 to
            ' 0; GetNextFreeWorker treats either result as no limit.
            If value < 0 Then
                _MaxWrkr = -1
            Else
                _MaxWrkr = value
            End If
        End Set
    End Property
    Public Property MaxWorkerCount() As Integer Implements IKsDx2WorkerFactory.MaxWorkerCount
        Get
            Return _MaxWrkr
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then
                _MaxWrkr = 0
            Else
                _MaxWrkr = value
            End If
        End Set
    End Property


    Public Overridable WriteOnly Property Settings() As Object Implements IKsDx2WorkerFactory.Settings
        Set(ByVal value As Object)
            _ObjSettings = value
        End Set
    End Property

    ' --> MakeWorker() wird in den Abkömmlingen überschrieben
    Protected Overridable Function MakeWorker() As KsDx2WorkerBase
        ' Each worker ID joins the factory prefix with the next counter value, giving the suffixes
        ' 1, 2, 3 in creation order.
        Try
            Return New KsDx2BasicWorker(_fctID & NextWrkrNbr.ToString)
        Catch ex As Exception
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2WorkerFactory.MakeWorker(base): "))
            Return Nothing
        End Try
    End Function

    Public Property WorkerStatisticsFile() As String
        Get
            Return _WrkrStatFile
        End Get
        Set(ByVal value As String)
            _WrkrStatFile = (String.Empty & value).Trim
        End Set
    End Property

    Protected Function NextWrkrNbr() As ULong
        ' Wraps instead of overflowing: after ULong.MaxValue the counter restarts at 0 and the
        ' next value returned is 1, so 0 is never handed out.
        If _wrkrCnt = ULong.MaxValue Then _wrkrCnt = 0
        _wrkrCnt += 1
        Return _wrkrCnt
    End Function

    Private Function WriteWrkrStatistics(ByVal Wrkr As KsDx2WorkerBase) As Boolean
        Dim fs As System.IO.FileStream = Nothing
        Dim sw As System.IO.StreamWriter = Nothing
        Try
            If Wrkr Is Nothing Then Return False
            ' An empty path turns statistics off, and this counts as success.
            If String.IsNullOrEmpty(_WrkrStatFile) Then Return True
            Dim fInf As System.IO.FileInfo = New System.IO.FileInfo(_WrkrStatFile)
            ' Creates the file and any missing directory on first use and appends afterwards,
            ' adding one ASCII line per pruned worker.
            If Not fInf.Exists Then
                If Not fInf.Directory.Exists Then fInf.Directory.Create()
                fs = New System.IO.FileStream(_WrkrStatFile, IO.FileMode.Create)
            Else
                fs = New IO.FileStream(_WrkrStatFile, IO.FileMode.Append)
            End If
            fInf = Nothing
            sw = New System.IO.StreamWriter(fs, New System.Text.ASCIIEncoding())
            sw.WriteLine(Wrkr.Statistics.ToDataString)
            Return True
        Catch ex As Exception
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, "KsDx2WorkerFactory.WriteWrkrStatistics: "))
            Return False
        Finally
            ' The nested Try/Finally blocks make Close, Dispose and the reset run even when Flush
            ' or Close throws.
            If Not sw Is Nothing Then
                Try
                    sw.Flush()
                Finally
                    Try
                        sw.Close()
                    Finally
                        Try
                            sw.Dispose()
                        Finally
                            sw = Nothing
                        End Try
                    End Try
                End Try
            End If
            If Not fs Is Nothing Then
                ' Closing the StreamWriter also closes the FileStream, so CanWrite is then False
                ' and only Dispose runs; the stream is flushed and closed here only when the
                ' writer was never created.
                If fs.CanWrite Then
                    Try
                        fs.Flush()
                    Finally
                        fs.Close()
                    End Try
                End If
                Try
                    fs.Dispose()
                Finally
                    fs = Nothing
                End Try
            End If
        End Try
    End Function
End Class
End Namespace
