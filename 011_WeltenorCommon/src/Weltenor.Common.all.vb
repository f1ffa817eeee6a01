' Copies, compares, hashes and overwrite-deletes files in fixed-size blocks, logging each step and
' reporting progress per block. Every public operation checks that WorkState is Ready and resets
' the shared log, timer, progress counters and abort flag before it starts. Its Finally block
' always writes a stop line and sets the state back to Ready. Each block is hashed with SHA-1 and
' stored as Base64. The per-block list and a hash of that list stay readable through CheckSumData
' and ChecksumOfChecksum until the next operation resets them. Progress events let a handler
' cancel through the event args, and the loop checks that flag after each block.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
''' <summary>
''' One instance runs one operation at a time. Results such as LogData, TimeNeeded and the progress
''' counters describe only the most recent operation, because each new one clears them.
''' </summary>
Public Class TmxSaveFileOperations

#Region "Class Custom Events"
    ''' <summary>
    ''' Occurs when a copy progress
    ''' </summary>
    Public Event KsCopyProgress As QuavitoFileCopyProgressEventHandler
    ''' <summary>
    ''' Occurs when a check progress
    ''' </summary>
    Public Event KsCheckProgress As QuavitoFileCopyProgressEventHandler
    ''' <summary>
    ''' Occurs when a compare, hash or delete progress
    ''' </summary>
    Public Event KsWorkProgress As QuavitoFileCopyProgressEventHandler
#End Region

#Region "Base Declarations"
    ''' <summary>
    ''' One mebibyte (1,048,576 bytes), the unit that _BlockSizeMultiple scales to get the working
    ''' buffer size.
    ''' </summary>
    Private Const cBASEBLOCKSIZE As Long = 1048576 '1MB

    '' Base file data
    Private _SourceFile As String = String.Empty
    Private _TargetFile As String = String.Empty
    ''' <summary>
    ''' The HandlingBlockSize setter keeps this between 1 and 128, so the buffer ranges from 1 MB to
    ''' 128 MB and CInt(_BlockSize - 1) always fits an Integer.
    ''' </summary>
    Private _BlockSizeMultiple As Long = 1 ' Times 1MB
    ''' <summary>
    ''' The expected number of loop passes (events) for the current operation. It is zero until the
    ''' operation has measured its file.
    ''' </summary>
    Private _BlocksToHandle As Integer = 0


    ''' <summary>
    ''' When False, no progress events are raised. Cancelling then depends only on the Abbort
    ''' property.
    ''' </summary>
    Private _FireEvents As Boolean = False
    Private _OverrideTarget As Boolean = False
    ''' <summary>
    ''' The number of overwrite passes DeleteFile makes. The DeleteRuns setter keeps it between 1
    ''' and 64.
    ''' </summary>
    Private _DeleteRuns As Integer = 1

    ''' <summary>
    ''' Current processed block while copy
    ''' </summary>
    Private _ProgressCopy As Integer = 0
    ''' <summary>
    ''' Current processed block while check
    ''' </summary>
    Private _ProgressCheck As Integer = 0


    ''' <summary>
    ''' Starts as Ready. Every operation refuses to run unless it is Ready, so a second call during
    ''' a running operation, for example from an event handler, returns False or Error at once.
    ''' </summary>
    Private _WorkState As WorkStates = WorkStates.Ready
    ''' <summary>
    ''' Time span needed for last action
    ''' </summary>
    Private _TimeNeeded As TimeSpan = New TimeSpan
    ''' <summary>
    ''' Creating and holding log data
    ''' </summary>
    Private _SbLog As StringBuilder = Nothing
    ''' <summary>
    ''' Storage of check sum per block
    ''' </summary>
    Private _CheckSumData As String = String.Empty
    ''' <summary>
    ''' Check sum of whole list of checksums
    ''' </summary>
    Private _CheckOfCheck As String = String.Empty

    ''' <summary>
    ''' Flag to cancel a running work
    ''' </summary>
    Private _AbbortFlag As Boolean = False
#End Region

#Region "Classes Constructors"

    ''' <summary>
    ''' Leaves both paths empty, uses a 1 MB block, and raises no events until the properties are
    ''' set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Paths go through the property setters, so they are trimmed and a Nothing argument becomes an
    ''' empty string.
    ''' </summary>
    Public Sub New(ByVal SourceFile As String, ByVal TargetFile As String)
        MyBase.New()
        Me.SourceFile = SourceFile
        Me.Targetfile = TargetFile
    End Sub

    ''' <summary>
    ''' The block size passes through HandlingBlockSize, which clamps it to the 1 to 128 range.
    ''' </summary>
    Public Sub New(ByVal SourceFile As String, ByVal TargetFile As String, ByVal FireEvents As Boolean)
        MyBase.New()
        Me.SourceFile = SourceFile
        Me.Targetfile = TargetFile
        Me.FireEvents = FireEvents
        Me.HandlingBlockSize = 1024 * 1024
    End Sub

    ''' <summary>
    ''' BlockSize is a multiple of 1 MB, not a byte count; the setter clamps it to 1 to 128.
    ''' </summary>
    Public Sub New(ByVal SourceFile As String, ByVal TargetFile As String, ByVal FireEvents As Boolean, ByVal BlockSize As Integer)
        MyBase.New()
        Me.SourceFile = SourceFile
        Me.Targetfile = TargetFile
        Me.HandlingBlockSize = BlockSize
        Me.FireEvents = FireEvents
    End Sub

#End Region

#Region "Properties"
    Public Property SourceFile() As String
        Get
            Return _SourceFile
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' Trim never runs on Nothing.
            _SourceFile = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Targetfile() As String
        Get
            Return _TargetFile
        End Get
        Set(ByVal value As String)
            _TargetFile = (String.Empty & value).Trim
        End Set
    End Property

    Public Property HandlingBlockSize() As Integer
        Get
            Return Convert.ToInt32(_BlockSizeMultiple)
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values are clamped, not rejected: 0 becomes 1 and 200 becomes 128.
            Select Case value
                Case Is < 1
                    Me._BlockSizeMultiple = 1
                Case Is > 128
                    Me._BlockSizeMultiple = 128
                Case Else
                    Me._BlockSizeMultiple = value
            End Select
        End Set
    End Property

    Public Property FireEvents() As Boolean
        Get
            Return _FireEvents
        End Get
        Set(ByVal value As Boolean)
            _FireEvents = value
        End Set
    End Property

    Public Property OverrideTarget() As Boolean
        Get
            Return _OverrideTarget
        End Get
        Set(ByVal value As Boolean)
            _OverrideTarget = value
        End Set
    End Property

    Public Property Abbort() As Boolean
        Get
            Return _AbbortFlag
        End Get
        Set(ByVal value As Boolean)
            ' The flag only moves from False to True here, and setting False is ignored. Each
            ' operation clears it when it starts, so Abbort takes effect only while an operation
            ' is running.
            If Not _AbbortFlag Then _AbbortFlag = value
        End Set
    End Property

    Public Property DeleteRuns() As Integer
        Get
            Return _DeleteRuns
        End Get
        Set(ByVal value As Integer)
            ' Clamped like the block size: 0 becomes one pass and 100 becomes 64.
            Select Case value
                Case Is < 1
                    Me._DeleteRuns = 1
                Case Is > 64
                    Me._DeleteRuns = 64
                Case Else
                    Me._DeleteRuns = value
            End Select
        End Set
    End Property


    Public ReadOnly Property CopyProgress() As Integer
        Get
            Return _ProgressCopy
        End Get
    End Property

    Public ReadOnly Property CheckProgress() As Integer
        Get
            Return _ProgressCheck
        End Get
    End Property

    Public ReadOnly Property WorkState() As WorkStates
        Get
            Return _WorkState
        End Get
    End Property

    Public ReadOnly Property LogData() As String
        Get
            ' Before any operation has run, no log exists, and an empty string is returned instead
            ' of Nothing.
            If (_SbLog Is Nothing) Then Return String.Empty
            Try
                Return _SbLog.ToString()
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property TimeNeeded() As TimeSpan
        Get
            Return _TimeNeeded
        End Get
    End Property

    Public ReadOnly Property BlocksToHandle() As Integer
        Get
            Return Me._BlocksToHandle
        End Get
    End Property

    Public ReadOnly Property CheckSumData() As String
        Get
            Return Me._CheckSumData
        End Get
    End Property

    Public ReadOnly Property ChecksumOfChecksum() As String
        Get
            Return Me._CheckOfCheck
        End Get
    End Property
#End Region


#Region "Copy process"

    Public Enum WorkStates As Integer
        Initializing = 0
        Copying = 1
        Verifing = 2
        Comparing = 3
        Deleting = 4
        Ready = 9
    End Enum


    Public Function CopyFile() As Boolean
        ' Uses the configured SourceFile, Targetfile and OverrideTarget.
        Return CopyFile(Me.SourceFile, Me.Targetfile, Me.OverrideTarget)
    End Function
    Public Function CopyFile(ByVal OverRide As Boolean) As Boolean
        Return CopyFile(Me.SourceFile, Me.Targetfile, OverRide)
    End Function

    Public Function CopyFile(ByVal Source As String, ByVal Target As String) As Boolean
        Return CopyFile(Source, Target, Me.OverrideTarget)
    End Function
    ''' <summary>
    ''' Copies Source to Target block by block, storing a SHA-1 per block, then reads the target
    ''' back and compares each block's hash with the stored one. Returns True only if nothing
    ''' failed, no block hash differed and no abort happened.
    ''' </summary>
    Public Function CopyFile(ByVal Source As String, ByVal Target As String, ByVal OverRide As Boolean) As Boolean
        Dim _BlockSize As Long
        Dim _DataBlock() As Byte
        Dim _FileInfo As System.IO.FileInfo
        Dim _FsSource As FileStream = Nothing
        Dim _FsTarget As FileStream = Nothing
        Dim _WorkList As String()
        Dim _Started As Date
        Try
            ' The guard runs inside the outer Try, so even this early Return passes through the
            ' outer Finally, which appends a stop line and sets Ready.
            If Me.WorkState <> WorkStates.Ready Then Return False

            ''See: http://www.codeproject.com/Tips/424298/Verify-File-Copy-in-Csharp

            CopyFile = True
            Me._WorkState = WorkStates.Initializing
            _Started = Now


            ' Every result from a previous run is cleared here, so a failed run never leaves stale
            ' checksums behind.
            Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("INFO: Start work at " & _Started.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            Me._ProgressCopy = 0
            Me._ProgressCheck = 0
            Me._CheckSumData = String.Empty
            Me._CheckOfCheck = String.Empty

            Me._TimeNeeded = New TimeSpan
            Me._AbbortFlag = False

            _FsSource = Nothing
            _FsTarget = Nothing
            Me._BlocksToHandle = 0
            ' One buffer is reused for every read in both the copy and the verify loop.
            _BlockSize = Me._BlockSizeMultiple * cBASEBLOCKSIZE
            _WorkList = Nothing
            ReDim _DataBlock(0 To CInt(_BlockSize - 1))

            _FileInfo = New System.IO.FileInfo(Source)
            If Not _FileInfo.Exists Then
                Me._SbLog.AppendLine("FAILURE: Sourcefile not existing. Sourcefilename: """ & Source & """")
                Me._TimeNeeded = Now.Subtract(_Started)
                Return False
            End If
            _FileInfo = New System.IO.FileInfo(Target)
            ' An existing target is accepted only with OverRide. A missing target gets its folder
            ' created first when needed.
            If _FileInfo.Exists Then
                If OverRide Then
                    Me._SbLog.AppendLine("INFO: Targetfile exists and will be overridden. Targetfilename: """ & Target & """")
                Else
                    Me._SbLog.AppendLine("FAILURE: Targetfile exists. Overriding not allowed. Targetfilename: """ & Target & """")
                    Me._TimeNeeded = Now.Subtract(_Started)
                    Return False
                End If
            ElseIf Not _FileInfo.Directory.Exists Then ' Target directory not exists
                Try
                    _FileInfo.Directory.Create()
                Catch ex As Exception
                    Me._SbLog.AppendLine("ERROR [" & ex.GetType.ToString() & "] creating targetdirectory -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
                    Me._TimeNeeded = Now.Subtract(_Started)
                    Return False
                End Try
            End If

            Try
                _FsSource = New FileStream(Source, FileMode.Open, FileAccess.Read)
                ' Integer division plus one counts the loop passes. A 2.5 MB file with 1 MB blocks
                ' gives 2 + 1 = 3. An exact 2 MB file also gives 3, because the loop stops only on
                ' a short read, so the last read returns 0 bytes. An empty file gives 1.
                Me._BlocksToHandle = CInt((_FsSource.Length \ _BlockSize) + 1)

                ' FileMode.Create makes a new file or truncates an existing one to zero length
                ' before writing.
                _FsTarget = New FileStream(Target, FileMode.Create)
                ReDim _WorkList(0 To Me._BlocksToHandle - 1)

                ' One hasher serves every block. ComputeHash starts fresh on each call, so the
                ' blocks do not affect each other's hashes.
                Dim _Sha1Managed As New Security.Cryptography.SHA1Managed()
                Dim _IterationIn As Integer = 0
                Me._WorkState = WorkStates.Copying
                Do
                    _IterationIn = _FsSource.Read(_DataBlock, 0, _DataBlock.Length)
                    ' The hash is taken over the whole buffer, while only the bytes actually read
                    ' are written. The verify and hash loops hash the whole buffer the same way,
                    ' so their block hashes can be compared.
                    _WorkList(Me._ProgressCopy) = Convert.ToBase64String(_Sha1Managed.ComputeHash(_DataBlock))
                    _FsTarget.Write(_DataBlock, 0, _IterationIn)
                    If FireEvents Then
                        Dim _CustomEventArg As New TmxFileCopyProgressEventArgs(Me.CopyProgress, Me.BlocksToHandle)
                        Try
                            RaiseEvent KsCopyProgress(Me, _CustomEventArg)
                        Catch ex As Exception
                            Me._SbLog.AppendLine("ERROR CALLBACK [" & ex.GetType.ToString() & "] fire ""CopyProgress"" -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
                        End Try
                        ' A handler cancels by setting Abbort on the event args. Its value is
                        ' combined with the flag here after every block.
                        Me._AbbortFlag = Me._AbbortFlag Or _CustomEventArg.Abbort
                    End If
                    Me._ProgressCopy += 1 ''' Count up current block
                Loop Until (_IterationIn < _DataBlock.Length) Or Me._AbbortFlag
                ' On abort the partly written target stays on disk. The Finally block closes both
                ' streams.
                If Me._AbbortFlag Then
                    _FsTarget.Flush()
                    Me._SbLog.AppendLine("FAILURE: Processing abborted! (on copy)")
                    Me._TimeNeeded = Now.Subtract(_Started)
                    Return False
                End If
                ' The target is closed before it is reopened for reading, so the verify pass reads
                ' what reached the file, not a still-open write handle.
                _FsTarget.Flush()
                _FsTarget.Close()
                _FsTarget.Dispose()

                ' Each Base64 hash ends with a line break in block order. GetHashOfFile builds
                ' CheckSumData the same way, so for the same block size the two can be compared
                ' directly.
                Dim _LogChecksumBuilder As New StringBuilder()
                For Each _Checksum As String In _WorkList
                    _LogChecksumBuilder.AppendLine(_Checksum)
                Next
                Me._CheckSumData = _LogChecksumBuilder.ToString()
                _LogChecksumBuilder = Nothing

                ' Base64 text and line breaks are pure ASCII, so ASCII encoding keeps every
                ' character. The result is a single value for comparing whole files.
                Me._CheckOfCheck = Convert.ToBase64String(_Sha1Managed.ComputeHash(New ASCIIEncoding().GetBytes(Me._CheckSumData)))

                Me._WorkState = WorkStates.Verifing
                Dim _Target As String = String.Empty
                ' The read-back loop ends the same way as the copy loop: on a short read or an
                ' abort.
                _FsTarget = New FileStream(Target, FileMode.Open)
                Do
                    _IterationIn = _FsTarget.Read(_DataBlock, 0, _DataBlock.Length)
                    _Target = Convert.ToBase64String(_Sha1Managed.ComputeHash(_DataBlock))
                    ' A mismatch is logged and marks the result as failed, but the loop goes on,
                    ' so the log lists every differing block.
                    If _WorkList(Me._ProgressCheck) <> _Target Then
                        Me._SbLog.AppendLine("BLOCK CHECKSUM-ERROR: Block " & Me._ProgressCheck.ToString() & ", T: " & _WorkList(Me._ProgressCheck) & " -> S: " & _Target)
                        CopyFile = False
                    End If
                    If FireEvents Then
                        Dim _CustomEventArg As New TmxFileCopyProgressEventArgs(Me.CheckProgress, Me.BlocksToHandle)
                        Try
                            RaiseEvent KsCheckProgress(Me, _CustomEventArg)
                        Catch ex As Exception
                            Me._SbLog.AppendLine("ERROR CALLBACK [" & ex.GetType.ToString() & "] fire ""CheckProgress"" -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
                        End Try
                        Me._AbbortFlag = Me._AbbortFlag Or _CustomEventArg.Abbort
                    End If
                    Me._ProgressCheck += 1
                Loop Until (_IterationIn < _DataBlock.Length) Or Me._AbbortFlag
                If Me._AbbortFlag Then
                    Me._SbLog.AppendLine("FAILURE: Processing abborted! (on verify)")
                    Me._TimeNeeded = Now.Subtract(_Started)
                    Return False
                End If

            Catch exIO As Exception
                ' An I/O failure anywhere in the copy or verify turns the result to False. The
                ' Finally block still closes any open stream.
                CopyFile = False
                Me._SbLog.AppendLine("ERROR [" & exIO.GetType.ToString() & "] -> " & exIO.Message.Replace(vbCrLf, "<CrLf>"))
            Finally
                ' Closing is wrapped in its own Try, so a close failure cannot hide the real
                ' result or skip closing the other stream.
                If _FsSource IsNot Nothing Then
                    Try
                        _FsSource.Close()
                        _FsSource.Dispose()
                        _FsSource = Nothing
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
                If _FsTarget IsNot Nothing Then
                    Try
                        _FsTarget.Close()
                        _FsTarget.Dispose()
                        _FsTarget = Nothing
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
            End Try

            ' Reached only when neither loop aborted. Early exits set TimeNeeded themselves before
            ' returning.
            Me._TimeNeeded = Now.Subtract(_Started)
        Catch ex As Exception
            ' Catches failures outside the inner Try, such as in the setup. The log is created if
            ' needed so the Finally can still append.
            CopyFile = False
            If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("ERROR [" & ex.GetType.ToString() & "] -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
        Finally
            ' Runs after every return path, so the log always ends with a stop line and the
            ' instance can be used again.
            Me._SbLog.AppendLine("INFO: Stop work at " & Now.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            Me._WorkState = WorkStates.Ready
        End Try
    End Function

#End Region

#Region "Compare files"
    ''' <summary>
    ''' Error means a file was missing, an exception occurred or another operation was running.
    ''' NoResult means the comparison was aborted.
    ''' </summary>
    Enum CompareResults As Integer
        [Error] = -1
        NoResult = 0
        Equal = 1
        [Different] = 2
    End Enum

    Public Function CompareFiles() As CompareResults
        Return CompareFiles(Me.SourceFile, Me.Targetfile)
    End Function
    ''' <summary>
    ''' Decides equality first by length and then block by block through SHA-1. It stops at the
    ''' first block whose hash differs.
    ''' </summary>
    Public Function CompareFiles(ByVal File1 As String, ByVal File2 As String) As CompareResults
        Dim _BlockSize As Long
        Dim _DataBlock() As Byte
        Dim _FileInfoFirst As System.IO.FileInfo
        Dim _FileInfoSecond As System.IO.FileInfo
        Dim _CheckSumFirst As String = String.Empty
        Dim _CheckSumSecond As String = String.Empty
        Dim _Started As Date

        Try
            ' Returns Error without touching the log, so LogData still shows the running
            ' operation.
            If Me.WorkState <> WorkStates.Ready Then Return CompareResults.Error

            CompareFiles = CompareResults.NoResult
            Me._WorkState = WorkStates.Initializing
            _Started = Now
            Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("INFO: Start work at " & _Started.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            Me._TimeNeeded = New TimeSpan
            Me._AbbortFlag = False
            Me._BlocksToHandle = 0
            Me._ProgressCheck = 0

            _BlockSize = Me._BlockSizeMultiple * cBASEBLOCKSIZE
            ReDim _DataBlock(0 To CInt(_BlockSize - 1))
            _FileInfoFirst = New System.IO.FileInfo(File1)
            _FileInfoSecond = New System.IO.FileInfo(File2)
            ' The state shows Comparing even during the existence checks that follow.
            Me._WorkState = WorkStates.Comparing
            If Not _FileInfoFirst.Exists Then
                Me._SbLog.AppendLine("FAILURE: File 1 not existing. Filename: """ & File1 & """")
                Me._TimeNeeded = Now.Subtract(_Started)
                Return CompareResults.Error
            End If
            If Not _FileInfoSecond.Exists Then
                Me._SbLog.AppendLine("FAILURE: File 2 not existing. Filename: """ & File2 & """")
                Me._TimeNeeded = Now.Subtract(_Started)
                Return CompareResults.Error
            End If
            ' Files of different lengths are reported as Different without reading any content,
            ' and the stop line still gets written by the Finally block.
            If _FileInfoFirst.Length <> _FileInfoSecond.Length Then
                Me._SbLog.AppendLine("INFO: Filelength is different. First file: " & _FileInfoFirst.Length.ToString("#,##0") & " <-> Second file: " & _FileInfoSecond.Length.ToString("#,##0"))
                Me._TimeNeeded = Now.Subtract(_Started)
                Return CompareResults.Different
            End If

            Dim _FsFirst As FileStream = Nothing
            Dim _FsSecond As FileStream = Nothing
            ' Both files have the same length here, so one block count covers both loops.
            Me._BlocksToHandle = CInt((_FileInfoFirst.Length \ _BlockSize) + 1)

            Try
                Dim _Sha1Managed As New Security.Cryptography.SHA1Managed()
                Dim _BytesReadFirst As Integer = 0
                Dim _BytesReadSecond As Integer = 0
                _FsFirst = New FileStream(File1, FileMode.Open, FileAccess.Read)
                _FsSecond = New FileStream(File2, FileMode.Open, FileAccess.Read)
                ' Equal is assumed and kept unless a block differs; an abort later replaces it
                ' with NoResult.
                CompareFiles = CompareResults.[Equal]
                Do
                    _BytesReadFirst = _FsFirst.Read(_DataBlock, 0, _DataBlock.Length)
                    ' The first file's block must be hashed before the second read, because both
                    ' reads share one buffer and the second read overwrites it.
                    _CheckSumFirst = Convert.ToBase64String(_Sha1Managed.ComputeHash(_DataBlock))
                    _BytesReadSecond = _FsSecond.Read(_DataBlock, 0, _DataBlock.Length)
                    _CheckSumSecond = Convert.ToBase64String(_Sha1Managed.ComputeHash(_DataBlock))

                    ' Exit Do skips the progress event for the differing block, so CheckProgress
                    ' holds the zero-based index of the first block that differed.
                    If _CheckSumFirst <> _CheckSumSecond Then
                        CompareFiles = CompareResults.[Different]
                        Exit Do
                    End If

                    If FireEvents Then
                        Dim _CustomEventArg As New TmxFileCopyProgressEventArgs(Me.CheckProgress, Me.BlocksToHandle)
                        Try
                            RaiseEvent KsWorkProgress(Me, _CustomEventArg)
                        Catch ex As Exception
                            Me._SbLog.AppendLine("ERROR CALLBACK [" & ex.GetType.ToString() & "] fire ""WorkProgress"" -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
                        End Try
                        Me._AbbortFlag = Me._AbbortFlag Or _CustomEventArg.Abbort
                    End If
                    Me._ProgressCheck += 1
                Loop Until (_BytesReadFirst < _DataBlock.Length) Or (_BytesReadSecond < _DataBlock.Length) Or Me._AbbortFlag
                ' An abort replaces Equal or Different with NoResult, since not all blocks were
                ' compared.
                If Me._AbbortFlag Then
                    CompareFiles = CompareResults.NoResult
                    Me._SbLog.AppendLine("FAILURE: Processing abborted! (on verify)")
                    Me._TimeNeeded = Now.Subtract(_Started)
                End If
            Catch exIO As Exception
                ' A read failure, for example a file locked by another process, gives Error.
                CompareFiles = CompareResults.Error
                If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
                Me._SbLog.AppendLine("ERROR [" & exIO.GetType.ToString() & "] -> " & exIO.Message.Replace(vbCrLf, "<CrLf>"))
            Finally
                If _FsFirst IsNot Nothing Then
                    Try
                        _FsFirst.Close()
                        _FsFirst.Dispose()
                        _FsFirst = Nothing
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
                If _FsSecond IsNot Nothing Then
                    Try
                        _FsSecond.Close()
                        _FsSecond.Dispose()
                        _FsSecond = Nothing
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
            End Try

        Catch ex As Exception
            CompareFiles = CompareResults.Error
            If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("ERROR [" & ex.GetType.ToString() & "] -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
        Finally
            Me._SbLog.AppendLine("INFO: Stop work at " & Now.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            ' Clears the busy state on every path, including the early length and existence
            ' returns.
            Me._WorkState = WorkStates.Ready
        End Try
    End Function

#End Region

#Region "Get hash of file"

    Public Function GetHashOfFile() As Boolean
        Return GetHashOfFile(Me.SourceFile)
    End Function
    ''' <summary>
    ''' Computes the per-block SHA-1 list and its summary hash for one file. It fills CheckSumData
    ''' and ChecksumOfChecksum only when the whole file was read without an abort, and returns True
    ''' in that case.
    ''' </summary>
    Public Function GetHashOfFile(ByVal FileName As String) As Boolean
        Dim _BlockSize As Long
        Dim _DataBlock() As Byte
        Dim _FileInfo As System.IO.FileInfo
        Dim _Started As Date

        Try
            If Me.WorkState <> WorkStates.Ready Then Return False

            GetHashOfFile = True
            Me._WorkState = WorkStates.Initializing
            _Started = Now
            Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("INFO: Start work at " & _Started.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            Me._TimeNeeded = New TimeSpan
            Me._AbbortFlag = False
            Me._BlocksToHandle = 0
            Me._ProgressCheck = 0
            Me._CheckOfCheck = String.Empty
            Me._CheckSumData = String.Empty

            _BlockSize = Me._BlockSizeMultiple * cBASEBLOCKSIZE
            ReDim _DataBlock(0 To CInt(_BlockSize - 1))
            ' Hashing reports the Comparing state; there is no separate hashing state.
            Me._WorkState = WorkStates.Comparing
            _FileInfo = New System.IO.FileInfo(FileName)
            If Not _FileInfo.Exists Then
                Me._SbLog.AppendLine("FAILURE: File  not existing. Filename: """ & FileName & """")
                Me._TimeNeeded = Now.Subtract(_Started)
                Return False
            End If

            Dim _FsSource As FileStream = Nothing
            ' Uses the same block count formula as CopyFile, so a 3 MB file with 1 MB blocks gives
            ' 4 events.
            Me._BlocksToHandle = CInt((_FileInfo.Length \ _BlockSize) + 1)

            Try
                Dim _Sha1Managed As New Security.Cryptography.SHA1Managed()
                Dim _BytesRead As Integer = 0
                Dim _LogChecksums As New StringBuilder()
                _FsSource = New FileStream(FileName, FileMode.Open, FileAccess.Read)
                Do
                    _BytesRead = _FsSource.Read(_DataBlock, 0, _DataBlock.Length)
                    ' The whole buffer is hashed the same way as in CopyFile, which keeps the
                    ' results comparable for the same block size.
                    _LogChecksums.AppendLine(Convert.ToBase64String(_Sha1Managed.ComputeHash(_DataBlock)))

                    If FireEvents Then
                        Dim _CustomEventArg As New TmxFileCopyProgressEventArgs(Me.CheckProgress, Me.BlocksToHandle)
                        Try
                            RaiseEvent KsWorkProgress(Me, _CustomEventArg)
                        Catch ex As Exception
                            Me._SbLog.AppendLine("ERROR CALLBACK [" & ex.GetType.ToString() & "] fire ""WorkProgress"" -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
                        End Try
                        Me._AbbortFlag = Me._AbbortFlag Or _CustomEventArg.Abbort
                    End If
                    Me._ProgressCheck += 1
                Loop Until (_BytesRead < _DataBlock.Length) Or Me._AbbortFlag
                ' An aborted run leaves both checksum properties empty, as they were cleared at
                ' the start.
                If Me._AbbortFlag Then
                    GetHashOfFile = False
                    Me._SbLog.AppendLine("FAILURE: Processing abborted! (on verify)")
                    Me._TimeNeeded = Now.Subtract(_Started)
                Else
                    ' Each line is one block hash, and the summary hash is taken over the ASCII
                    ' bytes of this text, the same as in CopyFile.
                    Me._CheckSumData = _LogChecksums.ToString()
                    Me._CheckOfCheck = Convert.ToBase64String(_Sha1Managed.ComputeHash(New ASCIIEncoding().GetBytes(Me._CheckSumData)))
                End If
            Catch exIO As Exception
                GetHashOfFile = False
                If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
                Me._SbLog.AppendLine("ERROR [" & exIO.GetType.ToString() & "] -> " & exIO.Message.Replace(vbCrLf, "<CrLf>"))
            Finally
                If _FsSource IsNot Nothing Then
                    Try
                        _FsSource.Close()
                        _FsSource.Dispose()
                        _FsSource = Nothing
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
            End Try
        Catch ex As Exception
            GetHashOfFile = False
            If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("ERROR [" & ex.GetType.ToString() & "] -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
        Finally
            Me._SbLog.AppendLine("INFO: Stop work at " & Now.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            Me._WorkState = WorkStates.Ready
        End Try
    End Function

#End Region

#Region "Delete file"

    Public Function DeleteFile() As Boolean
        Return DeleteFile(Me.SourceFile)
    End Function
    ''' <summary>
    ''' Overwrites the file DeleteRuns times with a fixed text pattern, truncates it to zero,
    ''' renames it to a random name in the same folder and deletes it. Returns False if the file is
    ''' missing, the run is aborted or any step throws.
    ''' </summary>
    Public Function DeleteFile(ByVal FileName As String) As Boolean
        Dim _DataBlock() As Byte
        Dim _FileInfo As System.IO.FileInfo
        Dim _Started As Date

        Try
            If Me.WorkState <> WorkStates.Ready Then Return False

            DeleteFile = True
            Me._WorkState = WorkStates.Initializing
            _Started = Now
            Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("INFO: Start work at " & _Started.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            Me._TimeNeeded = New TimeSpan
            Me._AbbortFlag = False
            Me._BlocksToHandle = 0
            Me._ProgressCheck = 0

            ' The 16-character text repeated 65,536 times gives 1,048,576 ASCII bytes, a fixed 1
            ' MB pattern. This does not depend on HandlingBlockSize.
            _DataBlock = New ASCIIEncoding().GetBytes(New StringBuilder().Insert(0, "IamAdeletedFile_", 65536).ToString())

            Me._WorkState = WorkStates.Deleting
            _FileInfo = New System.IO.FileInfo(FileName)
            If Not _FileInfo.Exists Then
                Me._SbLog.AppendLine("FAILURE: File  not existing. Filename: """ & FileName & """")
                Me._TimeNeeded = Now.Subtract(_Started)
                Return False
            End If

            Dim _FsTarget As FileStream = Nothing
            ' Counts one event per full or partial 1 MB block, and one for an empty file, per
            ' pass. A 2.5 MB file with 3 runs gives 3 * 3 = 9.
            Me._BlocksToHandle = CInt((_FileInfo.Length - 1) \ _DataBlock.Length + 1) * DeleteRuns

            Try
                Dim _LengthCounter As Long = 0
                Dim _LogChecksums As New StringBuilder()
                ' delete pass loop
                For _DeletePass As Integer = 1 To DeleteRuns()
                    _LengthCounter = 0
                    ' Each pass opens the file again from offset 0 with FileShare.None, so no
                    ' other process can open it during the pass.
                    _FsTarget = New FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    ' repeat over blocks in filestream
                    Do
                        ' Full pattern blocks are written while more than one block remains. The
                        ' last write is cut to the remaining byte count, so the file never grows.
                        If _FsTarget.Length - _LengthCounter > _DataBlock.Length Then
                            _FsTarget.Write(_DataBlock, 0, _DataBlock.Length)
                            _LengthCounter = _LengthCounter + _DataBlock.Length
                        Else
                            ' For a 2.5 MB file the third write is 524,288 bytes. For an empty
                            ' file this writes 0 bytes and ends the pass after one event.
                            _FsTarget.Write(_DataBlock, 0, CInt(_FsTarget.Length - _LengthCounter))
                            _LengthCounter = _FsTarget.Length
                        End If

                        If FireEvents Then
                            Dim _CustomEventArg As New TmxFileCopyProgressEventArgs(Me.CheckProgress, Me.BlocksToHandle)
                            Try
                                RaiseEvent KsWorkProgress(Me, _CustomEventArg)
                            Catch ex As Exception
                                Me._SbLog.AppendLine("ERROR CALLBACK [" & ex.GetType.ToString() & "] fire ""WorkProgress"" -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
                            End Try
                            Me._AbbortFlag = Me._AbbortFlag Or _CustomEventArg.Abbort
                        End If
                        Me._ProgressCheck += 1
                    Loop Until _FsTarget.Length - _LengthCounter = 0 Or Me._AbbortFlag
                    ' An abort stops after the current block, so the file may be only partly
                    ' overwritten and is neither truncated nor renamed. The Finally block closes
                    ' the stream.
                    If Me._AbbortFlag Then
                        DeleteFile = False
                        Me._SbLog.AppendLine("FAILURE: Processing abborted! (on verify)")
                        Me._TimeNeeded = Now.Subtract(_Started)
                        Return False
                    Else
                        _FsTarget.Flush()
                        _FsTarget.Close()
                        _FsTarget.Dispose()
                        _FsTarget = Nothing
                    End If
                Next
                ' FileMode.Truncate opens the existing file and cuts its length to zero after all
                ' passes.
                _FsTarget = New FileStream(FileName, FileMode.Truncate)
                _FsTarget.Flush()
                _FsTarget.Close()
                _FsTarget.Dispose()
                _FsTarget = Nothing
                ' The backslash check keeps a root folder path such as C:\ from getting a doubled
                ' separator.
                Dim _NewFileName As String = _FileInfo.DirectoryName
                If _NewFileName.EndsWith("\") Then
                    _NewFileName = _NewFileName & Path.GetRandomFileName()
                Else
                    _NewFileName = _NewFileName & "\" & Path.GetRandomFileName()
                End If
                ' MoveTo points the FileInfo at the new path, so the following Delete removes the
                ' renamed file.
                _FileInfo.MoveTo(_NewFileName)
                _FileInfo.Delete()
            Catch exIO As Exception
                ' A failure in any pass, the truncation, the rename or the delete returns False.
                ' Steps already done stay done.
                DeleteFile = False
                If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
                Me._SbLog.AppendLine("ERROR [" & exIO.GetType.ToString() & "] -> " & exIO.Message.Replace(vbCrLf, "<CrLf>"))
            Finally
                If _FsTarget IsNot Nothing Then
                    Try
                        _FsTarget.Close()
                        _FsTarget.Dispose()
                        _FsTarget = Nothing
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
            End Try
        Catch ex As Exception
            DeleteFile = False
            If Me._SbLog Is Nothing Then Me._SbLog = New StringBuilder()
            Me._SbLog.AppendLine("ERROR [" & ex.GetType.ToString() & "] -> " & ex.Message.Replace(vbCrLf, "<CrLf>"))
        Finally
            Me._SbLog.AppendLine("INFO: Stop work at " & Now.ToString("dd/MM/yyyy HH:mm:ss.fff"))
            ' Sets Ready on every path, including the early Return inside the pass loop.
            Me._WorkState = WorkStates.Ready
        End Try
    End Function

#End Region


End Class
