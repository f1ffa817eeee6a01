' Stores a binary large object that starts in a MemoryStream and moves to a temporary file under
' the system temp folder once appended data would reach a size threshold. The AddData overloads
' either write to memory or call pvtCopyRemToHDD to copy the memory contents into the file and
' then append through pvtAddToFile. After that switch _MS is Nothing and all access goes through
' _FS and _FI. The ReadData overloads read bytes, stream blocks or CRLF-delimited text from
' whichever store is active, opening the file through pvtOpenFile and closing it again afterwards
' unless KeepBlobOpen is set. CopyFrom, CopyTo and their Move variants import or export the whole
' blob, while Clear and Dispose close handles and delete the temporary file.
Imports System.IO
Imports System.Text

Namespace Data
    ''' <summary>
    ''' Implementing IDisposable lets callers close the FileStream and delete the temporary backing
    ''' file; besides Dispose, only Clear (also reached from MoveTo) deletes that file.
    ''' </summary>
    Public Class KsBLOB : Implements IDisposable

#Region "Constants & Member vars"

        ''' <summary>
        ''' Subfolder of the system temp path that holds backing files; the trailing backslash lets
        ''' a file name be appended directly.
        ''' </summary>
        Private Const cBLOBDIR As String = "KsBLOB\"
        ''' <summary>
        ''' Extension appended to every generated backing file name.
        ''' </summary>
        Private Const cBLOBEXT As String = ".BLOB"
        ''' <summary>
        ''' Upper bound for the switch threshold: 8 MiB, that is 8,388,608 bytes.
        ''' </summary>
        Private Const cMAXSWTSIZE As Integer = 1024 * 1024 * 8

        ''' <summary>
        ''' Memory store; while it is non-Nothing the blob lives in memory, and once it is set to
        ''' Nothing all reads and writes go to the file described by _FI.
        ''' </summary>
        Private _MS As New MemoryStream
        ''' <summary>
        ''' Handle to the backing file; it is Nothing whenever the file is closed, which pvtOpenFile
        ''' relies on to decide whether to reopen it.
        ''' </summary>
        Private _FS As FileStream
        ''' <summary>
        ''' Describes the backing file; stays Nothing until a file is first created by pvtOpenFile
        ''' or adopted by CopyFrom.
        ''' </summary>
        Private _FI As FileInfo
        ''' <summary>
        ''' When False, every file read or append closes _FS in its Finally block, so no handle is
        ''' held between calls.
        ''' </summary>
        Private _KeepOpen As Boolean
        ''' <summary>
        ''' Default threshold of 262,144 bytes (256 KiB) at which data moves from memory to file.
        ''' </summary>
        Private _SwitchSize As Integer = 1024 * 256
        Private _disposedValue As Boolean = False        ' To detect redundant calls IDisposable

#End Region

#Region "Constructor"

        Public Sub New()
            ' // empty constructor
        End Sub

        ''' <summary>
        ''' Adds the bytes immediately under the default 256 KiB threshold, so an array of 300,000
        ''' bytes goes straight to the backing file.
        ''' </summary>
        Public Sub New(ByVal Data As Byte())
            AddData(Data, 0, Data.Length)
        End Sub

        Public Sub New(ByVal SwtchSize As Integer)
            pvtSwitchSize = SwtchSize
        End Sub

        ''' <summary>
        ''' The threshold is set before adding so the initial data is measured against it; with
        ''' SwtchSize 0 the data goes to file at once.
        ''' </summary>
        Public Sub New(ByVal Data As Byte(), ByVal SwtchSize As Integer)
            pvtSwitchSize = SwtchSize
            AddData(Data, 0, Data.Length)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Leaving the handle open saves reopening on every call but keeps the file open until
        ''' Clear, Dispose or CopyTo closes it.
        ''' </summary>
        Public Property KeepBlobOpen() As Boolean
            Get
                Return _KeepOpen
            End Get
            Set(ByVal value As Boolean)
                _KeepOpen = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the memory length in memory mode and the file length in file mode, refreshed so
        ''' recent writes are seen; -1 only when neither store exists, as after Dispose.
        ''' </summary>
        Public ReadOnly Property BlobLength() As Long
            Get
                If _MS IsNot Nothing Then
                    Return _MS.Length
                Else
                    If _FI Is Nothing Then Return -1

                    _FI.Refresh()
                    Return _FI.Length
                End If
            End Get
        End Property

        ''' <summary>
        ''' Empty while the blob has never been written to disk; otherwise the file name without its
        ''' directory.
        ''' </summary>
        Public ReadOnly Property BlobFileName() As String
            Get
                If _FI Is Nothing Then
                    Return String.Empty
                Else
                    _FI.Refresh()
                    Return _FI.Name
                End If
            End Get
        End Property

        Public ReadOnly Property BlobFilePathName() As String
            Get
                If _FI Is Nothing Then
                    Return String.Empty
                Else
                    _FI.Refresh()
                    Return _FI.FullName
                End If
            End Get
        End Property

        Public ReadOnly Property SwitchSize() As Integer
            Get
                Return _SwitchSize
            End Get
        End Property

#End Region

#Region "Private property"

        ''' <summary>
        ''' Clamps the threshold to the range 0 to 8,388,608: -5 becomes 0 and 10,000,000 becomes
        ''' 8,388,608. A threshold of 0 makes every AddData switch to file, because a length plus a
        ''' count is never below 0.
        ''' </summary>
        Private WriteOnly Property pvtSwitchSize() As Integer
            Set(ByVal Value As Integer)
                _SwitchSize = Value
                If Value < 1 Then
                    Value = 0
                ElseIf Value > cMAXSWTSIZE Then
                    Value = cMAXSWTSIZE
                End If
                _SwitchSize = Value
            End Set
        End Property

#End Region

#Region "Funcitons & Methods"

        ''' <summary>
        ''' Reports only on the backing file, so it is False while the blob is still held in memory.
        ''' </summary>
        Public Function BlobExists() As Boolean
            Try
                If _FI Is Nothing Then Return False
                Return _FI.Exists
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "AddData"

        ''' <summary>
        ''' Appends Count bytes from Data starting at Offset and returns the stream position after
        ''' the write in the active store, or -1 on any failure.
        ''' </summary>
        Public Function AddData(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Long
            Try
                ' // check, if we're still using memoeystream
                ' //************************************************
                If (_MS IsNot Nothing) Then
                    ' The switch happens when the total would reach the threshold, not only exceed
                    ' it: with 200,000 bytes in memory and a 262,144 threshold, adding 70,000
                    ' gives 270,000, so everything moves to file before the new bytes are appended
                    ' there.
                    If _MS.Length + Count >= _SwitchSize Then
                        ' // write existing Data abdn switch to HDD backend FileStream
                        If Not pvtCopyRemToHDD() Then Return -1
                        Return pvtAddToFile(Data, Offset, Count)
                    Else
                        ' // keep on writing to MemoryStream
                        _MS.Write(Data, Offset, Count)
                        Return _MS.Position
                    End If
                Else
                    ' // normal working...
                    ' //****************************************
                    Return pvtAddToFile(Data, Offset, Count)
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Stream variant: takes Count bytes of Data from Offset and moves Data's position as a
        ''' side effect.
        ''' </summary>
        Public Function AddData(ByVal Data As Stream, ByVal Offset As Long, ByVal Count As Integer) As Long
            Dim mBff As Byte()
            Dim idx As Integer

            Try
                ' // check, if we're still using memoeystream
                ' //************************************************
                If (_MS IsNot Nothing) Then
                    If _MS.Length + Count >= _SwitchSize Then
                        ' // write exixting Data abd switch to HDD backend FileStream
                        If Not pvtCopyRemToHDD() Then Return -1
                        Return pvtAddToFile(Data, Offset, Count)
                    Else
                        ' // keep on writing to MemoryStream
                        ReDim mBff(Count - 1)
                        Data.Position = Offset
                        idx = Data.Read(mBff, 0, mBff.Length)
                        _MS.Write(mBff, 0, idx)
                        Return _MS.Position
                    End If
                Else
                    ' // normal working...
                    ' //***************************
                    Return pvtAddToFile(Data, Offset, Count)
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Appends the text as one line: a newline is added if missing and a Nothing encoding falls
        ''' back to UTF-8, so "abc" is stored as the bytes of "abc" followed by CR LF.
        ''' </summary>
        Public Function AddData(ByVal Lines As String, ByVal Enc As Encoding) As Long
            Dim mBff As Byte()

            Try
                If Enc Is Nothing Then Enc = New UTF8Encoding()

                If Not Lines.EndsWith(vbNewLine) Then
                    Lines &= vbNewLine
                End If

                mBff = Enc.GetBytes(Lines)
                Return AddData(mBff, 0, mBff.Length)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Appends only the first LineCount lines of Lines, each ending in a newline; a LineCount
        ''' of 0 returns -1 without adding anything.
        ''' </summary>
        Public Function AddData(ByVal Lines As String, ByVal Enc As Encoding, ByVal LineCount As Integer) As Long
            Dim mBff As Byte()
            Dim sRdr As StringReader
            Dim sBdr As StringBuilder
            Dim sLin As String
            Dim idx As Integer

            Try
                If LineCount = 0 Then Return -1
                If Enc Is Nothing Then Enc = New UTF8Encoding()

                sRdr = New StringReader(Lines)
                sBdr = New StringBuilder
                sLin = Nothing

                idx = 0
                ' The loop ends after LineCount lines or when the text runs out: for the lines
                ' "a", "b", "c" and LineCount 2 it stores "a" CRLF "b" CRLF. A negative LineCount
                ' never equals idx, so all lines are taken.
                Do
                    sLin = sRdr.ReadLine()
                    If sLin IsNot Nothing Then sBdr.AppendLine(sLin)
                    idx += 1
                Loop Until idx = LineCount Or sLin Is Nothing

                mBff = Enc.GetBytes(sBdr.ToString())
                Return AddData(mBff, 0, mBff.Length)

            Catch ex As Exception
                Return -1
            End Try
        End Function

#End Region

#Region "ReadData"

        ''' <summary>
        ''' Convenience overload that discards the end position.
        ''' </summary>
        Public Function ReadData(ByVal Start As Long, ByRef Data() As Byte, ByVal Count As Integer) As Integer
            Dim Post As Long
            Return ReadData(Start, Data, Count, Post)
        End Function

        ''' <summary>
        ''' Fills a new array with up to Count bytes starting at Start and returns the number read;
        ''' Position receives the store position after reading, or -1 on failure.
        ''' </summary>
        Public Function ReadData(ByVal Start As Long, ByRef Data() As Byte, ByVal Count As Integer, ByRef Position As Long) As Integer
            Dim rCnt As Integer

            Try
                ' // check, if we're still using memoeystream
                ' //************************************************
                If _MS IsNot Nothing Then
                    ' Count is clamped to the bytes left: with a length of 100, Start 90 and Count
                    ' 20, Data becomes a 10-byte array.
                    If Start + Count > _MS.Length Then
                        Count = CInt(_MS.Length - Start)
                        ReDim Data(Count - 1)
                        _MS.Position = Start
                        rCnt = _MS.Read(Data, 0, Count)
                        Position = _MS.Position
                        Return rCnt
                    Else
                        ReDim Data(Count - 1)
                        _MS.Position = Start
                        rCnt = _MS.Read(Data, 0, Count)
                        Position = _MS.Position
                        Return rCnt
                    End If
                Else

                    ' // normal working...
                    ' //****************************************
                    If pvtOpenFile() Then
                        If Start + Count > _FS.Length Then
                            Count = CInt(_FS.Length - Start)
                            ReDim Data(Count - 1)
                            _FS.Position = Start
                            rCnt = _FS.Read(Data, 0, Count)
                        Else
                            ReDim Data(Count - 1)
                            _FS.Position = Start
                            rCnt = _FS.Read(Data, 0, Count)
                        End If
                        Position = _FS.Position
                        Return rCnt
                    Else
                        Position = -1
                        Return 0
                    End If
                End If

            Catch ex As Exception
                ' // return a negativ Position to indicate an error
                Position = -1
                Return 0

            Finally
                ' // we either close the file handle
                If Not _KeepOpen Then pvtCloseFile()

            End Try
        End Function

        Public Function ReadData(ByVal Start As Long, ByVal Data As Stream, ByVal Count As Integer) As Long
            Dim Post As Long
            Return ReadData(Start, Data, Count, Post)
        End Function

        ''' <summary>
        ''' Copies up to Count bytes from Start into Data in 256 KiB blocks and returns the number
        ''' of bytes written.
        ''' </summary>
        Public Function ReadData(ByVal Start As Long, ByVal Data As Stream, ByVal Count As Integer, ByRef Position As Long) As Long
            Dim mBlk(1024 * 256 - 1) As Byte
            Dim rCnt As Integer
            Dim wCnt As Integer

            Try
                ' // check, if we're still using memoeystream
                ' //************************************************
                If _MS IsNot Nothing Then
                    _MS.Position = Start
                    Do
                        rCnt = _MS.Read(mBlk, 0, mBlk.Length)
                        ' The last block is cut so that no more than Count bytes are written; the
                        ' loop ends on a short read, meaning the end of the data, or when Count is
                        ' reached.
                        If wCnt + rCnt > Count Then rCnt = Count - wCnt
                        wCnt += rCnt
                        Data.Write(mBlk, 0, rCnt)
                    Loop Until rCnt < 1024 * 256 Or wCnt >= Count

                    ' Position is the source position after whole-block reads, so it can lie
                    ' beyond Start plus the returned count: reading 100 bytes from offset 0 of a
                    ' 1,000-byte blob returns 100 but sets Position to 1,000.
                    Position = _MS.Position
                    Return wCnt

                Else

                    ' // normal working...
                    ' //****************************************
                    If pvtOpenFile() Then
                        _FS.Position = Start
                        Do
                            rCnt = _FS.Read(mBlk, 0, mBlk.Length)
                            If wCnt + rCnt > Count Then rCnt = Count - wCnt
                            wCnt += rCnt
                            Data.Write(mBlk, 0, rCnt)
                        Loop Until rCnt < 1024 * 256 Or wCnt >= Count

                        Position = _FS.Position
                        Return wCnt

                    Else
                        Position = -1
                        Return 0
                    End If
                End If

            Catch ex As Exception
                ' // return a negaveve Position to indicate an error
                Position = -1
                Return 0

            Finally
                ' // we either close the file handle
                If Not _KeepOpen Then pvtCloseFile()

            End Try
        End Function

        Public Function ReadData(ByVal Start As Long, ByRef Line As String, ByVal Enc As Encoding) As Integer
            Dim Post As Long
            Return ReadData(Start, Line, Enc, Post)
        End Function

        ''' <summary>
        ''' Reads one CRLF-terminated line from Start and returns its byte length without the CRLF;
        ''' Position points just past the CRLF so a following call can continue there.
        ''' </summary>
        Public Function ReadData(ByVal Start As Long, ByRef Line As String, ByVal Enc As Encoding, ByRef Position As Long) As Integer
            If Enc Is Nothing Then Enc = New UTF8Encoding()

            Dim mStrm As Stream = Nothing

            Try
                If _MS IsNot Nothing Then
                    mStrm = _MS
                Else
                    If Not pvtOpenFile() Then
                        Position = -1
                        Return 0
                    End If
                    mStrm = _FS
                End If

                mStrm.Position = Start

                Dim mBff(1023) As Byte
                Dim mStr As String = Nothing
                Dim ctr As Integer = 0

                Dim crlf As Integer = -1
                Do
                    ' Text is decoded in 1 KiB chunks and accumulated until a CRLF appears or the
                    ' data ends.
                    ctr = mStrm.Read(mBff, 0, mBff.Length)
                    mStr &= Enc.GetString(mBff, 0, ctr)
                    crlf = mStr.IndexOf(vbCrLf)
                    If crlf > -1 Then
                        Line = mStr.Substring(0, crlf)
                        ' The stream is rewound to just past the line, because the chunk may have
                        ' read beyond it: for "abc" CRLF "def" from Start 0, Line is "abc",
                        ' Position becomes 5 and the result is 3.
                        mStrm.Position = Start + Enc.GetByteCount(Line & vbCrLf)
                        Position = mStrm.Position
                    End If

                Loop Until mStrm.Position >= mStrm.Length Or crlf > -1

                Position = mStrm.Position
                Return Enc.GetByteCount(Line)

            Catch ex As Exception
                Position = -1
                Return 0

            Finally
                If Not _KeepOpen Then pvtCloseFile()
            End Try
        End Function

        Public Function ReadData(ByVal Start As Long, ByRef Lines As String, ByVal Enc As Encoding,
                                 ByVal LineCount As Integer, ByRef LinesRead As Integer) As Integer
            Dim Pos As Long
            Return ReadData(Start, Lines, Enc, LineCount, LinesRead, Pos)
        End Function

        ''' <summary>
        ''' Reads up to LineCount CRLF-terminated lines from Start, joins them with newlines and
        ''' returns the number of bytes consumed.
        ''' </summary>
        Public Function ReadData(ByVal Start As Long, ByRef Lines As String, ByVal Enc As Encoding,
                                 ByVal LineCount As Integer, ByRef LinesRead As Integer, ByRef Position As Long) As Integer
            Dim sBdr As New StringBuilder
            Dim mStrm As Stream = Nothing

            Try
                If _MS IsNot Nothing Then
                    mStrm = _MS
                Else
                    If Not pvtOpenFile() Then
                        Position = -1
                        Return 0
                    End If
                    mStrm = _FS
                End If

                If Enc Is Nothing Then Enc = New UTF8Encoding()
                mStrm.Position = Start
                Dim srtPos As Long = Start

                Dim mBff(1023) As Byte
                Dim mStr As String = Nothing
                Dim ctr As Integer = 0

                Dim crlf As Integer = -1
                Dim ctrLns As Integer = 0
                Do
                    ' srtPos is updated only when no partial line is pending, so it marks the byte
                    ' offset where the current line began.
                    If String.IsNullOrEmpty(mStr) Then srtPos = mStrm.Position
                    ctr = mStrm.Read(mBff, 0, mBff.Length)
                    mStr &= Enc.GetString(mBff, 0, ctr)
                    crlf = mStr.IndexOf(vbCrLf)
                    If crlf > -1 Then
                        ' Text after the CRLF is dropped and the stream is rewound to the end of
                        ' the line, so the next chunk starts at the next line.
                        mStr = mStr.Substring(0, crlf)
                        mStrm.Position = srtPos + Enc.GetByteCount(mStr & vbCrLf)
                        sBdr.AppendLine(mStr)
                        ctrLns += 1
                        mStr = String.Empty
                    End If

                Loop Until mStrm.Position >= mStrm.Length Or ctrLns >= LineCount

                ' Trace for "a" CRLF "bb" CRLF "ccc" with LineCount 2: the first line ends at byte
                ' 3 and the second at byte 7, so Lines is "a" CRLF "bb", LinesRead is 2 and the
                ' result is 7. Text after the last CRLF at the end of the data is not added.
                LinesRead = ctrLns
                Position = mStrm.Position
                ' Trims the trailing newline left by the last AppendLine.
                Lines = sBdr.ToString().TrimEnd(vbCrLf.ToCharArray())
                Return CInt(mStrm.Position - Start)

            Catch ex As Exception
                Position = -1
                Return 0

            Finally
                If Not _KeepOpen Then pvtCloseFile()
            End Try
        End Function

#End Region

#Region "CopyFrom / CopyTo"

        ''' <summary>
        ''' Adopts a copy of SourceFile as the backing file. It only proceeds while the blob is
        ''' empty, and it returns False if the source is missing or on any error.
        ''' </summary>
        Public Function CopyFrom(ByVal SourceFile As String) As Boolean
            Dim tFlePthNme As String

            Try
                ' // check, if we currently have Blob data in our instance --> if yes return false
                ' //***********************************************************************************************
                If BlobLength > 0 Then Return False

                ' // set BLOB file pathname
                ' //***************************
                tFlePthNme = GetCmplKsBolbName()

                ' // check, if source file exists
                ' //*******************************
                Dim srcFI As FileInfo = New FileInfo(SourceFile)
                If Not srcFI.Exists Then Return False

                ' // make sure, KsBLOB dir exists
                ' //*********************************
                If Not Directory.Exists(Path.GetDirectoryName(tFlePthNme)) Then Directory.CreateDirectory(Path.GetDirectoryName(tFlePthNme))

                ' // finally check if BLOB file exists
                ' //*************************************
                If File.Exists(tFlePthNme) Then
                    ' // that really should"nt happen. 
                    ' // try to create a new pathfile
                    ' //*******************************
                    tFlePthNme = GetCmplKsBolbName()
                    ' A second random name is tried once; if that file also exists, the copy is
                    ' abandoned.
                    If File.Exists(tFlePthNme) Then Return False
                End If

                ' // copy file
                ' //************************
                srcFI.CopyTo(tFlePthNme)
                ' After the copy the instance is in file mode: the memory store is released so
                ' later AddData calls append to the copied file.
                _FI = New FileInfo(tFlePthNme)
                If _MS IsNot Nothing Then
                    _MS.Dispose()
                    _MS = Nothing
                End If

                ' // close file
                ' //*********************
                srcFI = Nothing
                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The source is deleted only after a successful copy, so a failed copy leaves it in place.
        ''' </summary>
        Public Function MoveFrom(ByVal SourceFile As String) As Boolean
            Try
                If CopyFrom(SourceFile) Then
                    File.Delete(SourceFile)
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the whole blob to Destination. An existing destination is deleted when Override
        ''' is True; otherwise the method returns False without writing.
        ''' </summary>
        Public Function CopyTo(ByVal Destination As String, ByVal Override As Boolean) As Boolean
            Dim fStrm As FileStream = Nothing

            Try
                ' // set BLOB file pathname
                Dim tFlePthNme As String = GetCmplKsBolbName()

                Dim dstFI As FileInfo = New FileInfo(Destination)
                If dstFI.Exists Then
                    If Override Then
                        dstFI.Delete()
                    Else
                        Return False
                    End If
                Else
                    ' // if not, make sure output directory exists
                    If Not dstFI.Directory.Exists Then dstFI.Directory.Create()
                End If

                ' In memory mode an empty destination file is created and opened for writing; in
                ' file mode the backing file is copied instead.
                If _FI Is Nothing Then
                    dstFI.Create().Dispose()
                    fStrm = dstFI.OpenWrite
                End If
                dstFI = Nothing

                If _FI Is Nothing Then
                    ' The entire memory contents are copied through one buffer sized to the stream
                    ' length.
                    Dim bff(CInt(_MS.Length - 1)) As Byte
                    _MS.Position = 0
                    Dim rCnt As Integer = _MS.Read(bff, 0, bff.Length)
                    fStrm.Write(bff, 0, rCnt)
                    fStrm.Flush()

                    ' // close file
                    ' //*********************
                    pvtCloseStrm(fStrm)
                Else
                    ' The backing file's handle is flushed and closed before copying, so buffered
                    ' writes are on disk when the file is copied.
                    pvtCloseFile()
                    _FI.CopyTo(Destination)
                End If

                ' // ok
                ' //****
                Return True

            Catch ex As Exception
                Return False
            Finally
                ' // close file
                ' //************
                pvtCloseStrm(fStrm)
            End Try
        End Function

        ''' <summary>
        ''' After a successful copy the blob is cleared, which deletes its backing file and starts
        ''' over with an empty memory store.
        ''' </summary>
        Public Function MoveTo(ByVal Destination As String, ByVal Override As Boolean) As Boolean
            Try
                If CopyTo(Destination, Override) Then
                    Clear()
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "Clear / Dispose"

        ''' <summary>
        ''' Resets the instance to an empty in-memory blob by closing the handle, deleting the
        ''' backing file and replacing the MemoryStream; any exception ends the reset at that step
        ''' without being reported.
        ''' </summary>
        Public Sub Clear()
            Try
                ' // close any currently opened stream
                ' //*****************************************
                pvtCloseFile()

                ' // if BLOB has ever been sotred on HDD, delete file and clean the FileInfo object reference
                ' //*****************************************
                If _FI IsNot Nothing Then
                    _FI.Delete()
                    _FI = Nothing
                End If

                ' // clean MemoryStream (if currently in use)
                ' //*****************************************
                If _MS IsNot Nothing Then
                    Try
                        _MS.Close()
                    Finally
                        _MS.Dispose()
                    End Try
                    _MS = Nothing
                End If

                ' // create a new MemoryStream for the next BLOB to be stored
                ' //*********************************************************
                _MS = New MemoryStream

            Catch ex As Exception

            End Try
        End Sub

#End Region

#Region "Static methods"

        ''' <summary>
        ''' Returns a random file name with no directory; the random name keeps its own extension,
        ''' so the result carries two extensions, the last being .BLOB.
        ''' </summary>
        Public Shared Function GetTmpFleNme() As String
            Try
                Return Path.GetRandomFileName & cBLOBEXT
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Builds a random full path in the KsBLOB subfolder of the temp folder; the folder itself
        ''' is not created here.
        ''' </summary>
        Public Shared Function GetCmplKsBolbName() As String
            Try
                Dim pth As String

                ' // create filename
                ' //*******************
                pth = Path.GetTempPath & cBLOBDIR
                pth &= Path.GetRandomFileName & cBLOBEXT
                Return pth

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

#End Region

#Region "Private - property dependend routines"

        ''' <summary>
        ''' Moves the memory contents into a newly opened backing file and drops the MemoryStream,
        ''' which puts the instance into file mode. The file handle is left open so the following
        ''' pvtAddToFile call can append to it. Returns False if the file cannot be opened.
        ''' </summary>
        Private Function pvtCopyRemToHDD() As Boolean
            Try
                ' // check, if backend FileStream is available
                ' //************************************************
                If pvtOpenFile() Then

                    If _FS IsNot Nothing Then

                        ' // if yes, copy everything from memoerystream
                        '// over to filestream and release streamMemory ressources
                        ' //**************************************************
                        Dim bff As Byte() = New Byte(CInt(_MS.Length - 1)) {}

                        ' /// Read entire stream into buffer.
                        _MS.Position = 0
                        Dim idx As Integer = _MS.Read(bff, 0, bff.Length)
                        _FS.Write(bff, 0, idx)

                        ' // close MemoryStream
                        ' //**********************
                        _MS.Close()
                        _MS.Dispose()
                        _MS = Nothing
                        Return True

                    End If
                Else
                    ' // if not, we've failed somehow
                    ' //***************************
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Ensures _FS is open. On first use it creates a file with a random name in the KsBLOB
        ''' temp subfolder, creating the folder if needed; on later calls it reopens the existing
        ''' file when the handle was closed. Returns False on any error.
        ''' </summary>
        Private Function pvtOpenFile() As Boolean
            Try
                If _FI Is Nothing Then
                    Dim fle As String = Path.GetTempPath()
                    If fle.EndsWith("\") Then
                        ' The random name's own extension is stripped before .BLOB is added; the
                        ' Else branch inserts the separator missing from the temp path.
                        fle &= cBLOBDIR & Path.GetFileNameWithoutExtension(Path.GetRandomFileName) & cBLOBEXT
                    Else
                        fle &= "\KsBLOB\" & Path.GetFileNameWithoutExtension(Path.GetRandomFileName) & cBLOBEXT
                    End If
                    _FI = New FileInfo(fle)

                    If _FI.Exists Then
                        ' An existing file with the same name is truncated to zero length so no
                        ' stale bytes precede the blob.
                        _FS = New FileStream(fle, FileMode.Open, FileAccess.ReadWrite)
                        _FS.SetLength(0)
                    Else
                        If Not _FI.Directory.Exists Then _FI.Directory.Create()
                        _FS = New FileStream(fle, FileMode.CreateNew, FileAccess.ReadWrite)
                    End If

                Else
                    _FI.Refresh()
                    If _FS Is Nothing Then _FS = New FileStream(_FI.FullName, FileMode.Open, FileAccess.ReadWrite)
                End If

                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Appends at the end of the file whatever the current position is, returns the new end
        ''' position and, unless KeepBlobOpen is set, closes the handle afterwards.
        ''' </summary>
        Private Function pvtAddToFile(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Long
            ' // we have to write directly to file
            ' //*************************************
            Try
                If _FS Is Nothing Then
                    If Not pvtOpenFile() Then Return -1
                End If

                ' // we have to write directly to file
                ' //*************************************
                _FS.Position = _FS.Length
                _FS.Write(Data, Offset, Count)
                Return _FS.Position

            Catch ex As Exception
                Return -1

            Finally
                If (_FI IsNot Nothing) Then
                    If Not _KeepOpen Then pvtCloseFile()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Stream variant: requires a backing file to exist already, returning -1 otherwise, and
        ''' copies from Data in 256 KiB blocks.
        ''' </summary>
        Private Function pvtAddToFile(ByVal Data As Stream, ByVal Offset As Long, ByVal Count As Integer) As Long
            Dim rBuff() As Byte
            Dim rCnt As Integer
            Dim wCnt As Integer

            Try
                If _FI Is Nothing Then Return -1
                If _FS Is Nothing Then
                    If Not pvtOpenFile() Then Return -1
                End If

                ' // we have to write directly to file
                ' //*************************************
                If Data.Length < Offset + Count Then Count = CInt(Data.Length - Offset)
                ' Count has been clamped to what the source holds: a 1,000-byte source with Offset
                ' 900 and Count 500 copies 100 bytes.
                Data.Position = Offset

                wCnt = 0
                ReDim rBuff(1024 * 256 - 1)
                _FS.Position = _FS.Length
                Do
                    rCnt = Data.Read(rBuff, 0, rBuff.Length)
                    ' The final block is cut to stay within Count; the loop stops at Count or on a
                    ' short read.
                    If wCnt + rCnt > Count Then rCnt = Count - wCnt
                    wCnt += rCnt
                    _FS.Write(rBuff, 0, rCnt)
                Loop Until wCnt >= Count Or rCnt < 1024 * 256

                Return _FS.Position

            Catch ex As Exception
                Return -1

            Finally
                If (_FI IsNot Nothing) Then
                    If Not _KeepOpen Then pvtCloseFile()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Flushes only writable streams, then closes and disposes. The nested Finally blocks make
        ''' sure _FS is set to Nothing even if a step throws, which is how pvtOpenFile knows to
        ''' reopen.
        ''' </summary>
        Private Sub pvtCloseFile()
            ' // close handle
            If _FS IsNot Nothing Then
                Try
                    If _FS.CanWrite Then _FS.Flush()
                Finally
                    Try
                        _FS.Close()
                    Finally
                        Try
                            _FS.Dispose()
                        Finally
                            _FS = Nothing
                        End Try
                    End Try
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same shutdown for a caller's stream. It clears only its own parameter, so CopyTo's
        ''' Finally passes the already closed stream again; there CanWrite is False, and Close and
        ''' Dispose have no further effect.
        ''' </summary>
        Private Sub pvtCloseStrm(ByVal Strm As FileStream)
            ' // close handle
            If Strm IsNot Nothing Then
                Try
                    If Strm.CanWrite Then Strm.Flush()
                Finally
                    Try
                        Strm.Close()
                    Finally
                        Try
                            Strm.Dispose()
                        Finally
                            Strm = Nothing
                        End Try
                    End Try
                End Try
            End If
        End Sub

#End Region

#Region " IDisposable Support "

        ' // R/O property IsDisposed
        ' // --------------------------
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposedValue
            End Get
        End Property

        ' // Protected Dispose Sub w/Flag
        ' // -----------------------------
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Cleanup runs once and does not consult the disposing flag, so memory, handle and
            ' file are released whichever way it is called.
            If Not Me._disposedValue Then
                ' // release my few unmanaged resources 2 be sure
                '// --------------------------------------------
                If _MS IsNot Nothing Then
                    Try
                        _MS.Close()
                    Finally
                        Try
                            _MS.Dispose()
                        Finally
                            _MS = Nothing
                        End Try
                    End Try
                End If

                ' // close handle
                ' // --------------
                If _FS IsNot Nothing Then
                    Try
                        If _FS.CanWrite Then _FS.Flush()
                    Finally
                        Try
                            _FS.Close()
                        Finally
                            Try
                                _FS.Dispose()
                            Finally
                                _FS = Nothing
                            End Try
                        End Try
                    End Try
                End If

                ' // delete BLOB file
                ' // --------------------
                If _FI IsNot Nothing Then
                    ' Refresh is needed because FileInfo caches Exists; a failed delete is ignored
                    ' so disposal still completes.
                    _FI.Refresh()
                    If _FI.Exists Then
                        Try
                            _FI.Delete()
                        Catch ex As Exception
                            ' // swallow, if we cannot delete the file
                        End Try
                    End If
                End If

            End If
            ' IsDisposed reports this flag.
            Me._disposedValue = True
        End Sub

        ' // Dispose() Implementation
        ' // ---------------------------------
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            ' Resources are already released at this point, so finalization is suppressed.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
End Namespace
