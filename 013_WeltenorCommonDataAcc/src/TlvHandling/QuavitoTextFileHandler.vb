' Reads and writes text in a file that may begin with a 256-byte header. The header starts with
' the mark "KSHF_" and, once ComputeDataHash(True) has run, holds a Base64 SHA-1 hash of the bytes
' after it. The file methods use the stream StartMultiAccess opened, which stays open with
' FileShare.None until StopMultiAccess or Dispose; when no such stream is open, each opens its own
' stream and closes it before returning. ClearFile refuses to run while that stream is open.
' Errors come back as False, an empty string or IsOk = False, not as exceptions.
Imports System.IO
Imports System.Text
Imports Weltenor.Common.DataAcc.General


Namespace TlvHandling

    ''' <summary>Diese Klasse realisiert die Behandlung für das Lesen/Schreiben von Informationen (i.A alle Textdaten) als TAG-LÄNGE-WERT(TLV)-Information.</summary>
    ''' <remarks>
    ''' In Programmzeilen werden vergleichende Bedingungen eingesetzt, die vom mathematischen Standpunkt aus überflüssig
    ''' aber als Uebersicht der Handhabbarkeit des Quelltextes als wesentlich gilt.
    ''' </remarks>
    <QuavitoCodeInfo("Jan Beispiel", "22.04.2010", "0.1.0")> _
    Public Class QuavitoTextFileHandler
        Implements IDisposable


#Region "private Const"
        ''' <summary>
        ''' Whenever the file starts with the mark, text data begins at this offset, and the hash
        ''' covers only the bytes from here on.
        ''' </summary>
        Private Const HEADERSIZE As Integer = 256
#End Region


#Region "private variables"
        '
        Private _FilePathName As String
        ''' <summary>
        ''' When True, AddData writes a header into an empty file, and ComputeDataHash treats the
        ''' first HEADERSIZE bytes as a header even without the mark.
        ''' </summary>
        Private _WithHash As Boolean
        ''' <summary>
        ''' Buffer size for the blockwise read in ReadTextData; the BlockSize setter keeps it a
        ''' power of two.
        ''' </summary>
        Private _BlockSize As Integer
        '
        Private _FS As FileStream
        ''' <summary>
        ''' Code page 1252 is a single-byte encoding, so each character written by AddData or read
        ''' back by the read methods takes one byte.
        ''' </summary>
        Private _TxtEnc As Encoding
        '
#End Region


#Region "Events"
        ''' <summary>
        ''' Raised once per block by ReadTextData in blockwise mode when its WithEvents argument is
        ''' True, with the bytes read so far and the file length.
        ''' </summary>
        Public Event ReadProgress As TmxDataAccProgressEventHandler
#End Region

#Region "Destructores"
        Public Sub New()
            _FilePathName = String.Empty
            _WithHash = True
            _BlockSize = 1024
            _TxtEnc = Encoding.GetEncoding(1252)
        End Sub


#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Only the shared stream needs releasing here, because every method closes any stream
            ' it opened itself in its Finally block.
            If Not Me.disposedValue Then
                If disposing Then
                    Me.StopMultiAccess()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        'Diese Prozedur wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie den Bereinigungscode in Dispose(ByVal disposing As Boolean) weiter oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

#End Region

#Region "public properties"

        Public Property FilePathName() As String
            Get
                Return _FilePathName
            End Get
            Set(ByVal PathName As String)
                ' Concatenating with an empty string turns Nothing into an empty string, so Trim
                ' never meets a null reference.
                _FilePathName = (String.Empty & PathName).Trim
            End Set
        End Property

        Public Property WithFileHash() As Boolean
            Get
                Return _WithHash
            End Get
            Set(ByVal WithHash As Boolean)
                _WithHash = WithHash
            End Set
        End Property

        Public Property BlockSize() As Integer
            Get
                Return _BlockSize
            End Get
            Set(ByVal BSize As Integer)
                ' Rounds up to the next power of two between 1024 and 1048576. For example, 3000
                ' becomes 4096, 0 or a negative value becomes 1024, and 600000 or more becomes
                ' 1048576.
                Select Case BSize
                    Case Is <= 1024
                        BSize = 1024
                    Case Is <= 2048
                        BSize = 2048
                    Case Is <= 4096
                        BSize = 4096
                    Case Is <= 8192
                        BSize = 8192
                    Case Is <= 16384
                        BSize = 16384
                    Case Is <= 32768
                        BSize = 32768
                    Case Is <= 65536
                        BSize = 65536
                    Case Is <= 131072
                        BSize = 131072
                    Case Is <= 262144
                        BSize = 262144
                    Case Is <= 524288
                        BSize = 524288
                    Case Else
                        BSize = 1048576
                End Select
                _BlockSize = BSize
            End Set
        End Property
#End Region

#Region "methodes: public"

        ''' <summary>
        ''' Returns the Base64 SHA-1 hash of everything after the header, or of the whole file when
        ''' there is no header. A missing file or any error gives an empty string. With WriteToFile
        ''' the signature is also stored in the header.
        ''' </summary>
        Public Function ComputeDataHash(ByVal WriteToFile As Boolean) As String
            Dim iFS As FileStream = Nothing
            Dim strHashSig As String
            Dim bytHash() As Byte
            Dim shHsh As System.Security.Cryptography.SHA1Managed
            Dim fiData As FileInfo
            '
            Try
                '
                iFS = _FS
                If iFS Is Nothing Then
                    '
                    fiData = New FileInfo(_FilePathName)
                    If Not fiData.Exists Then
                        '
                        Return String.Empty
                        '
                    Else
                        '
                        iFS = New FileStream(_FilePathName, FileMode.Open)
                        '
                    End If
                    '
                End If
                '
                Dim bytMark(4) As Byte
                iFS.Position = 0
                ' Five bytes, the length of the mark, are enough to tell whether a header is
                ' present.
                iFS.Read(bytMark, 0, bytMark.Length)
                Dim bHasHead As Boolean = _WithHash OrElse (New ASCIIEncoding).GetString(bytMark) = "KSHF_"
                If bHasHead Then
                    ' A header is assumed when WithFileHash is set or the file starts with the
                    ' mark; with a header, the header bytes themselves are never part of the hash.
                    iFS.Position = HEADERSIZE
                Else
                    ' Without a header there is no room for the signature, so writing is refused
                    ' rather than overwriting the first data bytes.
                    If WriteToFile Then
                        Return String.Empty
                    End If
                    iFS.Position = 0
                End If
                '
                shHsh = New Security.Cryptography.SHA1Managed
                ' ComputeHash reads from the current position to the end of the stream, so the
                ' position set above decides what is hashed.
                bytHash = shHsh.ComputeHash(iFS)
                '
                strHashSig = "KSHF_SHA1@" & Convert.ToBase64String(bytHash)
                '
                ComputeDataHash = Convert.ToBase64String(bytHash)
                '
                If WriteToFile Then
                    '
                    Dim bytHeaderInfo() As Byte = (New ASCIIEncoding).GetBytes(strHashSig)
                    ' The new array is zero-filled, so the signature is followed by zero bytes,
                    ' where GetFileHashB64 stops. An SHA-1 hash is 20 bytes, or 28 Base64
                    ' characters, so the 38-byte signature fits easily.
                    Dim bytHeader(HEADERSIZE - 1) As Byte
                    '
                    Array.ConstrainedCopy(bytHeaderInfo, 0, bytHeader, 0, bytHeaderInfo.Length)
                    '
                    iFS.Position = 0
                    ' Only the header bytes are rewritten, and the data after HEADERSIZE stays
                    ' exactly as it was hashed.
                    iFS.Write(bytHeader, 0, bytHeader.Length)
                    '
                    iFS.Flush()
                    '
                End If
                '
            Catch exG As Exception
                '
                Return String.Empty
                '
            Finally
                '
                If _FS Is Nothing Then
                    ' Only a stream opened by this call is closed, and the shared stream stays
                    ' open for the calls that follow.
                    If Not iFS Is Nothing Then
                        iFS.Close()
                        iFS.Dispose()
                    End If
                End If
                '
            End Try
            '
        End Function

        ''' <summary>
        ''' Returns the first HEADERSIZE bytes as Base64 so that raw bytes can travel as a string;
        ''' if the file is shorter than that, the rest stays zero. A missing file or an error gives
        ''' an empty string.
        ''' </summary>
        Public Function GetHeaderB64() As String
            Dim iFS As System.IO.FileStream = Nothing
            Dim fiF As System.IO.FileInfo
            '
            Try
                iFS = _FS
                '
                If iFS Is Nothing Then
                    '
                    fiF = New FileInfo(_FilePathName)
                    If Not fiF.Exists Then
                        Return String.Empty
                        '
                    Else
                        '
                        iFS = New FileStream(_FilePathName, FileMode.Open)
                        '
                    End If
                    '
                End If
                '
                iFS.Position = 0
                Dim bytHead(HEADERSIZE - 1) As Byte
                iFS.Read(bytHead, 0, HEADERSIZE)
                GetHeaderB64 = System.Convert.ToBase64String(bytHead)
                '
            Catch exG As Exception
                '
                Return String.Empty
                '
            Finally
                '
                If Not iFS Is Nothing Then
                    If _FS Is Nothing Then
                        iFS.Close()
                        iFS.Dispose()
                    End If
                End If
                '
            End Try
            '
        End Function

        ''' <summary>
        ''' The header must start with the mark, and the hash is the text after the first '@' up to
        ''' the first zero byte. For example, "KSHF_SHA1@" plus 28 Base64 characters and then zeros
        ''' returns those 28 characters. A header that holds only the mark, as AddData writes it,
        ''' has no '@' and gives an empty string.
        ''' </summary>
        Public Function GetFileHashB64() As String
            '
            Try
                Dim strHash As String = String.Empty
                Dim strHead As String = Me.GetHeaderB64()
                Dim strSig As String = (New System.Text.ASCIIEncoding()).GetString(Convert.FromBase64String(strHead))
                ' For a missing file the decoded header is empty, so Substring throws and the
                ' Catch returns an empty string.
                If strSig.Substring(0, 5) = "KSHF_" Then
                    Dim intIdx As Integer = strSig.IndexOf("@")
                    Dim intZTIdx As Integer = strSig.IndexOf(ChrW(0))
                    If intIdx > -1 Then
                        Dim strHsh As String = String.Empty
                        If intZTIdx < 0 Then
                            strHsh = strSig.Substring(intIdx + 1, strSig.Length - intIdx - 1)
                        Else
                            strHsh = strSig.Substring(intIdx + 1, intZTIdx - intIdx - 1)
                        End If
                        strHash = strHsh
                    End If
                End If
                Return strHash
                '
            Catch exG As Exception
                '
                Return String.Empty
                '
            End Try
        End Function


        ''' <summary>
        ''' Appends DataStr as encoded bytes with no separator, and an empty file first gets a
        ''' header when a hash is wanted or WithFileHash is set. With RecalcHash the hash is
        ''' recomputed, but only for a file that is new or already starts with the mark. Returns
        ''' False on any failure, including ten failed opening attempts.
        ''' </summary>
        Public Function AddData(ByVal DataStr As String, ByVal RecalcHash As Boolean) As Boolean
            Dim bytData As Byte() = Nothing
            Dim iHsh As Boolean = False
            Dim iFS As FileStream = Nothing
            Try
                '
                iFS = _FS
                If iFS Is Nothing Then
                    Dim iFI As New FileInfo(_FilePathName)
                    If Not iFI.Exists Then
                        If Not iFI.Directory.Exists Then
                            iFI.Directory.Create()
                        End If
                        ' A file that does not exist yet gets a header below, so no mark check is
                        ' needed. With the shared stream open this branch is skipped, and the
                        ' check below needs more than five bytes to succeed.
                        iHsh = RecalcHash
                    End If
                    '
                    Dim intTries As Integer = 10
                    While intTries > 0
                        Try
                            ' FileShare.None makes this throw while another process holds the
                            ' file. Up to ten attempts are made with random pauses of 0 to 99 ms,
                            ' and the last failure goes to the outer Catch.
                            iFS = New FileStream(_FilePathName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                            intTries = 0
                        Catch exIOStrm As Exception
                            Dim rndNr As New Random(BitConverter.ToInt32(BitConverter.GetBytes(Now.Ticks), 0))
                            System.Threading.Thread.Sleep(rndNr.Next(100))
                            intTries -= 1
                            If intTries = 0 Then
                                Throw exIOStrm
                            End If
                        End Try
                    End While
                    '
                End If
                '
                If Not iHsh And RecalcHash Then
                    If iFS.Length > 5 Then
                        Dim bData(4) As Byte
                        iFS.Position = 0
                        iFS.Read(bData, 0, bData.Length)
                        Dim strData As String = (New System.Text.ASCIIEncoding).GetString(bData)
                        If strData = "KSHF_" Then
                            iHsh = True
                        Else
                            iHsh = False
                        End If
                    End If
                End If
                '
                If iFS.Length > 0 Then
                    iFS.Position = iFS.Length
                    '
                    ' if (iHsh OR _WithHash); Position must be 256
                    '
                ElseIf iHsh Or _WithHash Then
                    ' A new header holds only the mark followed by zeros, so GetFileHashB64
                    ' returns an empty string until ComputeDataHash fills in the hash.
                    Dim bHead(HEADERSIZE - 1) As Byte
                    Dim bMark() As Byte = (New System.Text.ASCIIEncoding).GetBytes("KSHF_")
                    Array.Copy(bMark, bHead, bMark.Length)
                    iFS.Write(bHead, 0, bHead.Length)
                    iFS.Flush()
                Else
                    iFS.Position = 0
                End If
                '
                bytData = _TxtEnc.GetBytes("" & DataStr)
                iFS.Write(bytData, 0, bytData.Length)
                iFS.Flush()
                AddData = True
                '
                If iHsh Then
                    ' The stream was opened with FileShare.None, and ComputeDataHash reopens the
                    ' file when no shared stream exists, so it must be closed first. Closing it
                    ' again in Finally does no harm.
                    If _FS Is Nothing Then
                        iFS.Close()
                    End If
                    '
                    ' this will be the case only when "RecalcHash" is TRUE
                    '
                    AddData = Me.ComputeDataHash(True).Length > 0
                End If
                '
            Catch exG As Exception
                Return False
            Finally
                If _FS Is Nothing Then
                    If Not iFS Is Nothing Then
                        iFS.Close()
                        iFS.Dispose()
                    End If
                End If
            End Try
            '
        End Function

        ''' <summary>
        ''' Returns the text after the header, or the whole file when it lacks the mark. AtOnce uses
        ''' one Read call; otherwise the file is read in BlockSize blocks. IsOk is False and the
        ''' result empty when the file is missing, cannot be opened after ten tries 50 ms apart, or
        ''' anything throws.
        ''' </summary>
        Public Function ReadTextData(ByVal AtOnce As Boolean, ByVal [WithEvents] As Boolean, ByRef IsOk As Boolean) As String
            Dim iFS As FileStream = Nothing
            Dim memStr As MemoryStream = Nothing
            Try
                '
                iFS = _FS
                Dim strData As String = String.Empty
                IsOk = True
                If iFS Is Nothing Then
                    Dim iFI As New System.IO.FileInfo(_FilePathName)
                    If Not iFI.Exists Then
                        IsOk = False
                        Return String.Empty
                    End If
                    '
                    Dim intTries As Integer = 10
                    While intTries > 0
                        Try
                            iFS = New FileStream(_FilePathName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            intTries = 0
                        Catch exIOStrm As Exception
                            System.Threading.Thread.Sleep(50)
                            intTries -= 1
                            If intTries = 0 Then
                                Throw exIOStrm
                            End If
                        End Try
                    End While
                    '
                End If
                '
                If iFS Is Nothing Then
                    '
                Else
                    '
                    Dim bytHead(4) As Byte
                    Dim bIsHash As Boolean = False
                    iFS.Position = 0
                    iFS.Read(bytHead, 0, bytHead.Length)
                    bIsHash = ((New System.Text.ASCIIEncoding).GetString(bytHead) = "KSHF_")
                    If bIsHash Then
                        iFS.Position = HEADERSIZE
                    Else
                        iFS.Position = 0
                    End If
                    '
                    If AtOnce Then
                        Dim bytData() As Byte = Nothing
                        If bIsHash Then
                            ' The bound leaves out the header, so a 1280-byte file with a header
                            ' yields 1024 data bytes. An empty file without the mark gets bound -1
                            ' and empty text. A length beyond Integer range makes CInt throw into
                            ' the Catch.
                            ReDim bytData(CInt(iFS.Length) - HEADERSIZE - 1)
                        Else
                            ReDim bytData(CInt(iFS.Length) - 1)
                        End If
                        iFS.Read(bytData, 0, bytData.Length)
                        strData = _TxtEnc.GetString(bytData)
                        '
                    Else
                        Dim bytBlock(_BlockSize - 1) As Byte
                        memStr = New MemoryStream
                        Dim intBRd As Integer = 0
                        Dim lngWCnt As Long = 0
                        ' The loop runs while intBRd is 0. A full block resets it to 0, a short
                        ' block ends the loop with its count, and a zero read sets -1. With
                        ' 1024-byte blocks, 2500 bytes read as 1024, 1024 and 452; exactly 2048
                        ' bytes need a third read that returns 0.
                        While intBRd = 0
                            intBRd = iFS.Read(bytBlock, 0, bytBlock.Length)
                            lngWCnt += intBRd
                            If intBRd - bytBlock.Length = 0 Then
                                intBRd = 0
                                memStr.Write(bytBlock, 0, bytBlock.Length)
                            Else
                                memStr.Write(bytBlock, 0, intBRd)
                                If intBRd = 0 Then
                                    intBRd = -1
                                End If
                            End If
                            '
                            If [WithEvents] Then
                                RaiseEvent ReadProgress(Me, New QuavitoDataAccProgressEventArgs(lngWCnt, iFS.Length))
                            End If
                            '
                        End While
                        strData = _TxtEnc.GetString(memStr.ToArray)
                        '
                    End If
                    '
                End If
                Return strData
                '
            Catch exG As Exception
                '
                IsOk = False
                Return String.Empty
                '
            Finally
                '
                If _FS Is Nothing Then
                    If Not iFS Is Nothing Then
                        iFS.Close()
                        iFS.Dispose()
                    End If
                    '
                    If Not memStr Is Nothing Then
                        memStr.Close()
                        memStr.Dispose()
                    End If
                End If
                '
            End Try
        End Function

        ''' <summary>
        ''' Starts at byte offset Start without skipping a header and returns the lines between
        ''' "[DataBegin]" and the next "[DataEnd]", each ended with CR LF. For example, the lines
        ''' "x", "[DataBegin]", "a", "b" and "[DataEnd]" give "a" CR LF "b" CR LF. A "[DataEnd]"
        ''' before any begin line stops with an empty result, and with no end line reading runs to
        ''' the end of the stream.
        ''' </summary>
        Public Function ReadRecordData(ByVal Start As Integer, ByRef EndRead As Integer, ByRef IsOk As Boolean) As String
            Dim rdr As TextReader = Nothing
            Dim iFS As FileStream = Nothing
            Try
                '
                iFS = _FS
                IsOk = True
                ReadRecordData = String.Empty
                If iFS Is Nothing Then
                    Dim iFI As New System.IO.FileInfo(_FilePathName)
                    If Not iFI.Exists Then
                        IsOk = False
                        Return String.Empty
                    End If
                    '
                    Dim intTries As Integer = 10
                    While intTries > 0
                        Try
                            iFS = New FileStream(_FilePathName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            intTries = 0
                        Catch exIOStrm As Exception
                            System.Threading.Thread.Sleep(50)
                            intTries -= 1
                            If intTries = 0 Then
                                Throw exIOStrm
                            End If
                        End Try
                    End While
                    '
                End If
                '
                If Not iFS Is Nothing Then
                    iFS.Position = Start
                    rdr = New StreamReader(iFS, _TxtEnc)
                    Dim strData As String = String.Empty
                    Dim bEnd As Boolean = False
                    Dim bBeg As Boolean = False
                    Dim strRow As String = String.Empty
                    '
                    While Not bEnd AndAlso rdr.Peek() >= 0
                        strRow = rdr.ReadLine
                        '
                        Select Case strRow
                            Case "[DataBegin]"
                                bBeg = True
                            Case "[DataEnd]"
                                bEnd = True
                            Case Else
                                If bBeg Then
                                    strData &= strRow & ChrW(13) & ChrW(10)
                                End If
                        End Select
                    End While
                    '
                    EndRead = CInt(iFS.Position)
                    Return strData
                    '
                End If
                '
            Catch exG As Exception
                '
                IsOk = False
                Return String.Empty
                '
            Finally
                '
                If _FS Is Nothing Then
                    If Not iFS Is Nothing Then
                        iFS.Close()
                        iFS.Dispose()
                    End If
                    '
                    If Not rdr Is Nothing Then
                        rdr.Close()
                        rdr.Dispose()
                    End If
                End If
                '
            End Try
        End Function

        ''' <summary>
        ''' Truncates or creates the file, leaving no header, so the next AddData starts it anew.
        ''' Returns False without touching the file while the shared stream is open, and also after
        ''' ten failed attempts 50 ms apart.
        ''' </summary>
        Public Function ClearFile() As Boolean
            If Not _FS Is Nothing Then
                Return False
            Else
                ClearFile = True
                Dim iFS As FileStream = Nothing
                Try
                    Dim iFI As New FileInfo(_FilePathName)
                    If Not iFI.Exists Then
                        If Not iFI.Directory.Exists Then
                            iFI.Directory.Create()
                        End If
                    End If
                    '
                    Dim intTries As Integer = 10
                    While intTries > 0
                        Try
                            '
                            iFI.Refresh()
                            If iFI.Exists Then
                                iFS = New FileStream(_FilePathName, FileMode.Truncate, FileAccess.ReadWrite, FileShare.None)
                            Else
                                iFS = New FileStream(_FilePathName, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
                            End If
                            intTries = 0
                            '
                        Catch exIOStrm As Exception
                            System.Threading.Thread.Sleep(50)
                            intTries -= 1
                            If intTries = 0 Then
                                Throw exIOStrm
                            End If
                        End Try
                    End While
                    '
                Catch exg As Exception
                    Return False
                Finally
                    If Not iFS Is Nothing Then
                        iFS.Close()
                        iFS.Dispose()
                    End If
                End Try
            End If
        End Function

        ''' <summary>
        ''' Opens the file once with FileShare.None and keeps it in _FS, so later calls reuse it and
        ''' other openers are locked out until StopMultiAccess. Calling this while the stream is
        ''' already open returns True without reopening. After ten failed attempts it returns False.
        ''' </summary>
        Public Function StartMultiAccess() As Boolean
            If Not _FS Is Nothing Then
                Return True
            Else
                Try
                    '
                    StartMultiAccess = True
                    Dim iFI As New FileInfo(_FilePathName)
                    If Not iFI.Exists Then
                        If Not iFI.Directory.Exists Then
                            iFI.Directory.Create()
                        End If
                    End If
                    '
                    Dim intTries As Integer = 10
                    While intTries > 0
                        Try
                            If iFI.Exists Then
                                _FS = New FileStream(_FilePathName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            Else
                                _FS = New FileStream(_FilePathName, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
                            End If
                            intTries = 0
                        Catch exIOStrm As Exception
                            Dim rndNr As New Random(BitConverter.ToInt32(BitConverter.GetBytes(Now.Ticks), 0))
                            System.Threading.Thread.Sleep(rndNr.Next(100))
                            intTries -= 1
                            If intTries = 0 Then
                                Throw exIOStrm
                            End If
                        End Try
                    End While
                    '
                Catch exG As Exception
                    ' _FS ends as Nothing, so the other methods go back to opening their own
                    ' streams.
                    StartMultiAccess = False
                    If Not _FS Is Nothing Then
                        Try
                            _FS.Close()
                            _FS.Dispose()
                        Finally
                            _FS = Nothing
                        End Try
                    End If
                End Try
            End If
        End Function

        ''' <summary>
        ''' The result is False only when Flush fails, and _FS is cleared in every case so later
        ''' calls open their own streams. Returns True when no stream is open.
        ''' </summary>
        Public Function StopMultiAccess() As Boolean
            If _FS Is Nothing Then
                Return True
            Else
                Try
                    StopMultiAccess = True
                    _FS.Flush()
                Catch exG As Exception
                    StopMultiAccess = False
                Finally
                    Try
                        _FS.Close()
                        _FS.Dispose()
                    Finally
                        _FS = Nothing
                    End Try
                End Try
            End If
        End Function
#End Region

    End Class


End Namespace
