Option Explicit On
Option Infer Off
Option Strict On
Imports System.IO
Imports ObleZa.Common20.FileHandling
Imports System
Imports System.Text
Imports ObleZa.Common20.Security

Namespace FileHandling
''' <summary>
''' Class for reading and handling big sized text files
''' </summary>
Public Class KsBigTextFileHandler
    Implements IDisposable

#Region "Members"
    Private Const cLINEIDXFILEEXT As String = ".KLIX"
    Private _FST As FileStream = Nothing
    Private _FSI As FileStream = Nothing
    Private _Enc As Encoding = New UTF8Encoding
    Private _FireEvents As Boolean
    Private _FileName As String = String.Empty
    Private _IdxFileName As String = String.Empty
    Private _SepStr As String = vbCrLf
    Private _LineCount As Long = 0
#End Region


#Region "Events"
    '-- events for communication to an UI layer ----
    Public Event TaskProgress As KsFileHdlEventHandler
#End Region


#Region "Methods - Públicos"
    '-- constructors --------------------------------------------
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructors ignore OpenFile's result; check IsOpen after construction.
    ''' </summary>
    Public Sub New(ByVal FileName As String)
        OpenFile(FileName)
    End Sub

    Public Sub New(ByVal FileName As String, ByVal Enc As Encoding)
        OpenFile(FileName, "", Enc, "")
    End Sub

    Public Sub New(ByVal FileName As String, ByVal IndexFileName As String)
        OpenFile(FileName, IndexFileName, CType(Nothing, Encoding), "")
    End Sub

    Public Sub New(ByVal FileName As String, ByVal IndexFileName As String, ByVal Enc As Encoding)
        OpenFile(FileName, IndexFileName, Enc, "")
    End Sub

    Public Sub New(ByVal FileName As String, ByVal Enc As Encoding, ByVal SepStr As String)
        OpenFile(FileName, "", Enc, SepStr)
    End Sub

    Public Sub New(ByVal FileName As String, ByVal IndexFileName As String, ByVal SepStr As String)
        OpenFile(FileName, IndexFileName, CType(Nothing, Encoding), SepStr)
    End Sub

    Public Sub New(ByVal FileName As String, ByVal IndexFileName As String, ByVal Enc As Encoding, _
                                                                                            ByVal SepStr As String)
        OpenFile(FileName, IndexFileName, Enc, SepStr)
    End Sub

    Public Property FireEvents() As Boolean
        Get
            Return _FireEvents
        End Get
        Set(ByVal value As Boolean)
            _FireEvents = value
        End Set
    End Property


    Public ReadOnly Property LineIdxFleStdExt() As String
        Get
            Return cLINEIDXFILEEXT
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return _FileName
        End Get
    End Property

    Public ReadOnly Property IndexFileName() As String
        Get
            Return _IdxFileName
        End Get
    End Property

    Public ReadOnly Property LineCount() As Integer
        Get
            ' Counts above Integer.MaxValue are clamped; use LongLineCount for the exact value.
            ' The -1 for "no index" passes through unchanged.
            If _LineCount > Integer.MaxValue Then
                Return Integer.MaxValue
            Else
                Return CInt(_LineCount)
            End If
        End Get
    End Property

    Public ReadOnly Property LongLineCount() As Long
        Get
            Return _LineCount
        End Get
    End Property

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Try
                If _FST Is Nothing Then Return False
                With _FST
                    ' Write, read and seek are all required, matching the ReadWrite mode used by
                    ' OpenFile. Any exception reads as closed.
                    Return .CanWrite And .CanRead And .CanSeek
                End With
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public Sub CloseFile()
        pvtCloseFStrm(_FST)
        pvtCloseFStrm(_FSI)
        _FST = Nothing
        _FSI = Nothing
        _FileName = String.Empty
        _IdxFileName = String.Empty
    End Sub

    Public Function OpenFile(ByVal FileName As String) As Boolean
        Return OpenFile(FileName, Nothing)
    End Function

    Public Function OpenFile(ByVal FileName As String, ByVal Enc As Encoding) As Boolean
        Return OpenFile(FileName, "", Enc, String.Empty)
    End Function

    Public Function OpenFile(ByVal FileName As String, ByVal IndexFile As String, ByVal Enc As Encoding) As Boolean
        Return OpenFile(FileName, IndexFile, Enc, String.Empty)
    End Function

    Public Function OpenFile(ByVal FileName As String, ByVal IndexFile As String, ByVal Enc As Encoding, _
                                                                                        ByVal SepStr As String) As Boolean
        ' Returns False while either stream field is set, without changing the instance.
        Try
            '-- only if filehandler-instance is empty --------
            If (_FST IsNot Nothing) Or (_FSI IsNot Nothing) Then Return False
            If Enc Is Nothing Then _Enc = New UTF8Encoding Else _Enc = Enc
            ' Only spaces are trimmed, so a separator made only of spaces ends up empty and falls
            ' back to vbCrLf. Leading and trailing spaces of any separator are
            ' dropped.
            If String.IsNullOrEmpty(SepStr) Then
                _SepStr = vbCrLf
            Else
                _SepStr = (String.Empty + SepStr).Trim(" "c)
                If String.IsNullOrEmpty(_SepStr) Then _SepStr = vbCrLf
            End If
            '-- if no index file passed in, use default name --
            If String.IsNullOrEmpty(IndexFile) _
                    Then IndexFile = Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName) & _
                                                                                                        cLINEIDXFILEEXT)
            ' A missing text file is created, along with its directory. The file is always opened
            ' ReadWrite, so a read-only file makes OpenFile return False.
            Dim fiText As New FileInfo(FileName)
            If fiText.Exists Then
                _FST = New FileStream(FileName, FileMode.Open, FileAccess.ReadWrite)
            Else
                If Not fiText.Directory.Exists Then fiText.Directory.Create()
                _FST = New FileStream(FileName, FileMode.CreateNew, FileAccess.ReadWrite)
            End If
            _FileName = FileName
            fiText = Nothing
            Dim fiIdx As New FileInfo(IndexFile)
            If fiIdx.Exists Then
                _FSI = New FileStream(IndexFile, FileMode.Open, FileAccess.ReadWrite)
                ' Each index entry is 8 bytes, so the count is the index length divided by 8.
                ' Example: an 80-byte index gives 10 lines.
                _LineCount = _FSI.Length \ 8
                _IdxFileName = IndexFile
            Else
                _FSI = Nothing
                ' Without an index file, -1 marks the count as unknown, and line-number reads
                ' return Nothing until an index is built.
                _LineCount = -1
            End If
            fiIdx = Nothing
            Return True
        Catch ex As Exception
            pvtCloseFStrm(_FST)
            _FST = Nothing
            _FileName = String.Empty
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Generates an index file, to allow an random access on lines
    ''' </summary>
    ''' <remarks>writes the index information into the index file of the class instance</remarks>
    Public Function MakeLineIndexFileFormInstance() As Long
        Try
            ' The index name is derived from the text file name here; an already open index keeps
            ' the name it was opened with.
            Dim LineIdxFn As String = Path.Combine(Path.GetDirectoryName(_FileName), Path.GetFileNameWithoutExtension(_FileName) & _
                                                                                                            cLINEIDXFILEEXT)
            If _FSI Is Nothing Then
                Dim fi As New FileInfo(LineIdxFn)
                If fi.Exists Then
                    '-- we did not have an open index file in the instance and there is an idx file existing
                    '   so we open it and empty it like we were created to ---
                    _FSI = New FileStream(LineIdxFn, FileMode.Open, FileAccess.ReadWrite)
                    _FSI.Position = 0
                    _FSI.SetLength(0)
                Else
                    '-- we did not have an open index file in the instance and index file dont exists 
                    '   so we open it and it will be created ---
                    _FSI = New FileStream(LineIdxFn, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                End If
                fi = Nothing
            Else
                ' An already open index stream is truncated and rewritten in place.
                LineIdxFn = _IdxFileName
                _FSI.Position = 0
                _FSI.SetLength(0)
            End If
            ' Both streams stay open because the instance keeps using them for reads.
            Dim lRes As Long = pvtMakeLineIndexFile(_FST, _FSI, _SepStr, _Enc, True, True)
            If lRes > -1 Then
                _LineCount = lRes
                _IdxFileName = LineIdxFn
            Else
                _LineCount = -1
                _IdxFileName = String.Empty
            End If
            Return lRes
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Generates an index file, to allow an random access on lines
    ''' </summary>
    ''' <param name="IdxFileName">filename of index</param>
    ''' <remarks>sets instance to new line index file, even when empty, when everything is ok</remarks>
    Public Function MakeLineIndexFileFormInstance(ByVal IdxFileName As String) As Long
        Try
            Dim fSI As FileStream = Nothing
            Dim fi As New FileInfo(IdxFileName)
            If fi.Exists Then
                fSI = New FileStream(IdxFileName, FileMode.Open, FileAccess.ReadWrite)
                fSI.Position = 0
                fSI.SetLength(0)
            Else
                fSI = New FileStream(IdxFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
            End If
            fi = Nothing
            _IdxFileName = IdxFileName
            Dim lRes As Long = pvtMakeLineIndexFile(_FST, fSI, _SepStr, _Enc, True, True)
            If lRes > -1 Then
                _LineCount = lRes
                ' The previous index stream is closed and replaced only after the build succeeds;
                ' on failure it stays in place.
                pvtCloseFStrm(_FSI)
                _FSI = fSI
            Else
                pvtCloseFStrm(fSI)
                _LineCount = -1
                _IdxFileName = String.Empty
            End If
            Return lRes
        Catch ex As Exception
            Return -1
        End Try
    End Function


    Public Function ReadLine() As String
        Return ReadLine(False)
    End Function

    Public Function ReadLine(ByVal BackWards As Boolean) As String
        If _FST Is Nothing Then Return Nothing
        If BackWards Then
            Return pvtReadStreamLineBackward(_FST, _Enc)
        Else
            Return pvtReadStreamLineForwardFst(_FST, _Enc)
        End If
    End Function

    Public Function ReadLine(ByVal LineNr As Integer) As String
        Return ReadLine(CLng(LineNr))
    End Function

    ''' <summary>
    ''' Reads a line at given line number
    ''' </summary>
    ''' <remarks>returns nothing if there is no index file available in the instance</remarks>
    Public Function ReadLine(ByVal LineNr As Long) As String
        Try
            ' Line numbers are 1-based and need an index. Afterwards the text position is at the
            ' start of the next line, so a following ReadLine() continues from there.
            Dim loLineStart As Long = pvtGetLineStart(LineNr)
            If loLineStart > -1 Then
                _FST.Position = loLineStart
                Return ReadLine()
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ReadLine(ByVal LineNr As Long, ByVal Count As Integer) As String
        Try
            Dim lStartLine As Long = pvtGetLineStart(LineNr)
            If lStartLine > -1 Then
                _FST.Position = lStartLine
                Dim sBu As New StringBuilder
                Dim sLine As String = Nothing
                For i As Integer = 1 To Count
                    sLine = ReadLine()
                    If sLine Is Nothing Then Exit For
                    sBu.Append(sLine & _SepStr)
                Next
                ' TrimEnd removes any trailing characters that occur in the separator, not just
                ' the last separator. With CRLF, lines "a" and "" both give "a". A Count below 1
                ' returns an empty string.
                Return sBu.ToString.TrimEnd(_SepStr.ToCharArray)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ReadLines(ByVal LineNr As Long, ByVal Count As Integer, _
                                                                    ByRef Lines As Microsoft.VisualBasic.Collection) As Boolean
        Try
            ReadLines = True
            ' Lines is replaced with a new collection first, so on failure it is empty rather than
            ' Nothing.
            Lines = New Microsoft.VisualBasic.Collection
            Dim lStartLine As Long = pvtGetLineStart(LineNr)
            If lStartLine > -1 Then
                _FST.Position = lStartLine
                Dim sLine As String = Nothing
                ' Unlike the string overload, this loop does not stop on Nothing. Missing lines
                ' are skipped, and the result is True even with fewer than Count lines.
                For i As Integer = 1 To Count
                    sLine = ReadLine()
                    If sLine IsNot Nothing Then Lines.Add(sLine)
                Next
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' generates an index file for lines, with default line-seperator (vbcrlf)
    ''' and encoding (utf-8), result index-file will be same name, but different file extension
    ''' passed into ext constant, in same directory as passed in file.
    ''' </summary>
    ''' <param name="SourceFile">source file, to create index</param>
    ''' <returns>number of bytes written to the index file or -1 when an error occures</returns>
    Public Function MakeLineIndexFile(ByVal SourceFile As String) As Long
        Try
            Return MakeLineIndexFile(SourceFile, "", New UTF8Encoding)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' generates an index file for lines, result index-file will be same name, 
    ''' but different file extension passed into ext constant, in same directory as passed in file. 
    ''' </summary>
    ''' <param name="SourceFile">source file, to create index</param>
    ''' <param name="LineSep">string for line seperation (default = vbcrlf)</param>
    ''' <param name="Enc">encoding for source file (default = utf-8)</param>
    ''' <returns>umber of bytes written to the index file or -1 when an error occures</returns>
    Public Function MakeLineIndexFile(ByVal SourceFile As String, ByVal LineSep As String, _
                                                        ByVal Enc As Encoding) As Long
        Try
            Dim IdxFile As String = Path.GetDirectoryName(SourceFile) & "\" & Path.GetFileNameWithoutExtension(SourceFile) & _
                                                                                                            cLINEIDXFILEEXT
            Return MakeLineIndexFile(SourceFile, IdxFile, LineSep, Enc)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' generates an index file for lines, result index-file will be passed in
    ''' with default line-seperator (vbcrlf) and encoding (utf-8), both files will be checked
    ''' when index file already exists, it will be truncated before writing. 
    ''' </summary>
    ''' <param name="SourceFile">source file, to create index</param>
    ''' <param name="DestFile">index file name</param>
    ''' <returns>number of bytes written to the index file or -1 when an error occures</returns>
    Public Function MakeLineIndexFile(ByVal SourceFile As String, ByVal DestFile As String) As Long
        Return MakeLineIndexFile(SourceFile, DestFile, "", Nothing)
    End Function

    ''' <summary>
    ''' generates an index file for lines, result index-file with encoding (utf-8), 
    ''' both files will be checked, when index file already exists, 
    ''' it will be truncated before writing.
    ''' </summary>
    ''' <param name="SourceFile">source file, to create index</param>
    ''' <param name="DestFile">index file name</param>
    ''' <param name="LineSep">string for line seperation (default = vbcrlf)</param>
    ''' <returns>number of bytes written to the index file or -1 when an error occures</returns>
    Public Function MakeLineIndexFile(ByVal SourceFile As String, ByVal DestFile As String, _
                                                ByVal LineSep As String) As Long
        Return MakeLineIndexFile(SourceFile, DestFile, LineSep, Nothing)
    End Function


    ''' <summary>
    ''' generates an index file for lines, result index-file will be passed in
    ''' with default line-seperator (vbcrlf) and encoding (utf-8), both files will be open and exisiting
    ''' </summary>
    ''' <param name="SourceFile">source file, to create index</param>
    ''' <param name="DestFile">index file name</param>
    ''' <param name="LineSep">string for line seperation (default = vbcrlf)</param>
    ''' <param name="Enc">encoding to use</param>
    ''' <returns>number of bytes written to the index file or -1 when an error occures</returns>
    Public Function MakeLineIndexFile(ByVal SourceFile As String, ByVal DestFile As String, _
                            ByVal LineSep As String, ByVal Enc As Encoding) As Long
        Dim fsSource As FileStream = Nothing
        Dim fsDest As FileStream = Nothing
        Try
            Dim fiSource As New FileInfo(SourceFile)
            ' A missing source returns -1 without creating the destination.
            If Not fiSource.Exists Then Return -1
            fsSource = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
            fiSource = Nothing
            Dim fiDest As New FileInfo(DestFile)
            If Not fiDest.Exists Then
                If Not fiDest.Directory.Exists Then fiDest.Directory.Create()
                fsDest = New FileStream(DestFile, FileMode.CreateNew, FileAccess.ReadWrite)
            Else
                ' An existing destination is truncated; a new one is created together with its
                ' directory.
                fsDest = New FileStream(DestFile, FileMode.Truncate, FileAccess.ReadWrite)
            End If
            fiDest = Nothing
            ' The called overload closes both streams; on an exception both are closed below.
            Return MakeLineIndexFile(fsSource, fsDest, LineSep, Enc, False)
        Catch ex As Exception
            MakeLineIndexFile = -1
            pvtCloseFStrm(fsSource)
            pvtCloseFStrm(fsDest)
        End Try
    End Function

    ''' <summary>
    ''' Creates an index file off lines positions in file, of given line-seperator in filestream
    ''' </summary>
    ''' <param name="SourceStrm">Open filestream of given source filename </param>
    ''' <param name="DestStrm">Open filestream of given index file name</param>
    ''' <param name="LineSep">Seperating characters for text lines</param>
    ''' <param name="Enc">Encoding of given source file</param>
    ''' <returns>Number of lines in file or -1 on error</returns>
    ''' <remarks>gets an index file off all lines positions in file, start pos, end pos (exclusive next seperator). 
    ''' Given filestreams would be open and index file will be empty and first.
    ''' All line seperator chars belongs to the line they end.</remarks>
    Public Function MakeLineIndexFile(ByVal SourceStrm As FileStream, ByVal DestStrm As FileStream, _
                            ByVal LineSep As String, ByVal Enc As Encoding, ByVal KeepSourceOpen As Boolean) As Long
        Try
            '-- set defaults if empty -----------------------
            If String.IsNullOrEmpty(LineSep) Then LineSep = vbCrLf
            If Enc Is Nothing Then Enc = New UTF8Encoding
            ' The destination is always closed afterwards; the source only when KeepSourceOpen is
            ' False.
            Return pvtMakeLineIndexFile(SourceStrm, DestStrm, LineSep, Enc, KeepSourceOpen, False)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Generates a hash code for this file handler file (SHA-1)
    ''' </summary>
    ''' <remarks>Calculates on first hash over all content over file, and then run a hash over all these hASHES</remarks>
    Public Function HashCode(ReadBufferSize As Integer) As String
        Try
            Dim Hasher As New KsHashing
            ' Values below 1 hash the whole stream in one pass. Any other value selects the
            ' block-wise hash, whose block size is fixed at 1 MiB. The two modes give different
            ' strings for the same content, so compare only hashes made the same way.
            If ReadBufferSize < 1 Then
                Return Hasher.GetSHA1Hash(_FST)
            Else
                Return pvtHashCode(_FST)
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


#End Region

#Region "Methods - Private"
    Private Function pvtReadStreamLineForwardSlw(ByVal Strm As Stream, ByVal Enc As Encoding) As String
        Dim msLine As MemoryStream = Nothing

        '-- assemble line string so long till we find a seperat or eof ----
        Try
            msLine = New MemoryStream
            Dim iByte As Integer = 0
            Dim bHit As Boolean = False
            Dim iNextChar As Integer
            '-- get next char and check for collision with first line seperator char --
            Do
                iByte = Strm.ReadByte
                Select Case iByte
                    Case Is = 10, 13
                        '-- step is a seperator chars 
                        '   check for doube same line seperator char (mac idiots) --
                        iNextChar = Strm.ReadByte
                        Select Case iNextChar
                            Case Is = 10, 13
                                iByte = -1
                            Case Is > 0
                                '-- last step was no line seperator char --
                                Strm.Position -= 1
                            Case Else
                                '-- step was last char of stream --
                                bHit = True
                        End Select
                    Case Is > 0
                        '-- step is not a seperator, add it to string ------
                        '   we use a bytestream to read because multi-byte encodings --
                        msLine.WriteByte(CByte(iByte))
                    Case Is < 0
                        '-- EOF reached -----------------------------------
                        bHit = True
                End Select
            Loop Until iByte < 0
            If bHit Then Return Nothing
            Return Enc.GetString(msLine.ToArray)
        Catch ex As Exception
            Return Nothing
        Finally
            If msLine IsNot Nothing Then
                Try
                    msLine.Close()
                Catch ex As Exception
                End Try
                Try
                    msLine.Dispose()
                Catch ex As Exception
                End Try
                msLine = Nothing
            End If
        End Try
    End Function

    Private Function pvtReadStreamLineForwardFst(ByVal Strm As Stream, ByVal Enc As Encoding) As String
        Dim loSeekLine As Long = -1
        Dim msLine As MemoryStream = Nothing
        Try
            '-- we need a 2Gb file support, so use int64
            If Not Strm.CanSeek Then Return Nothing
            '-- if called on last line, leave and return nothing
            If (Strm.Position = Strm.Length) Then Return Nothing
            '-- make a backup of current position -----------
            loSeekLine = Strm.Position
            ' VB array bounds are inclusive, so this buffer holds 1026 bytes.
            Dim bBuf(1025) As Byte
            Dim iCount As Integer = 0
            Dim iLineEnd As Integer = -1
            Dim sLine As String = String.Empty
            msLine = New MemoryStream
            Dim iByte As Integer = 0
            Dim bHit As Boolean = False
            Dim dec As Decoder = Enc.GetDecoder()
            Dim cBuf(Enc.GetMaxCharCount(bBuf.Length) - 1) As Char
            Do
                iCount = Strm.Read(bBuf, 0, bBuf.Length)
                sLine &= New String(cBuf, 0, dec.GetChars(bBuf, 0, iCount, cBuf, 0))
                iLineEnd = sLine.IndexOf(_SepStr)
            Loop Until (iCount < bBuf.Length) Or (iLineEnd > -1)
            If iLineEnd > -1 Then sLine = sLine.Substring(0, iLineEnd)
            ' The position is advanced by the re-encoded byte length of the line plus the
            ' separator when one was found, so the next call starts at the following line. This
            ' holds only when the decoded text encodes back to the same number of bytes.
            Strm.Position = loSeekLine + Enc.GetByteCount(sLine & If(iLineEnd > -1, _SepStr, String.Empty))
            '-- and put the work on it -----------------------
            Return sLine
        Catch ex As Exception
            Return Nothing
        Finally
            If msLine IsNot Nothing Then
                Try
                    msLine.Close()
                Catch ex As Exception
                End Try
                Try
                    msLine.Dispose()
                Catch ex As Exception
                End Try
                msLine = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads a line, skip the last line, and read upside, to last line start, 
    ''' in given encoding and given file stream.
    ''' Tries to correct wrong seperator char sequenzes, which occures cross platform
    ''' </summary>
    ''' <param name="Strm">open filestream of last line, to read</param>
    ''' <param name="Enc">encoding of line to read in</param>
    ''' <returns>line string or nothing on error (default encoding ist utf-8)</returns>
    ''' <remarks>When called, the strems position must be exactly after the last line, 
    ''' position gets moved after last line seperator (direction front)</remarks>
    Private Function pvtReadStreamLineBackward(ByVal Strm As Stream, ByVal Enc As Encoding) As String
        ' Precondition: the position sits just after a line's separator, or at the end of the
        ' file. Position 0 returns Nothing, so repeated backward calls stop at the file start.
        Try
            Dim lSeekLineEnd As Long = 0
            Dim lSeekLineStart As Long = 0
            Dim lLastLineEnd As Long = 0
            Dim lenSep As Integer = _Enc.GetByteCount(_SepStr)

            Dim iSepStartIdx As Integer
            Const iScanBuffSize As Integer = 1024
            Dim iReadCnt As Integer
            Dim lReadStart As Long

            '-- check for pos at very end or beginning of file ------------
            If (Strm.Position = 0) Then Return Nothing
            '-- we need a 2Gb file support, so use int64
            lSeekLineEnd = Strm.Position
            lSeekLineStart = Strm.Position - lenSep
            If lSeekLineStart < 0 Then lSeekLineStart = 0
            '-- now get last line seperator, to get last char of last line ----------
            Dim bBuf(0 To CInt(lSeekLineEnd - lSeekLineStart) - 1) As Byte
            Strm.Position = lSeekLineStart
            Strm.Read(bBuf, 0, bBuf.Length)
            Dim sLine As String = Enc.GetString(bBuf)

            ' If the tail bytes are exactly the separator, they are excluded from the line.
            ' Otherwise a CR or LF among them is treated as another platform's line ending and
            ' stepped over. With neither, the line ends at the current position.
            If sLine.Equals(_SepStr) Then
                lLastLineEnd = lSeekLineEnd - lenSep
            ElseIf (bBuf(bBuf.GetLowerBound(0)) = 10 Or bBuf(bBuf.GetLowerBound(0)) = 13) Then
                lLastLineEnd = lSeekLineEnd - 2
            ElseIf (bBuf(bBuf.GetUpperBound(0)) = 10 Or bBuf(bBuf.GetUpperBound(0)) = 13) Then
                lLastLineEnd = lSeekLineEnd - 1
            Else
                lLastLineEnd = lSeekLineEnd
            End If

            Dim sLastLine As String = String.Empty
            '-- read in buffer to find a seperator ----------------
            Dim bScanBuff(0 To 1023) As Byte
            Do
                ' Scans back in blocks of at most 1024 bytes, prepending each decoded block, until
                ' a separator is found or the file start is reached.
                lReadStart = lLastLineEnd - iScanBuffSize
                If lReadStart < 0 Then lReadStart = 0
                Strm.Position = lReadStart
                iReadCnt = Strm.Read(bScanBuff, 0, CInt(lLastLineEnd - lReadStart))
                sLastLine = Enc.GetString(bScanBuff, 0, iReadCnt) & sLastLine
                iSepStartIdx = sLastLine.LastIndexOf(_SepStr)
                ' Falls back to a bare LF, then a bare CR, so lines ended by another convention
                ' still split.
                If iSepStartIdx < 0 Then
                    iSepStartIdx = sLastLine.LastIndexOf(vbLf)
                    If iSepStartIdx < 0 Then iSepStartIdx = sLastLine.LastIndexOf(vbCr)
                End If
                '-- yes we check same properties twice, but next loop moves start pos before last line end,
                '   and because we set this one "up", this check makes the loop jump after him.
                lLastLineEnd = lLastLineEnd - iScanBuffSize
                If lLastLineEnd < 0 Then lLastLineEnd = 0
            Loop Until (lReadStart = 0) Or (iSepStartIdx > -1)
            ' No separator before the line means it is the first line. Setting position 0 makes
            ' the next backward call return Nothing.
            If iSepStartIdx < 0 Then
                '-- found no separator, first and only line -----
                Strm.Position = 0
                Return sLastLine
            Else
                '-- found some sort of line seperator ----------
                Strm.Position = lSeekLineEnd - (sLastLine.Length - iSepStartIdx)
                ' CR and LF are trimmed from both ends of the returned line.
                sLastLine = sLastLine.Substring(iSepStartIdx).Trim(vbCrLf.ToCharArray)
                If sLastLine.StartsWith(_SepStr) Then
                    iSepStartIdx += lenSep
                ElseIf sLastLine.StartsWith(vbCr) Or sLastLine.StartsWith(vbLf) Then
                    iSepStartIdx += 1
                End If
                Return sLastLine
            End If
        Catch ex As Exception
            Return Nothing
        Finally

        End Try
    End Function

    Private Function pvtHashCode(ByVal FStrm As Stream) As String
        ' Each 1 MiB block is hashed on its own; the hash strings are then concatenated and hashed
        ' again as ASCII. Example: a 2.5 MiB file gives three block hashes. Changing BlockSize
        ' changes every result.
        Dim BlockSize As Integer = 1048576
        Dim lPos As Long = -1
        Try
            Dim iCount As Integer
            Dim Hasher As New KsHashing()

            '-- need a beak when this routine is call on a filestream from a timeout object --
            lPos = FStrm.Position

            Dim sbMem As New System.Text.StringBuilder
            Dim Buffer(0 To BlockSize - 1) As Byte
            Dim lReadPos As Long = 0
            Dim bReadData As Boolean = True

            '-- setup event args and commit first event
            FStrm.Position = 0
            Dim RaiseEA As KsFileHandleProgressEventArgs = Nothing
            Dim lFStrmLngth As Long = FStrm.Length
            Dim lReadCnt As Long = 0

            ' A short read ends the loop. A length that is an exact multiple of the block size
            ' takes one more zero-length read, which adds no hash but raises one more progress
            ' event.
            Do
                '-- readin a block-------------
                iCount = FStrm.Read(Buffer, 0, BlockSize)
                lReadCnt += iCount
                '-- get hash over block of bytes -------
                If iCount > 0 Then sbMem.Append(Hasher.GetSHA1Hash(Buffer, 0, iCount))

                '-- raise and update event (incl. first event)
                If _FireEvents Then
                    RaiseEA = New KsFileHandleProgressEventArgs(lReadCnt, lFStrmLngth, "Calculate hash")
                    RaiseEvent TaskProgress(Me, RaiseEA)
                End If
            Loop Until iCount < BlockSize
            '-- generate hash over hASHes, and reset source stream postion (just in case  ) --
            Return Hasher.GetSHA1Hash(New ASCIIEncoding().GetBytes(sbMem.ToString))

        Catch ex As Exception
            Return String.Empty
        Finally
            ' lPos stays -1 if reading Position failed, and then nothing is restored.
            If lPos > -1 Then
                Try
                    FStrm.Position = lPos
                Catch ex As Exception
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Create an index file of text in given stream, index file will be copied to given IdxFS
    ''' </summary>
    ''' <param name="FSSource">Filestream of given Textsource</param>
    ''' <param name="FSDest">Filestream of given index file</param>
    ''' <param name="LineSep">Seperation char string</param>
    ''' <param name="Enc">Encoding</param>
    ''' <param name="KeepSourceOpen">When true, source filestream will be not closed</param>
    ''' <returns>Number of lines found</returns>
    ''' <remarks>gets an index file off all lines positions in file, start pos, end pos (exclusive next seperator). 
    ''' Given filestreams have to be open and index file will be append to it's current positon.
    ''' All line seperator chars belongs to the line they end.</remarks>
    Private Function pvtMakeLineIndexFile(ByVal FSSource As Stream, ByVal FSDest As Stream, _
                ByVal LineSep As String, ByVal Enc As Encoding, _
                ByVal KeepSourceOpen As Boolean, ByVal KeepDestOpen As Boolean) As Long
        ' Entries are written at the destination's current position. Callers truncate it first so
        ' the index starts at offset 0, which pvtGetLineStart relies on.
        Dim BuffBorder As Long = 1048576
        Dim LineIdxSize As Integer = 1048576
        Dim lReturn As Long
        Dim lSrcStartPos As Long = -1
        Try
            '-- check and save position of source stream, and write a position on line zero-entry at dest
            '-- for end of writing, we seek and seek back to start pos ---------
            Dim lNextLine As Long
            Dim lLastLine As Long
            Dim bLineIdxEntry As Byte()
            Dim bBuf() As Byte
            Dim iMidStart As Integer
            Dim iBuffSep As Integer
            Dim lReadPos As Long
            Dim iRead As Integer
            Dim bIsLsep As Boolean
            Dim iSeekLsep As Integer
            Dim i As Integer
            Dim bSep() As Byte

            '-- some parameter check -----------------------
            If String.IsNullOrEmpty(LineSep) Then Return -1
            If Enc Is Nothing Then Return -1

            ' insert here some end-char of all lines and increment lineiter ------
            lSrcStartPos = FSSource.Position

            lLastLine = -1
            bIsLsep = True
            bSep = Enc.GetBytes(LineSep)
            ' The buffer is one block plus the separator length, but only the first block's bytes
            ' are scanned. The extra bytes let a separator that starts at the end of a block be
            ' matched whole. Example: a 1 MiB block and CRLF give 1048578 bytes, so a CR at
            ' 1048575 is compared with the LF at 1048576.
            ReDim bBuf(0 To CInt(BuffBorder - 1) + bSep.Length)

            ' until permutation reeds its end, look for new lines and write 
            ' them to DestFile.  
            iMidStart = bSep.Length - 1
            iBuffSep = bBuf.Length - bSep.Length
            lReadPos = 0
            iRead = 0
            iSeekLsep = 0
            ' The scan always begins at offset 0, whatever the source position was. The saved
            ' position is restored in Finally, before any close.
            FSSource.Position = 0
            ' Counting starts at 1, so a file without any separator, including an empty file,
            ' counts as one line.
            lReturn = 1
            If FSSource.Length = 0 Then
                '-- first line of empty file always 0 --
                lNextLine = 0
            Else
                '-- first line always 1 ------------------
                lNextLine = 1
            End If
            '-- write only if there is something --
            FSDest.Write(BitConverter.GetBytes(lNextLine), 0, 8)
            Dim RaiseEA As KsFileHandleProgressEventArgs = Nothing
            Dim lFSSourceLngth As Long = FSSource.Length
            Dim lRead As Long = 0
            Dim iLastRaise As Integer = 1000

            '-- do the work till all is done ---------------
            Do
                iRead = FSSource.Read(bBuf, 0, bBuf.Length)
                If iRead < LineIdxSize Then
                    i = iRead
                Else
                    i = LineIdxSize
                End If
                lRead += i

                For i = 0 To i - 1
                    '////////////////////////////////////////////////////////////////////
                    '-- this section can be optmized by taking over complete position check
                    '   to next block. then we read a block, check and if possible add
                    '   lineiter and readpos by line counted, with a few improvements
                    '   in speed, i think.
                    '////////////////////////////////////////////////////////////////////
                    If (bBuf(i) = bSep(0)) Then
                        bIsLsep = True
                        iSeekLsep = 0
                        ' i + iMidStart stays inside the buffer because the buffer is bSep.Length
                        ' bytes longer than the scanned range.
                        For iSckLsep As Integer = i To i + iMidStart
                            If bBuf(iSckLsep) <> bSep(iSeekLsep) Then
                                bIsLsep = False
                                Exit For
                            End If
                            iSeekLsep += 1
                        Next
                        If bIsLsep Then
                            lReturn += 1
                            ' This is the file offset of the byte after the separator, that is,
                            ' the start of the next line. Example: block 2 with a CRLF separator
                            ' found at i = 10 gives iMidStart = 1 and an entry of 2 * 1048576 + 10
                            ' + 1 + 1 = 2097164.
                            lNextLine = CLng(lReadPos) * BuffBorder + (i + iMidStart) + 1
                            bLineIdxEntry = BitConverter.GetBytes(lNextLine)
                            ' An offset equal to the previous one is not written again, so
                            ' consecutive index entries always differ.
                            If lNextLine <> lLastLine Then
                                lLastLine = lNextLine
                                FSDest.Write(bLineIdxEntry, 0, bLineIdxEntry.Length)
                                '-- test update loop ---------------------------------------
                                iLastRaise -= 1
                                ' Progress is raised once per 1000 written entries. lRead counts
                                ' bytes scanned so far, not the current line offset.
                                If _FireEvents And iLastRaise < 1 Then
                                    iLastRaise = 1000
                                    RaiseEA = New KsFileHandleProgressEventArgs(lRead, lFSSourceLngth, "Generate line-index-file")
                                    RaiseEvent TaskProgress(Me, RaiseEA)
                                End If
                            End If
                        End If
                    End If
                Next
                lReadPos += 1
                '-- progress to next block ------------------------
                FSSource.Position = lReadPos * BuffBorder
            Loop Until iRead < BuffBorder
            '-- clean code and exit ------------------------
            Return lReturn
        Catch ex As Exception
            Return -1
        Finally
            '-- restore fs-source position
            If lSrcStartPos > -1 Then
                Try
                    FSSource.Position = lSrcStartPos
                Catch ex As Exception
                End Try
            End If
            '-- close instances ------------------------------
            If Not KeepSourceOpen Then
                Try
                    FSSource.Close()
                Catch ex As Exception
                End Try
                Try
                    FSSource.Dispose()
                Catch ex As Exception
                End Try
            End If
            If FSDest IsNot Nothing Then
                '-- cloase files ------------------------------
                Try
                    If FSDest.CanWrite Then FSDest.Flush()
                Catch ex As Exception
                End Try
                ' The destination is always flushed but closed only when KeepDestOpen is False.
                If Not KeepDestOpen Then
                    Try
                        FSDest.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        FSDest.Dispose()
                    Catch ex As Exception
                    End Try
                    FSDest = Nothing
                End If
            End If
        End Try
    End Function

    Private Function pvtEnCryptFile(ByVal SourceStrm As Stream, ByVal DestStrm As Stream, _
                                                    ByVal PassWord As String, ByVal KeepSourceOpen As Boolean) As Boolean
        Try
            ' A Return inside Try still runs Finally, so an empty password also closes the
            ' destination, and the source unless KeepSourceOpen is True.
            If String.IsNullOrEmpty(PassWord) Then Return False
            '-- some inits ---------------------------------
            Dim bBuffer(0 To 1024 * 1024 - 1) As Byte
            Dim iBuffCount As Integer = 0
            Dim Crypter As New KsCryption
            Dim bChiff() As Byte
            Dim msCrypted As MemoryStream
            Dim bCryBuff() As Byte
            '-- prepare Encryption --
            bChiff = Crypter.KsMakeKey(PassWord)
            Dim lMax As Long = SourceStrm.Length
            Dim lAct As Long = 0
            '-- do the read, crypt, write, loop -------------------
            Dim RaiseEA As KsFileHandleProgressEventArgs = Nothing
            Do
                '-- read data from source --------------------------
                iBuffCount = SourceStrm.Read(bBuffer, 0, 1024 * 1024)
                lAct += iBuffCount
                '-- crypting -------------------------------------
                msCrypted = New MemoryStream(bBuffer, 0, iBuffCount)
                bCryBuff = Crypter.Encrypt(msCrypted, bChiff)
                DestStrm.Write(bCryBuff, 0, bCryBuff.Length)
                msCrypted.Close()
                msCrypted.Dispose()

                '-- test update loop ----------------------------
                If _FireEvents Then
                    RaiseEA = New KsFileHandleProgressEventArgs(lAct, lMax, "Encrypt file")
                    RaiseEvent TaskProgress(Me, RaiseEA)
                End If
            Loop Until iBuffCount < 1024 * 1024
            DestStrm.Flush()
            Return True
        Catch ex As Exception
            Return False
        Finally
            If Not KeepSourceOpen Then pvtCloseFStrm(SourceStrm)
            pvtCloseFStrm(DestStrm)
        End Try
    End Function

    Private Function pvtDeCryptFile(ByVal SourceStrm As Stream, ByVal DestStrm As Stream, _
                                                    ByVal PassWord As String, ByVal KeepSourceOpen As Boolean) As Boolean
        Try
            ' As in encryption, the early Return still closes the destination in Finally.
            If String.IsNullOrEmpty(PassWord) Then Return False
            '-- some inits ---------------------------------
            Dim bBuffer(0 To 1024 * 1024 + 15) As Byte
            Dim iBuffCount As Integer = 0
            Dim Crypter As New KsCryption
            Dim bChiff() As Byte
            Dim msEcrypted As MemoryStream
            Dim bEcrBuff() As Byte
            '-- prepare Encryption --
            bChiff = Crypter.KsMakeKey(PassWord)
            Dim lMax As Long = SourceStrm.Length
            Dim lAct As Long = 0
            '-- do the read, crypt, write, loop -------------------
            Dim RaiseEA As KsFileHandleProgressEventArgs = Nothing
            Do
                '-- read data from source --------------------------
                iBuffCount = SourceStrm.Read(bBuffer, 0, 1024 * 1024 + 16)
                lAct += iBuffCount
                '-- crypting -------------------------------------
                msEcrypted = New MemoryStream(bBuffer, 0, iBuffCount)
                bEcrBuff = Crypter.Decrypt(msEcrypted, bChiff)
                DestStrm.Write(bEcrBuff, 0, bEcrBuff.Length)
                msEcrypted.Close()
                msEcrypted.Dispose()

                '-- test update loop ----------------------------
                If _FireEvents Then
                    RaiseEA = New KsFileHandleProgressEventArgs(lAct, lMax, "Decrypt file")
                    RaiseEvent TaskProgress(Me, RaiseEA)
                End If
            Loop Until iBuffCount < 1024 * 1024 + 16
            DestStrm.Flush()
            Return True
        Catch ex As Exception
            Return False
        Finally
            If Not KeepSourceOpen Then pvtCloseFStrm(SourceStrm)
            pvtCloseFStrm(DestStrm)
        End Try
    End Function

    Private Sub pvtCloseFStrm(ByVal FStrm As Stream)
        Try
            If FStrm IsNot Nothing Then
                With FStrm
                    ' Flush runs only when the stream is writable. Each step has its own Try, so a
                    ' failing Flush or Close does not skip the remaining steps.
                    If .CanWrite Then
                        Try
                            .Flush()
                        Catch ex As Exception
                        End Try
                    End If
                    Try
                        .Close()
                    Catch ex As Exception
                    End Try
                    Try
                        .Dispose()
                    Catch ex As Exception
                    End Try
                    ' FStrm is ByVal, so this clears only the local copy; the caller's variable
                    ' still refers to the closed stream.
                    FStrm = Nothing
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gets start position of startinf line (LineNr)
    ''' </summary>
    ''' <param name="LineNr">given LineNr</param>
    ''' <returns>Start Position on line or -1 on error</returns>
    Private Function pvtGetLineStart(ByVal LineNr As Long) As Long
        Try
            If _FSI Is Nothing Then Return -1
            ' Valid line numbers run from 1 to the number of index entries. Example: a 24-byte
            ' index has 3 entries, so LineNr 3 reads at offset 16 and LineNr 4 returns -1. LineNr
            ' 0 passes this check, but the negative Position throws and is caught as -1.
            If (LineNr < 0) Or ((LineNr - 1) * 8 > (_FSI.Length - 8)) Then Return -1
            _FSI.Position = (LineNr - 1) * 8
            Dim loLineStart As Long
            Dim bBuff(0 To 7) As Byte
            ' Only seven bytes are read into the eight-byte buffer. The top byte stays zero, which
            ' decodes the same value for any offset below 2^56.
            _FSI.Read(bBuff, 0, 7)
            ' The first index entry holds 1 for a non-empty file and 0 for an empty one, so 1 is
            ' subtracted to get offset 0. For an empty file this yields -1, which callers treat as
            ' "no line".
            If LineNr = 1 Then
                loLineStart = BitConverter.ToInt64(bBuff, 0) - 1
            Else
                loLineStart = BitConverter.ToInt64(bBuff, 0)
            End If
            Return loLineStart
        Catch ex As Exception
            Return -1
        End Try
    End Function

#End Region

#Region "IDispase"
    ' Um Fehler beim gleichzeitigen Aufruf von Dispose zu erkennen.
    Private _disposedValue As Boolean = False        ' Ermitteln Sie, ob Objekte mehrfach freigegeben werden.

    ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Streams are closed only on the first call; later calls just keep the flag set.
        If Not _disposedValue Then
            pvtCloseFStrm(_FST)
            pvtCloseFStrm(_FSI)
        End If
        Me._disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
End Namespace
