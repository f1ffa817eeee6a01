' Wraps one FileStream held in _FleStrm and does chunked file work on it in 1 MiB buffers:
' appending data with a read-back check, overwriting content in several passes before deleting,
' copying, comparing, hashing, and password encryption or decryption. Most public operations check
' _IsBussy and IsDisposed first, set the flag inside Try and clear it in Finally, so a second call
' on the same instance during one of them returns a failure value. The stream is opened lazily by
' WriteData, or explicitly by OpenFile or OpenByKIF, and the stream-based operations expect it to
' be open already. MakeInfoFile records the size, the chunked hash and an optional encrypted copy
' of the open file through KsInfoFile, and CheckByInfoFile later checks those records and can
' rebuild the clear file from the encrypted one. Long loops report progress through TaskProgress
' when FireEvents is set.
Option Explicit On
Option Strict On
Imports ObleZa.Common20.Security
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace FileHandling
    Public Class KsSaveFileHandling
        Implements IDisposable

        ''' <summary>
        ''' The crypt token is stored as CryptType, and the hash token as both FileHashType and
        ''' CryptHashType, in the info file that MakeInfoFile writes. The extension is used to name
        ''' the encrypted sibling of the open file.
        ''' </summary>
        Const cCRYPTTYPETOKKEN As String = "KsFileCyrpt 1.0"
        Const cCRYPTFILESTDEXT As String = ".KCPT"
        Const cHASHTYPETOKKEN As String = "KsFileHash 1.0"

        ''' <summary>
        ''' TaskProgress is raised from the chunk loops only while _FireEvents is True.
        ''' CompareResults is raised from CompareFile only when its FireResultEvent argument is
        ''' True, whatever FireEvents is set to.
        ''' </summary>
        Public Event TaskProgress As KsFileHdlEventHandler
        Public Event CompareResults As KsFileCompareEventHandler

        ''' <summary>
        ''' The one stream the instance owns. Nothing means closed. Append, copy, compare, hash and
        ''' crypt operations read from or write to it without opening it themselves.
        ''' </summary>
        Private _FleStrm As FileStream
        Private _FileNamePath As String = String.Empty
        ''' <summary>
        ''' A guard against overlapping operations on the same instance. Guarded methods return
        ''' False, -1 or an empty string while it is set, and clear it in their Finally blocks.
        ''' </summary>
        Private _IsBussy As Boolean = False
        Private _KeepFileOpen As Boolean = False
        ''' <summary>
        ''' The number of overwrite passes in pvtDelData. It starts at 7, and the DeleteTimes setter
        ''' keeps it between 1 and 99.
        ''' </summary>
        Private _DelTimes As Integer = 7
        Private _FireEvents As Boolean

#Region " New's.."
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Only records the trimmed path. No stream is opened until WriteData, OpenFile or
        ''' OpenByKIF runs.
        ''' </summary>
        Public Sub New(ByVal FileName As String)
            MyBase.New()
            Me.FileNamePath = FileName
        End Sub
        ''' <summary>
        ''' KeepOpen decides whether WriteData closes the stream after each successful write or
        ''' keeps it for the next call.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal KeepOpen As Boolean)
            MyBase.New()
            Me.FileNamePath = FileName
            Me.KeepFileOpen = KeepOpen
        End Sub
#End Region
#Region " Properties..."
        ''' <summary>
        ''' True only when a stream exists and reports read, write and seek support. A FileStream
        ''' that has been closed reports False for all three, so a closed but still referenced
        ''' stream reads as not open.
        ''' </summary>
        Public ReadOnly Property IsOpen() As Boolean
            Get
                Try
                    If _FleStrm Is Nothing Then
                        Return False
                    End If
                    With _FleStrm
                        Return (.CanWrite And .CanRead And .CanSeek)
                    End With
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Prefixing String.Empty turns Nothing into an empty string before Trim.
        ''' </summary>
        Public Property FileNamePath() As String
            Get
                Return _FileNamePath
            End Get
            Set(ByVal Value As String)
                Try
                    Dim tmpVal As String = (String.Empty & Value).Trim
                    ' With a stream open, a new name is taken only after the current stream has
                    ' been closed. A name equal to the current one ignoring case changes nothing.
                    ' For example, with "C:\a.dat" open, setting "c:\A.DAT " leaves both the
                    ' stream and the stored spelling as they are.
                    If _FleStrm IsNot Nothing Then
                        If Not _FileNamePath.ToLower.Equals(tmpVal.ToLower) Then
                            ' The private CloseFile takes its argument ByRef, so this call also
                            ' sets _FleStrm to Nothing.
                            If CloseFile(_FleStrm) Then
                                _FileNamePath = tmpVal
                            End If
                        End If
                    Else
                        _FileNamePath = (String.Empty & Value).Trim
                    End If
                Catch ex As Exception
                    'exception silently
                End Try
            End Set
        End Property
        Public Property KeepFileOpen() As Boolean
            Get
                Return _KeepFileOpen
            End Get
            Set(ByVal Value As Boolean)
                _KeepFileOpen = Value
            End Set
        End Property
        Public Property FireEvents() As Boolean
            Get
                Return _FireEvents
            End Get
            Set(ByVal Value As Boolean)
                _FireEvents = Value
            End Set
        End Property
        ''' <summary>
        ''' Clamped to 1..99. For example, 0 becomes 1, 150 becomes 99, and 5 stays 5.
        ''' </summary>
        Public Property DeleteTimes() As Integer
            Get
                Return _DelTimes
            End Get
            Set(ByVal Value As Integer)
                Select Case Value
                    Case Is < 1
                        _DelTimes = 1
                    Case Is > 99
                        _DelTimes = 99
                    Case Else
                        _DelTimes = Value
                End Select
            End Set
        End Property
        Public ReadOnly Property IsBussy() As Boolean
            Get
                Return _IsBussy
            End Get
        End Property
        ''' <summary>
        ''' Each token has an instance form and a Shared form that return the same constant, so
        ''' callers without an instance can read the values too.
        ''' </summary>
        Public ReadOnly Property CryptFileStdExt() As String
            Get
                Return cCRYPTFILESTDEXT
            End Get
        End Property
        Public Shared ReadOnly Property sCryptFileStdExt() As String
            Get
                Return cCRYPTFILESTDEXT
            End Get
        End Property
        Public ReadOnly Property CryptTypeTokken() As String
            Get
                Return cCRYPTTYPETOKKEN
            End Get
        End Property
        Public Shared ReadOnly Property sCryptTypeTokken() As String
            Get
                Return cCRYPTTYPETOKKEN
            End Get
        End Property
        Public ReadOnly Property HashTypeTokken() As String
            Get
                Return cHASHTYPETOKKEN
            End Get
        End Property
        Public Shared ReadOnly Property sHashTypeTokken() As String
            Get
                Return cHASHTYPETOKKEN
            End Get
        End Property
#End Region
#Region " Main entry's..."
        ''' <summary>
        ''' Synchronized locks on this instance for the whole call, on top of the _IsBussy check.
        ''' The data is appended at the end of the file through HandleData, which reads it back and
        ''' compares it, and True is returned only after that check passes.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteData(ByVal Data As Byte()) As Boolean
            If IsBussy Or IsDisposed Then Return False
            Try
                _IsBussy = True
                ' The private OpenFile overload opens _FileNamePath with exclusive sharing and
                ' retries. Returning False here still runs Finally, so _IsBussy is reset.
                If _FleStrm Is Nothing Then
                    If OpenFile(_FileNamePath, _FleStrm) = False Then Return False
                Else
                    If Not (_FleStrm.CanWrite And _FleStrm.CanRead And _FleStrm.CanSeek) Then
                        Return False
                    End If
                End If
                If HandleData(Data, _FleStrm) Then
                    ' The stream is closed after a good write unless KeepFileOpen is set. Then the
                    ' next call reopens it lazily.
                    If _KeepFileOpen = False Then
                        CloseFile(_FleStrm)
                    End If
                    Return True
                End If
                ' After a failed check the stream is closed whatever KeepFileOpen says, so the
                ' next call starts from a freshly opened file.
                CloseFile(_FleStrm)
                Return False
            Catch ex As Exception
                Try
                    CloseFile(_FleStrm)
                Catch exi As Exception

                End Try
                Return False
            Finally
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' Overwrites the open file _DelTimes times through pvtDelData, closes it, renames it to a
        ''' random name in the same folder, and deletes it under that name. It needs _FleStrm to be
        ''' open; with Nothing, pvtDelData fails inside its own Try and this returns False.
        ''' </summary>
        Public Function SaveDeleteFile() As Boolean
            If IsBussy Or IsDisposed Then Return False
            Try
                _IsBussy = True
                Dim tmpFile As String
                If pvtDelData(_FleStrm) Then
                    ' Path.GetRandomFileName yields a name such as "abcd1234.efg". With "xyz"
                    ' appended it becomes "abcd1234.efgxyz" in the same directory.
                    tmpFile = Path.GetDirectoryName(_FileNamePath) & "\" & Path.GetRandomFileName & "xyz"
                    ' The public CloseFile also returns True when nothing is open, and it clears
                    ' _FleStrm before the move.
                    If CloseFile() Then
                        File.Move(_FileNamePath, tmpFile)
                        File.Delete(tmpFile)
                        Return True
                    End If
                End If
                Return False
            Catch ex As Exception
                Return False
            Finally
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' Copies the open stream into a new file chunk by chunk. Each chunk goes through
        ''' HandleData, so every piece is read back and compared. The destination must not exist
        ''' yet, and a missing folder is created. The source position is set to 0 first and is left
        ''' at the end afterwards.
        ''' </summary>
        Public Function SaveCopyFile(ByVal DestFile As String) As Boolean
            Dim tmpFStrm As FileStream = Nothing
            If IsBussy Or IsDisposed Then Return False
            Try
                Const cFileBuffer As Integer = 1024 * 1024
                _IsBussy = True
                SaveCopyFile = True
                Dim fInfo As New FileInfo(DestFile)
                ' Returning here leaves tmpFStrm as Nothing. CloseFile in Finally accepts Nothing
                ' and returns True.
                If fInfo.Exists Then Return False
                If fInfo.Directory.Exists = False Then
                    fInfo.Directory.Create()
                End If
                ' The destination is opened ReadWrite, not write-only, because HandleData reads
                ' back what it wrote.
                tmpFStrm = New FileStream(DestFile, FileMode.CreateNew, FileAccess.ReadWrite)
                fInfo = Nothing
                Dim tmpData(cFileBuffer - 1) As Byte
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                Dim StreamLenght As Long = _FleStrm.Length
                Dim StreamRead As Long = 0
                Dim Readed As Integer
                _FleStrm.Position = 0
                ' The loop stops after the first short read. A 2.5 MiB source takes reads of 1
                ' MiB, 1 MiB and 0.5 MiB. An exactly 2 MiB source takes a third read of 0 bytes,
                ' which HandleData appends as nothing and passes.
                Do
                    Readed = _FleStrm.Read(tmpData, 0, cFileBuffer)
                    StreamRead += Readed
                    ' The function-name variable carries the result, so a normal end of the loop
                    ' returns the result of the last chunk.
                    SaveCopyFile = HandleData(tmpData, 0, Readed, tmpFStrm)
                    If SaveCopyFile = False Then Return False
                    If _FireEvents Then
                        ' Progress reports the bytes read so far against the source length, with a
                        ' fixed label.
                        ActData = New KsFileHandleProgressEventArgs(StreamRead, StreamLenght, "Copy data")
                        RaiseEvent TaskProgress(Me, ActData)
                    End If
                Loop Until Readed < cFileBuffer
            Catch ex As Exception
                Return False
            Finally
                CloseFile(tmpFStrm)
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' AndAlso deletes the original only after the copy succeeded. Each callee sets and clears
        ''' _IsBussy itself, so this method only checks it.
        ''' </summary>
        Public Function SaveMoveFile(ByVal DestFile As String) As Boolean
            If IsBussy Or IsDisposed Then Return False
            Return SaveCopyFile(DestFile) AndAlso SaveDeleteFile()
        End Function
        ''' <summary>
        ''' Appends another file to the open stream in 1 MiB chunks, each verified by HandleData.
        ''' _FleStrm is not opened here; if it is Nothing, HandleData returns False for the first
        ''' chunk.
        ''' </summary>
        Public Function SaveFileAdd(ByVal FileToAdd As String) As Boolean
            Dim tmpFStrm As FileStream = Nothing
            Dim tmpRslt As Boolean = True
            If IsBussy Or IsDisposed Then Return False
            Try
                Const cFileBuffer As Integer = 1024 * 1024
                _IsBussy = True
                Dim fInfo As New FileInfo(FileToAdd)
                If fInfo.Exists = False Then Return False
                tmpFStrm = New FileStream(FileToAdd, FileMode.Open, FileAccess.Read)
                fInfo = Nothing
                Dim tmpData(cFileBuffer - 1) As Byte
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                Dim StreamLenght As Long = tmpFStrm.Length
                Dim StreamRead As Long = 0
                Dim Readed As Integer
                tmpFStrm.Position = 0
                Do
                    Readed = tmpFStrm.Read(tmpData, 0, cFileBuffer)
                    StreamRead += Readed
                    ' On a failed chunk the loop is left and tmpRslt returns False. Chunks written
                    ' before it stay appended.
                    tmpRslt = HandleData(tmpData, 0, Readed, _FleStrm)
                    If tmpRslt = False Then Exit Do
                    If _FireEvents Then
                        ActData = New KsFileHandleProgressEventArgs(StreamRead, StreamLenght, "Add data")
                        RaiseEvent TaskProgress(Me, ActData)
                    End If
                Loop Until Readed < cFileBuffer
            Catch ex As Exception
                Return False
            Finally
                ' Only the source file is closed. _FleStrm stays open for further appends.
                pvtCloseFStrm(tmpFStrm)
                _IsBussy = False
            End Try
            Return tmpRslt
        End Function
        ''' <summary>
        ''' Appends every file matching FilePattern (default "*.*") in DirName, optionally with
        ''' subfolders, through SaveFileAdd, and stops at the first failure with the earlier files
        ''' already appended. Only after all appends succeeded are the source files deleted, each
        ''' one overwritten first when DeleteSave is set. No busy guard runs here; each SaveFileAdd
        ''' call checks and sets _IsBussy itself.
        ''' </summary>
        Public Function SaveDirectoryAdd(ByVal DirName As String, ByVal WithSubDirs As Boolean, ByVal FilePattern As String, ByVal DeleteFiles As Boolean, ByVal DeleteSave As Boolean) As Boolean
            Dim tmpFStrm As FileStream = Nothing
            Try
                If String.IsNullOrEmpty(FilePattern) Then FilePattern = "*.*"
                Dim fInfo As FileInfo
                Dim dInfo As New DirectoryInfo(DirName)
                Dim fLst() As FileInfo
                If dInfo.Exists = False Then Return False
                If WithSubDirs Then
                    fLst = dInfo.GetFiles(FilePattern, SearchOption.AllDirectories)
                Else
                    fLst = dInfo.GetFiles(FilePattern, SearchOption.TopDirectoryOnly)
                End If
                dInfo = Nothing
                For Each fInfo In fLst
                    ' Skips the instance's own file so it is not appended to itself. FullName is
                    ' absolute, so the match works only when _FileNamePath holds the same absolute
                    ' path, ignoring case.
                    If Not (fInfo.FullName.ToLower = _FileNamePath.ToLower) Then
                        If SaveFileAdd(fInfo.FullName) = False Then
                            Return False
                        End If
                    End If
                Next
                If DeleteFiles Then
                    For Each fInfo In fLst
                        If Not (fInfo.FullName.ToLower = _FileNamePath.ToLower) Then
                            If DeleteSave Then
                                Try
                                    ' The exclusive open and the overwrite are wrapped so that an
                                    ' error leaves the file to the plain delete below. The nested
                                    ' Finally blocks let each cleanup step run even when the one
                                    ' before it throws, and they end with tmpFStrm set to Nothing.
                                    tmpFStrm = New FileStream(fInfo.FullName, FileMode.Open, FileAccess.ReadWrite)
                                    pvtDelData(tmpFStrm)
                                Catch exd As Exception

                                Finally
                                    If tmpFStrm IsNot Nothing Then
                                        Try
                                            If tmpFStrm.CanWrite Then tmpFStrm.Flush()
                                        Finally
                                            Try
                                                tmpFStrm.Close()
                                            Finally
                                                Try
                                                    tmpFStrm.Dispose()
                                                Finally
                                                    tmpFStrm = Nothing
                                                End Try
                                            End Try
                                        End Try
                                    End If
                                End Try
                            End If
                            ' Runs whether or not the overwrite succeeded, because exceptions from
                            ' the overwrite step are caught and dropped above.
                            fInfo.Delete()
                        End If
                    Next
                End If
                Return True
            Catch ex As Exception
                Return False
            Finally
                ' Releases a stream that is still referenced when an exception leaves the method.
                If tmpFStrm IsNot Nothing Then
                    Try
                        tmpFStrm.Close()
                    Finally
                        Try
                            tmpFStrm.Dispose()
                        Finally
                            tmpFStrm = Nothing
                        End Try
                    End Try
                End If
            End Try
        End Function
        ''' <summary>
        ''' Returns the number of differing bytes, or -1 when busy, disposed, on a missing compare
        ''' file or on an error. A difference in length is not counted. The comparison runs only
        ''' over the bytes read from both files.
        ''' </summary>
        Public Function CompareFile(ByVal FileToCompare As String, ByVal FireResultEvent As Boolean) As Long
            If IsBussy Or IsDisposed Then Return -1
            Dim DiffBytes As Long = 0
            Dim tmpFStrm As FileStream = Nothing
            Try
                Const cFileBuffer As Integer = 1024 * 1024
                Dim tmpReaded As Integer
                Dim tmpData(cFileBuffer - 1) As Byte
                Dim tmpCmp(cFileBuffer - 1) As Byte
                Dim tmpCnt As Long = 0
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                Dim tmpCmpRslt As KsFileCompareEventArgs = Nothing
                Dim ActBytePos As Long
                ActBytePos = -1
                Dim tmpStrmFLn As Long
                Dim tmpStrmCLn As Long
                Dim tmpHash As String = String.Empty
                Dim tmpCmpr As String = String.Empty
                Dim tmpHSHObj As New KsHashing
                _IsBussy = True
                Dim fInfo As New FileInfo(FileToCompare)
                ' For a missing file tmpFStrm stays Nothing, so the Length access below throws and
                ' the Catch returns -1.
                If fInfo.Exists = False Then
                    DiffBytes = -1
                Else
                    tmpFStrm = New FileStream(FileToCompare, FileMode.Open, FileAccess.Read)
                End If
                fInfo = Nothing
                If tmpFStrm.Length <> _FleStrm.Length Then
                End If
                ' Progress is measured against the compare file, because its short read ends the
                ' loop.
                tmpStrmCLn = tmpFStrm.Length
                tmpStrmFLn = 0

                tmpFStrm.Position = 0
                _FleStrm.Position = 0
                ' Both streams are read in step from position 0. Each pass compares only the bytes
                ' both reads returned. For example, with this file 3 MiB long and the compare file
                ' 1.5 MiB long, pass one compares 1 MiB, pass two compares 0.5 MiB, and the loop
                ' ends with the last 1.5 MiB of this file unexamined.
                Do
                    Dim tmpFReaded As Integer = _FleStrm.Read(tmpData, 0, cFileBuffer)
                    tmpReaded = tmpFStrm.Read(tmpCmp, 0, cFileBuffer)
                    tmpStrmFLn += tmpReaded
                    For tmpRdCnt As Integer = 0 To Math.Min(tmpFReaded, tmpReaded) - 1
                        If tmpData(tmpRdCnt) <> tmpCmp(tmpRdCnt) Then
                            DiffBytes += 1
                            If FireResultEvent Then
                                ' This is the absolute offset of the differing byte. Block 2,
                                ' index 10 gives 2 * 1048576 + 10 = 2097162. tmpCnt is a Long, so
                                ' the product does not overflow for large files.
                                ActBytePos = (tmpCnt * cFileBuffer) + tmpRdCnt
                                tmpCmpRslt = New KsFileCompareEventArgs(ActBytePos, tmpData(tmpRdCnt), tmpCmp(tmpRdCnt))
                                RaiseEvent CompareResults(Me, tmpCmpRslt)
                                ' A handler can set Abort to stop the comparison. The count found
                                ' so far is then returned.
                                If tmpCmpRslt.Abort Then Exit Do
                            End If
                        End If
                    Next
                    If _FireEvents Then
                        ActData = New KsFileHandleProgressEventArgs(tmpStrmFLn, tmpStrmCLn, "Compare file (detailed)")
                        RaiseEvent TaskProgress(Me, ActData)
                    End If
                    tmpCnt += 1
                Loop Until tmpReaded < cFileBuffer
                Return DiffBytes
            Catch ex As Exception
                Return -1
            Finally
                pvtCloseFStrm(tmpFStrm)
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' Opens a file only when no stream is held; otherwise it returns False without touching
        ''' the current one. It makes one attempt with OpenOrCreate and no FileShare argument,
        ''' unlike the private retrying overload, and stores FileName as given, without trimming.
        ''' </summary>
        Public Function OpenFile(ByVal FileName As String) As Boolean
            Try
                If _FleStrm IsNot Nothing Then Return False
                Dim fInfo As New FileInfo(FileName)
                If fInfo.Exists = False Then
                    If fInfo.Directory.Exists = False Then
                        fInfo.Directory.Create()
                    End If
                End If
                _FleStrm = New FileStream(FileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                _FileNamePath = FileName
                fInfo = Nothing
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function OpenByKIF(ByVal InfoFilePathName As String) As Boolean
            Return OpenByKIF(InfoFilePathName, False)
        End Function
        ''' <summary>
        ''' Reads an info file through KsInfoFile and opens either the clear data file or the
        ''' encrypted file it names, which OpenCrypt selects. A negative recorded size counts as no
        ''' entry. The name is resolved against the info file's folder by pvtInfoFilePath, and the
        ''' open still fails if a stream is already held.
        ''' </summary>
        Public Function OpenByKIF(ByVal InfoFilePathName As String, ByVal OpenCrypt As Boolean) As Boolean
            Dim DirName As String
            Dim InfoFile As KsInfoFile
            Try
                OpenByKIF = True
                InfoFile = Nothing
                DirName = String.Empty
                Dim InfiFile As New FileInfo(InfoFilePathName)
                If InfiFile.Exists = False Then Return False
                InfoFile = New KsInfoFile
                If InfoFile.ReadFromFile(InfoFilePathName) = False Then Return False
                DirName = InfiFile.DirectoryName
                ' pvtInfoFilePath normalizes the separator again, so this only makes the folder
                ' string uniform.
                If DirName.EndsWith("\") = False Then DirName &= "\"
                InfiFile = Nothing
                If OpenCrypt Then
                    If String.IsNullOrEmpty(InfoFile.CryptFileName) Or InfoFile.CryptFileSize < 0 Then Return False
                    ' MakeInfoFile stores full paths. Path.Combine returns such an absolute name
                    ' unchanged, and pvtInfoFilePath accepts it only if it lies inside the info
                    ' file's folder.
                    Dim tmpCryptPath As String = pvtInfoFilePath(DirName, InfoFile.CryptFileName)
                    Dim tmpCryptDataFile As New FileInfo(tmpCryptPath)
                    If tmpCryptDataFile.Exists = False Then Return False
                    Return OpenFile(tmpCryptPath)
                Else
                    If String.IsNullOrEmpty(InfoFile.FileName) Or InfoFile.FileSize < 0 Then Return False
                    Dim tmpDataPath As String = pvtInfoFilePath(DirName, InfoFile.FileName)
                    Dim tmpDataFile As New FileInfo(tmpDataPath)
                    If tmpDataFile.Exists = False Then Return False
                    Return OpenFile(tmpDataPath)
                End If
            Catch ex As Exception
                Return False
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Returns True when nothing is open, so callers can use it as an unconditional close step.
        ''' </summary>
        Public Function CloseFile() As Boolean
            Try
                If _FleStrm Is Nothing Then Return True
                Return CloseFile(_FleStrm)
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Encrypts or decrypts the open stream into DestFile, which is created or truncated.
        ''' KeepSourceOpen is False, so _FleStrm gets closed but stays referenced: afterwards IsOpen
        ''' is False, and CloseFile() has to run before OpenFile can open a file again.
        ''' </summary>
        Public Function CryptInstance(ByVal Encrypt As Boolean, ByVal DestFile As String, ByVal Pwd As String) As Boolean
            Dim tmpStrm As FileStream = Nothing
            If IsBussy Or IsDisposed Then Return False
            Try
                _IsBussy = True
                Dim fInfo As New FileInfo(DestFile)
                If Not fInfo.Exists Then
                    If fInfo.Directory.Exists = False Then
                        fInfo.Directory.Create()
                    End If
                    tmpStrm = New FileStream(DestFile, FileMode.CreateNew, FileAccess.ReadWrite)
                Else
                    tmpStrm = New FileStream(DestFile, FileMode.Truncate, FileAccess.ReadWrite)
                End If
                fInfo = Nothing
                If Encrypt Then
                    Return pvtEnCryptFile(_FleStrm, tmpStrm, Pwd, False)
                Else
                    Return pvtDeCryptFile(_FleStrm, tmpStrm, Pwd, False)
                End If
            Catch ex As Exception
                Return False
            Finally
                ' The crypt helper has already closed tmpStrm. Closing and disposing it again here
                ' has no further effect.
                pvtCloseFStrm(tmpStrm)
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' Hashes the open stream through pvtHashCode, which reads it from the start and restores
        ''' its position. Any failure returns an empty string.
        ''' </summary>
        Public Function MakeHashCodeInstance() As String
            If IsBussy Or IsDisposed Then Return String.Empty
            Try
                _IsBussy = True
                Return pvtHashCode(_FleStrm)
            Catch ex As Exception
                Return String.Empty
            Finally
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' Builds an info record for the open file with its path, length, chunked hash and hash
        ''' token. With a password it also writes an encrypted sibling, records that file's name,
        ''' size and hash, and can overwrite and delete the clear file. The record is written only
        ''' if every step succeeded.
        ''' </summary>
        Public Function MakeInfoFile(ByVal Pwd As String, ByVal DeleteClearFile As Boolean) As Boolean
            If IsDisposed Or IsBussy Then Return False
            Dim tmpCryFStrm As FileStream = Nothing
            Try
                Dim tmpRt As Boolean = True
                _IsBussy = True
                Dim tmpInfoFile As New KsInfoFile
                With tmpInfoFile
                    .FileName = _FileNamePath
                    .FileSize = _FleStrm.Length
                    .FileHash = pvtHashCode(_FleStrm)
                    .FileHashType = HashTypeTokken
                End With
                If Not String.IsNullOrEmpty(Pwd) Then
                    ' The sibling keeps the folder and base name but uses the crypt extension. For
                    ' example, "D:\x\report.txt" becomes "D:\x\report.KCPT".
                    Dim tmpDataFile As String = Path.GetDirectoryName(_FileNamePath) & "\" & Path.GetFileNameWithoutExtension(_FileNamePath) & cCRYPTFILESTDEXT
                    tmpCryFStrm = New FileStream(tmpDataFile, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                    ' OpenOrCreate does not shorten an existing file. Setting the length to 0
                    ' removes leftover bytes from a longer earlier version.
                    tmpCryFStrm.SetLength(0)
                    ' KeepSourceOpen is True so _FleStrm stays usable for the delete step. The
                    ' helper closes tmpCryFStrm itself, so the file is complete before FileInfo
                    ' reads its length and MakeHashCode reopens it.
                    If Not pvtEnCryptFile(_FleStrm, tmpCryFStrm, Pwd, True) Then
                        tmpRt = False
                    Else
                        Dim tmpFInfo As New FileInfo(tmpDataFile)
                        With tmpInfoFile
                            .CryptFileName = tmpFInfo.FullName
                            .CryptFileSize = tmpFInfo.Length
                            .CryptType = cCRYPTTYPETOKKEN
                            ' Hashing by path opens the file again and uses the same chunked
                            ' scheme as pvtHashCode, so CheckByInfoFile can compare the two
                            ' values.
                            .CryptFileHash = MakeHashCode(tmpDataFile)
                            .CryptHashType = cHASHTYPETOKKEN
                        End With
                        If DeleteClearFile Then
                            ' The same overwrite, rename and delete as in SaveDeleteFile is done
                            ' inline, because SaveDeleteFile would return False while _IsBussy is
                            ' set.
                            If pvtDelData(_FleStrm) Then
                                Dim tmpFile As String = Path.GetDirectoryName(_FileNamePath) & "\" & Path.GetRandomFileName & "xyz"
                                If CloseFile() Then
                                    File.Move(_FileNamePath, tmpFile)
                                    File.Delete(tmpFile)
                                Else
                                    tmpRt = False
                                End If
                            Else
                                tmpRt = False
                            End If
                        End If
                    End If
                End If
                If tmpRt Then
                    ' The record keeps the clear FileName even after that file was deleted, so
                    ' CheckByInfoFile can rebuild it from the encrypted copy.
                    Return tmpInfoFile.WriteToFile
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            Finally
                pvtCloseFStrm(tmpCryFStrm)
                _IsBussy = False
            End Try
        End Function
        ''' <summary>
        ''' Returns 0 on success, -1 when busy, disposed or on an exception, and otherwise a code
        ''' for the first failing step. 1: info file unreadable. 2, 3, 4: crypt file missing, wrong
        ''' size or wrong hash. 5, 6: data file wrong size or hash. 7: data missing with no password
        ''' or crypt file. 8, 9: rebuilt data has a wrong hash, or its decryption failed. 10, 11:
        ''' re-decrypt has no crypt file, or it failed. 12: crypt overwrite failed.
        ''' </summary>
        Public Function CheckByInfoFile(ByVal InfoFileNamePath As String, ByVal CheckDataFile As Boolean, ByVal CheckCryptFile As Boolean, ByVal Pwd As String, ByVal DeleteCrypt As Boolean) As Integer
            If IsBussy Or IsDisposed Then Return -1
            Dim tmpCryFStrm As FileStream = Nothing
            Dim tmpDatFStrm As FileStream = Nothing
            Try
                Dim tmpRslt As Integer = 0
                Dim tmpRtrn As Boolean
                Dim tmpDir As String
                Dim tmpFDInfo As FileInfo
                Dim tmpHashCode As String
                _IsBussy = True
                tmpDir = String.Empty
                Dim tmpFileInfo As New KsInfoFile
                If Not tmpFileInfo.ReadFromFile(InfoFileNamePath) Then
                    Return 1
                End If
                tmpDir = Path.GetDirectoryName(InfoFileNamePath)
                ' pvtInfoFilePath resolves both recorded names against this folder. It throws for
                ' names that point outside it, and the Catch turns that into -1.
                If Not tmpDir.EndsWith("\") Then tmpDir &= "\"
                Dim tmpDatPath As String = pvtInfoFilePath(tmpDir, tmpFileInfo.FileName)
                Dim tmpCryPath As String = pvtInfoFilePath(tmpDir, tmpFileInfo.CryptFileName)
                Dim CreateData As Boolean
                Dim tmpReCrypt As Boolean
                Dim tmpDatFile As FileInfo = New FileInfo(tmpDatPath)
                ' Not binds tighter than And, and And tighter than Or. So the crypt file is
                ' checked when CheckCryptFile is set, or when the data file is missing and a
                ' password is given. For example, with CheckCryptFile False, no data file and Pwd
                ' set, this is True.
                CreateData = CheckCryptFile Or Not tmpDatFile.Exists And Not String.IsNullOrEmpty(Pwd)
                tmpReCrypt = False
                tmpFDInfo = New FileInfo(tmpCryPath)
                If CreateData Then
                    If Not tmpFDInfo.Exists Then
                        Return 2
                    Else
                        If tmpFDInfo.Length <> tmpFileInfo.CryptFileSize Then
                            Return 3
                        Else
                            ' The crypt stream stays open after hashing, and pvtHashCode returns
                            ' it to position 0. The rebuild step below reads from it.
                            tmpCryFStrm = New FileStream(tmpCryPath, FileMode.Open, FileAccess.Read)
                            tmpHashCode = pvtHashCode(tmpCryFStrm)
                            If Not tmpFileInfo.CryptFileHash.Equals(tmpHashCode) Then
                                Return 4
                            End If
                        End If
                    End If
                End If
                If CheckDataFile Then
                    Dim tmpLHshCode As String
                    If tmpDatFile.Exists Then
                        ' The size is compared first, so a hash is computed only for a file of the
                        ' recorded length.
                        If tmpDatFile.Length <> tmpFileInfo.FileSize Then
                            Return 5
                        Else
                            tmpDatFStrm = New FileStream(tmpDatPath, FileMode.Open, FileAccess.Read)
                            tmpLHshCode = pvtHashCode(tmpDatFStrm)
                            If Not tmpFileInfo.FileHash.Equals(tmpLHshCode) Then
                                Return 6
                            End If
                        End If
                    Else
                        'muss neu erstellt werden, wenn kein Passwort, dann Folgefehler melden!
                        If String.IsNullOrEmpty(Pwd) Or Not tmpFDInfo.Exists Then
                            Return 7
                        Else
                            ' Reaching this branch means Pwd is set and the data file is missing,
                            ' which made CreateData True. So tmpCryFStrm was opened and passed its
                            ' hash check above. CreateNew refuses to replace a file that appeared
                            ' in the meantime.
                            tmpDatFStrm = New FileStream(tmpDatPath, FileMode.CreateNew, FileAccess.ReadWrite)
                            'lets re-decrypt, can not do any other resonable stuff:-/
                            tmpRtrn = pvtDeCryptFile(tmpCryFStrm, tmpDatFStrm, Pwd, True)
                            ' The decrypt helper closed the new data file and left the crypt
                            ' stream open. The data file is reopened read-only to hash what was
                            ' written, and tmpReCrypt marks that a fresh decryption happened.
                            If tmpRtrn Then
                                pvtCloseFStrm(tmpDatFStrm)
                                tmpReCrypt = True
                                tmpDatFStrm = New FileStream(tmpDatPath, FileMode.Open, FileAccess.Read)
                                tmpLHshCode = pvtHashCode(tmpDatFStrm)
                                If Not tmpFileInfo.FileHash.Equals(tmpLHshCode) Then
                                    Return 8
                                End If
                            Else
                                Return 9
                            End If
                        End If
                    End If
                End If
                ' When a password is given and no rebuild happened yet, the data file is replaced
                ' by a fresh decryption of the crypt file, even if it passed the checks above.
                If String.IsNullOrEmpty(Pwd) = False And tmpReCrypt = False Then
                    If Not tmpFDInfo.Exists Then
                        Return 10
                    Else
                        ' Both streams are closed before reopening. The read-only handles opened
                        ' earlier keep default sharing, which would block the ReadWrite opens
                        ' below.
                        pvtCloseFStrm(tmpCryFStrm)
                        pvtCloseFStrm(tmpDatFStrm)
                        tmpCryFStrm = New FileStream(tmpCryPath, FileMode.Open, FileAccess.ReadWrite)
                        tmpDatFStrm = New FileStream(tmpDatPath, FileMode.Create, FileAccess.ReadWrite)
                        tmpRtrn = pvtDeCryptFile(tmpCryFStrm, tmpDatFStrm, Pwd, False)
                        If tmpRtrn = False Then
                            Return 11
                        Else
                            tmpReCrypt = True
                        End If
                    End If
                End If
                ' The crypt file is deleted only after a successful decryption in this same call,
                ' using the same overwrite, rename and delete steps as SaveDeleteFile.
                If tmpReCrypt And DeleteCrypt Then
                    pvtCloseFStrm(tmpCryFStrm)
                    tmpCryFStrm = New FileStream(tmpCryPath, FileMode.Open, FileAccess.ReadWrite)
                    If pvtDelData(tmpCryFStrm) Then
                        ' tmpDir already ends with a backslash, so the random name can be appended
                        ' directly.
                        Dim tmpFile As String = tmpDir & Path.GetRandomFileName & "xyz"
                        pvtCloseFStrm(tmpCryFStrm)
                        File.Move(tmpCryPath, tmpFile)
                        File.Delete(tmpFile)
                    Else
                        Return 12
                    End If
                End If
                ' tmpRslt is never changed from 0, so every path that gets this far reports
                ' success.
                Return tmpRslt
            Catch ex As Exception
                Return -1
            Finally
                pvtCloseFStrm(tmpCryFStrm)
                pvtCloseFStrm(tmpDatFStrm)
                _IsBussy = False
            End Try
        End Function

#End Region
#Region " File methods"
        ''' <summary>
        ''' Encrypts or decrypts one file into another without touching _FleStrm or _IsBussy. The
        ''' source must exist, and the destination is created with its folder or truncated. The
        ''' crypt helper closes both streams; the closes in Finally only repeat that.
        ''' </summary>
        Public Function CryptFile(ByVal Encrypt As Boolean, ByVal SourceFile As String, ByVal DestFile As String, ByVal Pwd As String) As Boolean
            Dim tmpCryFStrm As FileStream
            Dim tmpDatFStrm As FileStream = Nothing
            tmpCryFStrm = Nothing
            Try
                Dim tmpFInfo As New FileInfo(SourceFile)
                If tmpFInfo.Exists = False Then Return False
                tmpDatFStrm = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
                tmpFInfo = Nothing
                Dim tmpCryptFile As New FileInfo(DestFile)

                If tmpCryptFile.Exists = False Then
                    If tmpCryptFile.Directory.Exists = False Then
                        tmpCryptFile.Directory.Create()
                    End If
                    tmpCryFStrm = New FileStream(DestFile, FileMode.CreateNew, FileAccess.ReadWrite)
                Else
                    tmpCryFStrm = New FileStream(DestFile, FileMode.Truncate, FileAccess.ReadWrite)
                End If
                tmpCryptFile = Nothing
                If Encrypt Then
                    Return pvtEnCryptFile(tmpDatFStrm, tmpCryFStrm, Pwd, False)
                Else
                    Return pvtDeCryptFile(tmpDatFStrm, tmpCryFStrm, Pwd, False)
                End If
            Catch ex As Exception
                Return False
            Finally
                pvtCloseFStrm(tmpDatFStrm)
                pvtCloseFStrm(tmpCryFStrm)
            End Try
        End Function
        ''' <summary>
        ''' Hashes a file by path with the same chunked scheme as the instance hash. A missing file
        ''' or any error gives an empty string, and no busy guard applies.
        ''' </summary>
        Public Function MakeHashCode(ByVal FilePathName As String) As String
            Dim tmpDatFStrm As FileStream = Nothing
            Try
                Dim tmpFInfo As New FileInfo(FilePathName)
                If tmpFInfo.Exists = False Then Return String.Empty
                tmpDatFStrm = New FileStream(FilePathName, FileMode.Open, FileAccess.Read)
                tmpFInfo = Nothing
                Return pvtHashCode(tmpDatFStrm)
            Catch ex As Exception
                Return String.Empty
            Finally
                ' Close and Dispose are tried separately, so a failure in one does not skip the
                ' other.
                If tmpDatFStrm IsNot Nothing Then
                    Try
                        tmpDatFStrm.Close()
                    Catch exd As Exception

                    End Try
                    Try
                        tmpDatFStrm.Dispose()
                    Catch exd As Exception

                    End Try
                    tmpDatFStrm = Nothing
                End If
            End Try
        End Function
        ''' <summary>
        ''' Hashes a stream the caller owns. pvtHashCode restores its position and does not close
        ''' it.
        ''' </summary>
        Public Function MakeHashCode(ByVal FStrm As FileStream) As String
            Return pvtHashCode(FStrm)
        End Function
#End Region
#Region " Private Methods..."
        ''' <summary>
        ''' Overwrites the whole stream in place _DelTimes times without changing its length,
        ''' flushing after every chunk. The first pass writes the buffer from
        ''' KsCryption.GetRndByteArray, and each later pass writes the bitwise complement of the
        ''' previous pattern.
        ''' </summary>
        Private Function pvtDelData(ByVal FS As FileStream) As Boolean
            Try
                Const cFileBuffer As Integer = 1024 * 1024
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                ' The progress total covers all passes. A 3 MiB file with 7 passes gives 3145728 *
                ' 7 = 22020096 bytes.
                Dim StreamLenght As Long = FS.Length * _DelTimes
                Dim StreamRead As Long = 0
                Dim Data() As Byte = KsCryption.GetRndByteArray(cFileBuffer)
                Dim StreamPartLn As Long = FS.Length
                Dim tmpPartLn As Long = 0
                FS.Position = 0
                For cnt As Integer = 1 To _DelTimes
                    Do
                        ' The last chunk of a pass is whatever remains. A 2.5 MiB file takes 1
                        ' MiB, 1 MiB and 524288 bytes, and that short chunk ends the pass. An
                        ' exact 2 MiB file ends with a write of 0 bytes.
                        If (FS.Length - FS.Position) < cFileBuffer Then
                            tmpPartLn = (FS.Length - FS.Position)
                            ' The remainder is below 1 MiB here, so CInt cannot overflow.
                            FS.Write(Data, 0, CInt(tmpPartLn))
                            StreamRead += tmpPartLn
                        Else
                            tmpPartLn = cFileBuffer
                            FS.Write(Data, 0, cFileBuffer)
                            StreamRead += cFileBuffer
                        End If
                        FS.Flush()
                        If _FireEvents Then
                            ActData = New KsFileHandleProgressEventArgs(StreamRead, StreamLenght, "Delete data")
                            RaiseEvent TaskProgress(Me, ActData)
                        End If
                    Loop Until tmpPartLn < cFileBuffer
                    Data = InvertArray(Data)
                    ' Back to the start, so the next pass covers the same bytes again.
                    FS.Position = 0
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Passes the whole array to the ranged overload.
        ''' </summary>
        Private Function HandleData(ByVal Data() As Byte, ByRef TheStream As FileStream) As Boolean
            Return HandleData(Data, 0, Data.Length, TheStream)
        End Function
        ''' <summary>
        ''' Copies the given slice into its own array, appends it at the end of the stream, flushes,
        ''' seeks back to where the write began, reads it back and compares byte by byte. Any
        ''' mismatch or exception returns False. The stream must allow reading and seeking as well
        ''' as writing. A Count of 0 writes nothing and returns True.
        ''' </summary>
        Private Function HandleData(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer, ByRef TheStream As FileStream) As Boolean
            Try
                HandleData = True
                If TheStream Is Nothing Then Return False
                Dim LData() As Byte
                Dim tmpMStrm As New MemoryStream(Data, Offset, Count)
                LData = tmpMStrm.ToArray
                tmpMStrm.Close()
                tmpMStrm.Dispose()
                Dim tmpHSHObj As New KsHashing
                Dim tmpHash As String
                tmpHash = tmpHSHObj.GetSHA1Hash(LData)
                Dim StartPos As Long = -1
                Dim LenData As Integer = LData.Length
                ' Writes always go to the end, whatever position an earlier hash or compare left
                ' behind.
                TheStream.Position = TheStream.Length
                StartPos = TheStream.Position
                TheStream.Write(LData, 0, LData.Length)
                TheStream.Flush()
                TheStream.Position = StartPos
                Dim tmpData(LenData - 1) As Byte
                TheStream.Read(tmpData, 0, LenData)
                For cnt As Integer = 0 To LData.Length - 1
                    If LData(cnt) <> tmpData(cnt) Then Return False
                Next
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Closes any stream passed in, then opens an existing file with FileMode.Open, or creates
        ''' the folder and the file, always with FileShare.None. Each open gets up to 10 attempts
        ''' with a random pause between them. If all 10 fail, the caller's variable is set to
        ''' Nothing and the result is False.
        ''' </summary>
        Private Function OpenFile(ByVal FileName As String, ByRef TheStream As FileStream) As Boolean
            Try
                OpenFile = True
                If TheStream IsNot Nothing Then
                    If CloseFile(TheStream) = False Then
                        Return False
                    End If
                End If
                Dim fInfo As New FileInfo(FileName)
                If fInfo.Exists Then
                    Dim tmpTrys As Integer = 10
                    Do
                        Try
                            TheStream = New FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            tmpTrys = 0
                        Catch ex As Exception
                            ' The counter starts at 10, so a file that stays locked gets 10
                            ' attempts and 9 sleeps of 2 to 99 ms before the method gives up.
                            tmpTrys -= 1
                            If tmpTrys = 0 Then
                                TheStream = Nothing
                                Return False
                            End If
                            Threading.Thread.Sleep(GetRandomTime)
                        End Try
                    Loop Until tmpTrys = 0
                    ' Exit Function returns the value set at the top, which is True.
                    Exit Function
                End If
                If fInfo.Directory.Exists = False Then
                    fInfo.Directory.Create()
                End If
                Dim tmpTrys2 As Integer = 10
                Do
                    Try
                        TheStream = New FileStream(FileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                        tmpTrys2 = 0
                    Catch ex As Exception
                        tmpTrys2 -= 1
                        If tmpTrys2 = 0 Then
                            TheStream = Nothing
                            Return False
                        End If
                        Threading.Thread.Sleep(GetRandomTime)
                    End Try
                Loop Until tmpTrys2 = 0
            Catch ex As Exception
                TheStream = Nothing
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Flushes a writable stream, then closes and disposes it. Each step is isolated, so one
        ''' failure does not stop the rest. Because the argument is ByRef, the caller's variable is
        ''' set to Nothing, which is how passing _FleStrm marks the instance as closed.
        ''' </summary>
        Private Function CloseFile(ByRef FStream As FileStream) As Boolean
            Try
                CloseFile = True
                If FStream Is Nothing Then Return True
                Try
                    If FStream.CanWrite Then
                        FStream.Flush()
                    End If
                Catch ex As Exception

                End Try
                Try
                    FStream.Close()
                Catch ex As Exception

                End Try
                Try
                    FStream.Dispose()
                    Try
                        FStream = Nothing
                    Catch exi As Exception

                    End Try
                Catch ex As Exception

                End Try
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Resolves a recorded name against the info file's folder and rejects anything outside it.
        ''' With base "D:\data", "sub\a.bin" gives "D:\data\sub\a.bin", while "..\b.bin" gives
        ''' "D:\b.bin" and throws. A Nothing name resolves to the folder itself, which
        ''' FileInfo.Exists then reports as missing.
        ''' </summary>
        Private Shared Function pvtInfoFilePath(ByVal BaseDir As String, ByVal FileName As String) As String
            Dim tmpBase As String = Path.GetFullPath(BaseDir)
            ' The trailing separator stops a sibling folder such as "D:\database" from passing the
            ' prefix test for "D:\data".
            If Not tmpBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then tmpBase &= Path.DirectorySeparatorChar.ToString
            Dim tmpFull As String = Path.GetFullPath(Path.Combine(tmpBase, If(FileName, String.Empty)))
            If Not tmpFull.StartsWith(tmpBase, StringComparison.OrdinalIgnoreCase) Then
                Throw New UnauthorizedAccessException("File name is outside of the info file directory.")
            End If
            Return tmpFull
        End Function
        ''' <summary>
        ''' Random.Next excludes its upper bound, so the pause is 2 to 99 ms.
        ''' </summary>
        Private Function GetRandomTime() As Integer
            Dim LRnd As New Random
            Return LRnd.Next(2, 100)
        End Function
        ''' <summary>
        ''' Applies bitwise Not to each byte, for example &amp;H0F becomes &amp;HF0. On an exception
        ''' an empty array is returned.
        ''' </summary>
        Private Function InvertArray(ByVal Data() As Byte) As Byte()
            Try
                Dim tmpRet(Data.Length - 1) As Byte
                For i As Integer = 0 To tmpRet.Length - 1
                    tmpRet(i) = Not Data(i)
                Next
                Return tmpRet
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Reads the stream from the start in 1 MiB chunks and hashes each chunk. It then hashes
        ''' the ASCII bytes of all the chunk hashes joined together. The result depends on the chunk
        ''' size, so changing cFileBuffer makes every hash already stored in info files stop
        ''' matching. The original position is restored in Finally.
        ''' </summary>
        Private Function pvtHashCode(ByVal FStrm As Stream) As String
            Const cFileBuffer As Integer = 1024 * 1024
            Dim StartPos As Long = -1
            Try
                Dim tmpHSHObj As New KsHashing
                StartPos = FStrm.Position
                Dim sb As New StringBuilder()
                Dim tmpData(cFileBuffer - 1) As Byte
                Dim tmpCnt As Long = 0
                Dim NewRun As Boolean = True
                FStrm.Position = 0
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                Dim StreamLenght As Long = FStrm.Length
                Dim StreamRead As Long = 0
                Dim tmpReaded As Integer
                Do
                    tmpReaded = FStrm.Read(tmpData, 0, cFileBuffer)
                    StreamRead += tmpReaded
                    If tmpReaded > 0 Then
                        sb.Append(tmpHSHObj.GetSHA1Hash(tmpData, 0, tmpReaded))
                    End If
                    If _FireEvents Then
                        ActData = New KsFileHandleProgressEventArgs(StreamRead, StreamLenght, "Calculate hash")
                        RaiseEvent TaskProgress(Me, ActData)
                    End If
                Loop Until tmpReaded < cFileBuffer
                Dim tmpEnc As New ASCIIEncoding
                Return tmpHSHObj.GetSHA1Hash(tmpEnc.GetBytes(sb.ToString))
            Catch ex As Exception
                Return String.Empty
            Finally
                ' StartPos stays -1 when reading Position failed, for example on a Nothing stream,
                ' so no restore is attempted.
                If StartPos > -1 Then
                    Try
                        FStrm.Position = StartPos
                    Catch exi As Exception

                    End Try
                End If
            End Try
        End Function
        ''' <summary>
        ''' Each plaintext chunk is encrypted separately and appended, so the output is a sequence
        ''' of independently encrypted blocks rather than one stream. Reading starts at the start of
        ''' the source. The destination is always closed on exit, even when the password is
        ''' empty and nothing was written.
        ''' </summary>
        Private Function pvtEnCryptFile(ByVal SourceStrm As Stream, ByVal DestStrm As Stream, ByVal PassWord As String, ByVal KeepSourceOpen As Boolean) As Boolean
            Try
                SourceStrm.Position = 0
                ' The position is reset before the password check, so the source is rewound even
                ' on this early failure.
                If String.IsNullOrEmpty(PassWord) Then Return False
                Const cFileBuffer As Integer = 1024 * 1024
                Dim Data(cFileBuffer - 1) As Byte
                Dim rByte As Integer = 0
                Dim tmpRetData As Boolean
                Dim tmpCryptObj As New KsCryption
                ' The key is derived once per call and used for every chunk.
                Dim tmpKey() As Byte = tmpCryptObj.KsMakeKey(PassWord)
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                Dim StreamLenght As Long = SourceStrm.Length
                Dim StreamRead As Long = 0
                ' Each chunk is encrypted on its own and its output appended. A source whose
                ' length is an exact multiple of 1 MiB ends with a 0-byte read, whose encrypted
                ' output is appended too. A 2 MiB file therefore produces three blocks.
                Do
                    rByte = SourceStrm.Read(Data, 0, cFileBuffer)
                    StreamRead += rByte
                    Dim tmpMStrm As New MemoryStream(Data, 0, rByte)
                    Dim tmpCryData() As Byte = tmpCryptObj.Encrypt(tmpMStrm, tmpKey)
                    DestStrm.Write(tmpCryData, 0, tmpCryData.Length)
                    tmpMStrm.Close()
                    tmpMStrm.Dispose()
                    If _FireEvents Then
                        ActData = New KsFileHandleProgressEventArgs(StreamRead, StreamLenght, "Encrypt file")
                        RaiseEvent TaskProgress(Me, ActData)
                    End If

                Loop Until rByte < cFileBuffer
                DestStrm.Flush()
                Return True
            Catch ex As Exception
                Return False
            Finally
                If KeepSourceOpen = False Then pvtCloseFStrm(SourceStrm)
                pvtCloseFStrm(DestStrm)
            End Try
        End Function
        ''' <summary>
        ''' Reverses pvtEnCryptFile block by block. Each read must line up with one block written
        ''' there, so the read size is 16 bytes more than the encryption chunk. Decryption stays
        ''' aligned only while a full 1 MiB plaintext chunk encrypts to exactly 1048592 bytes.
        ''' </summary>
        Private Function pvtDeCryptFile(ByVal SourceStrm As Stream, ByVal DestStrm As Stream, ByVal PassWord As String, ByVal KeepSourceOpen As Boolean) As Boolean
            Try
                SourceStrm.Position = 0
                If String.IsNullOrEmpty(PassWord) Then Return False
                Const cFileBuffer As Integer = 1024 * 1024 + 16
                Dim Data(cFileBuffer - 1) As Byte
                Dim rByte As Integer = 0
                Dim tmpRetData As Boolean
                Dim tmpCryptObj As New KsCryption
                Dim tmpKey() As Byte = tmpCryptObj.KsMakeKey(PassWord)
                Dim ActData As KsFileHandleProgressEventArgs = Nothing
                Dim StreamLenght As Long = SourceStrm.Length
                Dim StreamRead As Long = 0
                Do
                    rByte = SourceStrm.Read(Data, 0, cFileBuffer)
                    StreamRead += rByte
                    ' Each block is decrypted independently with the same key, and its plaintext
                    ' is appended to the destination.
                    Dim tmpMStrm As New MemoryStream(Data, 0, rByte)
                    Dim tmpCryData() As Byte = tmpCryptObj.Decrypt(tmpMStrm, tmpKey)
                    DestStrm.Write(tmpCryData, 0, tmpCryData.Length)
                    tmpMStrm.Close()
                    tmpMStrm.Dispose()
                    If _FireEvents Then
                        ActData = New KsFileHandleProgressEventArgs(StreamRead, StreamLenght, "Decrypt file")
                        RaiseEvent TaskProgress(Me, ActData)
                    End If

                Loop Until rByte < cFileBuffer
                DestStrm.Flush()
                Return True
            Catch ex As Exception
                Return False
            Finally
                If KeepSourceOpen = False Then pvtCloseFStrm(SourceStrm)
                pvtCloseFStrm(DestStrm)
            End Try
        End Function
        ''' <summary>
        ''' Flushes a writable stream, then closes and disposes it. Nothing and already closed
        ''' streams are accepted. FStrm is ByVal, so setting it to Nothing affects only the local
        ''' copy; the caller's variable still refers to the closed stream.
        ''' </summary>
        Private Sub pvtCloseFStrm(ByVal FStrm As Stream)
            Try
                If FStrm IsNot Nothing Then
                    If FStrm.CanWrite Then
                        Try
                            FStrm.Flush()
                        Catch ex As Exception

                        End Try
                    End If
                    Try
                        FStrm.Close()
                    Catch ex As Exception

                    End Try
                    Try
                        FStrm.Dispose()
                    Catch ex As Exception

                    End Try
                    FStrm = Nothing
                End If

            Catch ex As Exception

            End Try
        End Sub
#End Region

#Region " IDisposable Support "
        ''' <summary>
        ''' After Dispose every guarded operation returns its failure value.
        ''' </summary>
        Private _disposedValue As Boolean = False

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposedValue
            End Get
        End Property
        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The owned stream is flushed and closed only when it reports it can write; Dispose
            ' runs either way. A stream closed earlier reports it cannot write and is just
            ' disposed again.
            If Not Me._disposedValue Then
                If _FleStrm IsNot Nothing Then
                    Try
                        If _FleStrm.CanWrite Then
                            Try
                                _FleStrm.Flush()
                            Catch ex As Exception

                            End Try
                            Try
                                _FleStrm.Close()
                            Catch ex As Exception

                            End Try
                        End If
                        _FleStrm.Dispose()
                    Catch ex As Exception

                    End Try
                    _FleStrm = Nothing
                End If
            End If
            ' The flag is set outside the If, so repeated Dispose calls only keep it True.
            Me._disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Visual Basic added this code to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region
    End Class
End Namespace
