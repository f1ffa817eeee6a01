' Stores a sequence of TLV-encoded records in one file, which may begin with a fixed 256-byte
' header holding a SHA-1 hash of everything after it. Callers set FilePathName, and optionally
' WithFileHash and BlockSize. They then append with AddData, list the records with AnalyseFile,
' read them back with ReadTlvData or ReadDataBinary, and empty the file with ClearFile. The
' private _FS stream is the shared state: while StartMultiAccess keeps it open, the read and write
' methods reuse it and leave it open until StopMultiAccess or Dispose, and ClearFile refuses to
' run. Otherwise each call opens its own exclusive stream and closes it before returning.
Imports System.IO
Imports system.Text
Imports system.Security
Imports System.Security.Cryptography

Imports ObleZa.Common.Dap.TlvBinary

Imports Weltenor
Imports Weltenor.Common.IO
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.General


Namespace TlvHandling
    ''' <summary>
    ''' Represents the TmxTlvFileHandler Class
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <TmxCodeInfoAttribute("Jan Muster", "2010-04-30", "0.2.0", _
 LastChangeDesc:="Header auf 2K erweitert")> _
    Public Class TmxTlvFileHandler
        Implements IDisposable

#Region "Constants"
        ''' <summary>
        ''' Size in bytes of the optional header at the start of the file; when the header is
        ''' present, TLV data begins at this offset and the hash covers only the bytes from here to
        ''' the end.
        ''' </summary>
        Private Const HEADERSIZE As Integer = 256
#End Region

#Region "Member Variables"

        ''' <summary>
        ''' Trimmed path of the TLV file; every method that opens its own stream, or creates the
        ''' directory, builds on this value.
        ''' </summary>
        Private _FilePathName As String = ""
        ''' <summary>
        ''' When True, an empty file gets a zeroed header before its first data, and ComputeDataHash
        ''' hashes from offset HEADERSIZE instead of 0.
        ''' </summary>
        Private _WithHash As Boolean = True
        ''' <summary>
        ''' Read buffer size for blockwise ReadDataBinary; the BlockSize setter keeps it a power of
        ''' two from 1024 to 1048576.
        ''' </summary>
        Private _BlockSize As Integer = 1024
        ''' <summary>
        ''' Stream held open between StartMultiAccess and StopMultiAccess; Nothing means each method
        ''' opens and closes a stream of its own.
        ''' </summary>
        Private _FS As FileStream

#End Region

#Region "Wrapped properties, methods, events"

#Region "I/f to TmxTlvHandler"
        'nothing (only Static Methods)

#End Region

#End Region

        ''' <summary>
        ''' Represents instance of TmxTlvFileHandler
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub New()
            MyBase.New()
        End Sub

#Region "Events I/F to Consumer"
        ''' <summary>
        ''' Raised only by blockwise ReadDataBinary when its WithEvents argument is True, once per
        ''' block, carrying the bytes read so far and the total file length.
        ''' </summary>
        Public Event ReadProgress As TmxDataAccProgressEventHandler

#Region "Events from TlvHandler "
        'nothing
#End Region
#End Region

#Region "Dispose"

        Private disposedValue As Boolean = False        ' Dient zur Erkennung von berflssigen Aufrufen.

        ' IDisposable.
        ''' <summary>
        ''' Disposes the component
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeated Dispose calls do nothing; the shared stream is released only
            ' when disposing is True, as it is a managed object.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Unverwalteten Speicher hier freigeben.
                    If Not _FS Is Nothing Then
                        ' Flush and close sit in separate Try blocks so that a failing flush still
                        ' lets the stream be closed.
                        Try
                            _FS.Flush()
                        Catch ex As Exception
                        End Try

                        Try
                            _FS.Close()
                            _FS.Dispose()
                        Catch ex As Exception
                        End Try

                        ' Clearing the field returns the handler to the per-call open and close
                        ' mode.
                        _FS = Nothing
                    End If

                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefgt, um das Dispose-Muster korrekt zu implementieren.
        ''' <summary>
        ''' Disposes the Component
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ndern Sie diesen Code nicht. Fgen Sie Bereinigungscode hinzu, um oben Dispose(disposing) zu berschreiben.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region


#Region "Properties"

        ''' <summary>
        ''' Sets or Returns File Path and file name
        ''' </summary>
        ''' <remarks></remarks>
        Public Property FilePathName() As String
            Get
                Return _FilePathName
            End Get
            Set(ByVal Value As String)
                ' Concatenating with an empty string turns Nothing into an empty string before
                ' Trim, and surrounding spaces are dropped before the path is used.
                _FilePathName = ("" & Value).Trim()

            End Set
        End Property

        ''' <summary>
        ''' Sets or Returns the compute File hash indicator
        ''' </summary>
        ''' <remarks></remarks>
        Public Property WithFileHash() As Boolean
            Get
                Return _WithHash
            End Get
            Set(ByVal Value As Boolean)
                _WithHash = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets or Returns the Blocksize for Reading Big Files (1024 &lt;= X &lt;= 1048576)
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Property BlockSize() As Integer
            Get
                Return _BlockSize
            End Get
            Set(ByVal value As Integer)
                ' Rounds up to the next power of two in the allowed range: 3000 becomes 4096, 0 or
                ' a negative value becomes 1024, and anything above 524288 becomes 1048576.
                Select Case value
                    Case Is <= 1024
                        value = 1024
                    Case Is <= 2048
                        value = 2048
                    Case Is <= 4096
                        value = 4096
                    Case Is <= 8192
                        value = 8192
                    Case Is <= 16384
                        value = 16384
                    Case Is <= 32768
                        value = 32768
                    Case Is <= 65536
                        value = 65536
                    Case Is <= 131072
                        value = 131072
                    Case Is <= 262144
                        value = 262144
                    Case Is <= 524288
                        value = 524288
                    Case Else
                        value = 1048576
                End Select
                _BlockSize = value
            End Set
        End Property

#End Region

#Region "Private Helper Methods"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Computes File Hash
        ''' </summary>
        ''' <param name="WriteToFile"></param>
        ''' <returns></returns>
        ''' <remarks>HEADERSIZE one 256 bytes</remarks>
        Public Function ComputeDataHash(ByVal WriteToFile As Boolean) As String
            ' Hashes the file content with SHA-1 and returns it as Base64, using the shared stream
            ' if there is one. With WriteToFile it also rewrites the first HEADERSIZE bytes as the
            ' marker text followed by zeros. An empty string means the file is missing or an error
            ' occurred.
            Dim fs As FileStream = Nothing
            Dim strHash As String
            Dim strMark As String
            Dim aryHash As Byte()
            Dim hash As SHA1Managed
            Dim encoding As ASCIIEncoding
            Dim fiFile As FileInfo
            Dim aryHashWithMark As Byte()
            Dim aryHashHead As Byte()
            Try
                fs = Me._FS
                If fs Is Nothing Then
                    fiFile = New FileInfo(Me._FilePathName)
                    If Not fiFile.Exists Then
                        Return String.Empty
                    End If

                    fs = New FileStream(Me._FilePathName, FileMode.Open)
                End If

                ' With a header, the hash covers only the bytes after it, so rewriting the header
                ' does not change the hash.
                If Me._WithHash Then
                    fs.Position = HEADERSIZE
                Else
                    fs.Position = 0
                End If
                hash = New SHA1Managed
                ' ComputeHash reads from the current position to the end of the stream and leaves
                ' the position at the end.
                aryHash = hash.ComputeHash(fs)

                ' SHA-1 yields 20 bytes, which is 28 Base64 characters, so the marker is 10 + 28 =
                ' 38 ASCII bytes.
                strMark = "KSHF_SHA1@" & Convert.ToBase64String(aryHash)

                strHash = Convert.ToBase64String(aryHash)
                If WriteToFile Then
                    encoding = New ASCIIEncoding
                    aryHashWithMark = encoding.GetBytes(strMark)
                    ' The new header array is all zeros; the 38 marker bytes go to its start and
                    ' the remaining 218 stay zero, which supplies the NUL that GetFileHashB64
                    ' looks for.
                    aryHashHead = New Byte(HEADERSIZE - 1) {}
                    Array.ConstrainedCopy(aryHashWithMark, 0, aryHashHead, 0, aryHashWithMark.Length)
                    ' The full 256-byte header is written at offset 0, replacing any earlier
                    ' marker.
                    fs.Position = 0
                    fs.Write(aryHashHead, 0, aryHashHead.Length)
                    fs.Flush()
                End If

            Catch ex As Exception
                strHash = String.Empty
            Finally
                ' Only a stream opened by this call is closed; the shared stream stays open for
                ' the caller.
                If _FS Is Nothing Then
                    If Not fs Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                End If
            End Try
            Return strHash
        End Function

        ''' <summary>
        ''' Gets the HeaderStr as Base64String
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Function GetHeaderB64() As String
            ' Returns the first HEADERSIZE bytes of the file as Base64, or an empty string when
            ' the file is missing or reading fails.
            Dim fs As FileStream = Nothing
            Dim strHeaderB64 As String
            Dim aryHeader() As Byte
            Dim fiFile As FileInfo
            Try
                fs = _FS
                If fs Is Nothing Then
                    fiFile = New FileInfo(_FilePathName)
                    If Not fiFile.Exists Then
                        Return String.Empty
                    End If

                    fs = New FileStream(_FilePathName, FileMode.Open)
                End If
                fs.Position = 0

                aryHeader = New Byte(HEADERSIZE - 1) {}
                ' If the file is shorter than HEADERSIZE, the unread part of the array stays zero,
                ' so the encoded result always stands for 256 bytes.
                fs.Read(aryHeader, 0, HEADERSIZE)
                strHeaderB64 = Convert.ToBase64String(aryHeader)
            Catch ex As Exception
                strHeaderB64 = String.Empty
            Finally
                If Not fs Is Nothing Then
                    If _FS Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                End If
            End Try

            Return strHeaderB64
        End Function

        ''' <summary>
        ''' Gets the File Hash String
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFileHashB64() As String
            ' Extracts the Base64 hash text from the header that ComputeDataHash writes, returning
            ' an empty string when there is no marker or anything fails.
            Dim sRet, strHeaderB64, strHdr As String
            Dim iHash, NulPos As Integer
            Try
                sRet = String.Empty
                strHeaderB64 = GetHeaderB64()
                'OBLEZA_TYPE_SIZE_VALUE_ASCII
                strHdr = (New ASCIIEncoding).GetString(Convert.FromBase64String(strHeaderB64))
                If strHdr.Substring(0, 5) = "KSHF_" Then 'Hash available
                    ' With the layout from ComputeDataHash, '@' is at index 9 and the first NUL at
                    ' index 38, so the hash is Substring(10, 28), the 28 Base64 characters.
                    iHash = strHdr.IndexOf("@")
                    NulPos = strHdr.IndexOf(Chr(0))
                    If (iHash > -1) Then
                        'Hash and NULL Byte behind Hash itself 
                        Dim Hash As String = String.Empty
                        ' Without any NUL, the hash runs to the end of the 256-character header.
                        If NulPos < 0 Then
                            Hash = strHdr.Substring(iHash + 1, strHdr.Length - iHash - 1)
                        Else
                            Hash = strHdr.Substring(iHash + 1, NulPos - iHash - 1)
                        End If
                        sRet = Hash
                    End If
                End If

            Catch ex As Exception
                sRet = String.Empty
            End Try
            Return sRet
        End Function

        ''' <summary>
        ''' Adds Data to File
        ''' </summary>
        ''' <param name="ObjCol">ObjCol to File</param>
        ''' <param name="RecalcHash">Recalculate file hash (only if file itself is not opened)</param>
        ''' <returns></returns>
        ''' <remarks>If file is not  there it will be created</remarks>
        Public Function AddData(ByVal ObjCol As Collection, _
                                ByVal RecalcHash As Boolean) As Boolean
            ' Serializes each item with TmxTlvHandler.ToTlv and joins the results in memory in
            ' collection order. They are then appended in one call to the byte-array overload, so
            ' the file is opened and the hash recomputed only once. A failing conversion stops
            ' before anything is written and returns False.
            Dim bRet As Boolean
            Dim ms As MemoryStream = Nothing
            Dim aryTlv() As Byte
            Dim o As Object
            Try
                aryTlv = Nothing
                ms = New MemoryStream
                For Each o In ObjCol
                    aryTlv = TmxTlvHandler.ToTlv(o, False)
                    ms.Write(aryTlv, 0, aryTlv.Length)
                    aryTlv = Nothing
                Next
                bRet = AddData(ms.ToArray, RecalcHash)
            Catch ex As Exception
                bRet = False
            Finally
                If ms IsNot Nothing Then
                    ms.Close()
                    ms.Dispose()
                End If
            End Try
            Return bRet
        End Function


        ''' <summary>
        ''' Adds Data to File
        ''' </summary>
        ''' <param name="TlvObj">Object to File</param>
        ''' <param name="RecalcHash">Recalculate file hash (only if file itself is not opened)</param>
        ''' <returns></returns>
        ''' <remarks>Gets TLV of Object and Adds Data to file. If file is not  there it will be created</remarks>
        Public Function AddData(ByVal TlvObj As Object, _
                                ByVal RecalcHash As Boolean) As Boolean
            ' Serializes one object to TLV and hands the bytes to the byte-array overload; a
            ' failing conversion yields False.
            Dim bRet As Boolean
            Dim aryTlv() As Byte
            Dim IsShaInclude As Boolean
            Try
                aryTlv = TmxTlvHandler.ToTlv(TlvObj, IsShaInclude)
                bRet = AddData(aryTlv, RecalcHash)
            Catch ex As Exception
                bRet = False
            End Try
            Return bRet
        End Function
        ''' <summary>
        ''' Adds Data to File
        ''' </summary>
        ''' <param name="Data">Data to file</param>
        ''' <param name="RecalcHash">Recalculate file hash (only if file itself is not opened)</param>
        ''' <returns></returns>
        ''' <remarks>If file is not  there it will be created</remarks>
        Public Function AddData(ByVal Data() As Byte, _
                                 ByVal RecalcHash As Boolean) As Boolean
            ' Appends raw bytes to the file, creating directory and file when needed. An empty
            ' file first gets a zeroed header when one is wanted, and with RecalcHash the header
            ' hash is rewritten afterwards. Any failure returns False.
            Dim fs As FileStream = Nothing
            Dim bRet As Boolean
            Dim bHasHdr As Boolean = False
            Dim fiFile As FileInfo
            Dim I As Integer
            Dim ex As Exception
            Dim rndm As Random
            Dim aryHdr() As Byte, aryHdrEmpty() As Byte
            Dim Dt As Date
            Try
                fs = Me._FS
                If fs Is Nothing Then
                    fiFile = New FileInfo(_FilePathName)
                    If Not fiFile.Exists Then
                        If Not fiFile.Directory.Exists Then
                            fiFile.Directory.Create()
                        End If
                        ' For a file that does not exist yet, RecalcHash alone decides whether it
                        ' gets a header.
                        bHasHdr = RecalcHash
                    End If
                    ' Up to 10 attempts to open the file exclusively, each failure followed by a
                    ' random pause below 100 ms so that concurrent writers drift apart; the tenth
                    ' failure is rethrown to the outer Catch.
                    I = 10
                    Do While I > 0
                        Try
                            fs = New FileStream(Me._FilePathName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                            I = 0
                        Catch ex
                            Dt = Date.Now
                            ' The seed is the low 32 bits of the current tick count, so handlers
                            ' retrying at different moments draw different delays.
                            rndm = New Random(BitConverter.ToInt32(BitConverter.GetBytes(Dt.Ticks), 0))
                            System.Threading.Thread.Sleep(rndm.Next(100))
                            I -= 1
                            If I = 0 Then Throw ex
                        End Try
                    Loop
                End If
                ' For an existing file, the header is recognised by the five marker bytes at
                ' offset 0; files of five bytes or fewer count as having none.
                If Not bHasHdr And RecalcHash Then
                    If fs.Length > 5 Then
                        aryHdr = New Byte(4) {}
                        fs.Position = 0
                        fs.Read(aryHdr, 0, aryHdr.Length)
                        If (New ASCIIEncoding).GetString(aryHdr) = "KSHF_" Then 'Hash available
                            bHasHdr = True
                        Else
                            bHasHdr = False
                        End If
                    End If
                End If
                ' Existing content is kept and new data goes to its end; only an empty file gets
                ' the 256 zero bytes first, when RecalcHash or WithFileHash asks for a header.
                If fs.Length > 0 Then
                    fs.Position = fs.Length
                Else
                    If bHasHdr Or _WithHash Then
                        aryHdrEmpty = New Byte(HEADERSIZE - 1) {}
                        fs.Write(aryHdrEmpty, 0, aryHdrEmpty.Length)
                        fs.Flush()
                    Else
                        fs.Position = 0
                    End If
                End If

                fs.Write(Data, 0, Data.Length)
                fs.Flush()
                bRet = True

                ' When a marker was found, or a new file was created with RecalcHash, the header
                ' hash is recomputed over the whole data section.
                If bHasHdr Then
                    If _FS Is Nothing Then
                        ' ComputeDataHash opens its own exclusive stream when none is shared, so
                        ' this one must be closed first; closing it again in the Finally has no
                        ' further effect.
                        fs.Close()
                    End If
                    ' True only if ComputeDataHash returned a non-empty hash, which means it was
                    ' computed and written.
                    bRet = ComputeDataHash(True).Length > 0
                End If

            Catch ex
                bRet = False
            Finally
                If _FS Is Nothing Then
                    If Not fs Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                End If
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' ClearFile
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>If file is not  there it will be created</remarks>
        Public Function ClearFile() As Boolean
            ' Empties the file or creates it empty, with no header. It returns False while the
            ' shared stream is open, because it needs its own exclusive handle.
            Dim bRet As Boolean
            Dim bDone As Boolean
            Dim fs As FileStream
            Dim fiFile As FileInfo
            Dim I As Integer
            Dim ex As Exception

            If Not _FS Is Nothing Then
                Return False
            Else
                bRet = True
                fs = Nothing
                bDone = False
                Try
                    fiFile = New FileInfo(Me._FilePathName)
                    If Not fiFile.Exists Then
                        If Not fiFile.Directory.Exists Then
                            fiFile.Directory.Create()
                        End If
                    End If
                    I = 10
                    Do While I > 0
                        Try
                            ' Refresh re-reads existence on each attempt, so the mode follows the
                            ' file's current state: Truncate when it exists, CreateNew otherwise.
                            fiFile.Refresh()
                            If fiFile.Exists Then
                                fs = New FileStream(Me._FilePathName, FileMode.Truncate, FileAccess.ReadWrite, FileShare.None)
                            Else
                                fs = New FileStream(Me._FilePathName, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
                            End If
                            I = 0
                        Catch ex
                            ' Unlike AddData, retries here wait a fixed 50 ms, for up to 10
                            ' attempts.
                            System.Threading.Thread.Sleep(50)
                            I -= 1
                            If I = 0 Then Throw ex
                        End Try
                    Loop

                Catch ex
                    bRet = False
                Finally
                    If Not fs Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                End Try
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Gets the Tlv Information for each single TLV in the file
        ''' </summary>
        ''' <param name="IsOk"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Len (>512): Sha1@[Base64 Hashcode (40Bytes)] + '\0'
        ''' Len (&lt;512): Sha1@[Base64 Hashcode (40Bytes)] + '\0' + NULL Bytes
        '''       Type: KSHF_  (ObleZa HashFile)
        '''  Hash Type:       SHA1
        '''  Hash Code: Base64 (String) 
        '''             Len: 40 Bytes
        ''' </remarks>
        Public Function AnalyseFile(ByRef IsOk As Boolean) As KsGenericCollection(Of KsTlvBinInfoEx)
            ' Walks the file record by record and returns one KsTlvBinInfoEx per TLV. A missing
            ' file gives an empty collection with IsOk True. A rejected Add or an exception gives
            ' an empty collection with IsOk False.
            Dim fs As FileStream = Nothing
            Dim ColRet As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim FileInfo As FileInfo
            Dim aryHash() As Byte
            Dim iStarting As Integer
            Dim Info As KsTlvBinInfoEx
            IsOk = True
            Try
                fs = _FS
                ColRet = New KsGenericCollection(Of KsTlvBinInfoEx)
                FileInfo = New FileInfo(_FilePathName)
                If fs Is Nothing Then
                    If Not FileInfo.Exists Then
                        Return ColRet
                    End If
                    fs = New FileStream(_FilePathName, FileMode.Open)
                End If
                iStarting = 0
                aryHash = New Byte(4) {}
                fs.Position = 0
                fs.Read(aryHash, 0, aryHash.Length)
                ' Records start after the 256-byte header when the marker is present, otherwise at
                ' offset 0.
                If (New ASCIIEncoding).GetString(aryHash) = "KSHF_" Then 'Hash available
                    iStarting = HEADERSIZE
                End If
                fs.Position = iStarting
                ' Each entry is built from the stream at the current offset, which then advances
                ' by its TotLength, and the loop ends once fewer than two bytes remain. With a
                ' header and records of 12 and 30 bytes, offsets 256 and 268 are read and the loop
                ' stops at 298.
                Do While iStarting < fs.Length - 1
                    Info = New KsTlvBinInfoEx(fs, iStarting)
                    If ColRet.Add(Info) Then
                        iStarting += Info.TotLength
                    Else
                        'TOTAL FAILURE
                        IsOk = False
                        Exit Do
                    End If
                Loop
                ' A partial list is never returned: after a rejected Add, the entries collected so
                ' far are discarded.
                If IsOk Then
                    Return ColRet
                Else
                    Return New KsGenericCollection(Of KsTlvBinInfoEx)
                End If
            Catch ex As Exception
                IsOk = False
                Return New KsGenericCollection(Of KsTlvBinInfoEx)

            Finally
                If _FS Is Nothing Then
                    If Not fs Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                End If
            End Try
        End Function
        ''' <summary>
        ''' Reads file Data
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReadDataBinary(ByVal AtOnce As Boolean, ByVal [WithEvents] As Boolean, ByRef IsOk As Boolean) As Byte()
            ' Returns every byte after the header, or the whole file when there is no marker, read
            ' either in one call or in BlockSize chunks that can report progress. IsOk is False
            ' with an empty array when the file is missing or reading fails.
            Dim fs As FileStream = Nothing
            Dim ms As MemoryStream = Nothing
            Dim aryRead() As Byte
            Dim fiFile As FileInfo
            Dim I As Integer
            Dim ex As Exception
            Try

                fs = Me._FS
                aryRead = New Byte() {}
                IsOk = True
                If fs Is Nothing Then
                    fiFile = New FileInfo(_FilePathName)
                    If Not fiFile.Exists Then
                        IsOk = False
                        Return New Byte() {}
                    End If
                    ' Same 10-attempt exclusive open as in ReadTlvData, with a fixed 50 ms pause
                    ' between tries.
                    I = 10
                    Do While I > 0
                        Try
                            fs = New FileStream(_FilePathName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            I = 0
                        Catch ex
                            System.Threading.Thread.Sleep(50)
                            I -= 1
                            If I = 0 Then Throw ex
                        End Try
                    Loop
                End If
                If Not fs Is Nothing Then
                    Dim bHash As Boolean = False
                    Dim aryHash() As Byte
                    aryHash = New Byte(4) {}
                    fs.Position = 0
                    fs.Read(aryHash, 0, aryHash.Length)
                    If (New ASCIIEncoding).GetString(aryHash) = "KSHF_" Then 'Hash available
                        bHash = True
                        fs.Position = HEADERSIZE
                    Else
                        fs.Position = 0
                    End If
                    If AtOnce Then
                        Dim aryReadAll() As Byte = Nothing
                        If bHash Then
                            ' The length passes through CInt, so a file larger than
                            ' Integer.MaxValue bytes throws here and the method returns an empty
                            ' array with IsOk False.
                            aryReadAll = New Byte(CInt(fs.Length) - HEADERSIZE - 1) {}
                        Else
                            aryReadAll = New Byte(CInt(fs.Length) - 1) {}
                        End If
                        fs.Read(aryReadAll, 0, aryReadAll.Length)
                        aryRead = aryReadAll
                    Else
                        'Blockwise
                        Dim aryBlock() As Byte
                        aryBlock = New Byte(Me._BlockSize - 1) {}
                        ms = New MemoryStream
                        Dim iReadNow As Integer = 0
                        Dim iReadSum As Long = 0
                        ' The loop repeats only while iReadNow is reset to 0, which happens after
                        ' a full block; a partial block is written and then ends the loop, as does
                        ' a read of zero bytes. For example, 2500 data bytes with BlockSize 1024
                        ' arrive as 1024, 1024 and 452.
                        Do While iReadNow = 0
                            iReadNow = fs.Read(aryBlock, 0, aryBlock.Length)
                            If iReadNow = 0 Then Exit Do
                            iReadSum += iReadNow
                            If (iReadNow - aryBlock.Length = 0) Then
                                iReadNow = 0
                                ms.Write(aryBlock, 0, aryBlock.Length)
                            Else
                                ms.Write(aryBlock, 0, iReadNow)
                            End If
                            If [WithEvents] Then
                                ' The total passed is the full file length, header included, so
                                ' with a header the reported sum ends HEADERSIZE bytes below it.
                                RaiseEvent ReadProgress(Me, New TmxDataAccProgressEventArgs(iReadSum, fs.Length))
                            End If
                        Loop
                        aryRead = ms.ToArray

                    End If

                End If
            Catch ex
                IsOk = False
                Return New Byte() {}
            Finally
                If _FS Is Nothing Then
                    If Not fs Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                    If Not ms Is Nothing Then
                        ms.Close()
                        ms.Dispose()
                    End If
                End If
            End Try
            Return aryRead
        End Function

        ''' <summary>
        ''' Reads exactly one record, the TotLength bytes starting at Info.Start, as given by an
        ''' entry like those AnalyseFile returns. A missing file, a failed open or a short read
        ''' gives an empty array with IsOk False.
        ''' </summary>
        Public Function ReadTlvData(ByVal Info As KsTlvBinInfoEx, ByRef IsOk As Boolean) As Byte()
            Dim fs As FileStream = Nothing
            Dim aryRet() As Byte, aryRead() As Byte
            Dim fiFile As FileInfo
            Dim I As Integer
            Dim ex As Exception
            Try
                fs = _FS
                IsOk = True
                aryRet = New Byte() {}

                If fs Is Nothing Then
                    fiFile = New FileInfo(_FilePathName)
                    If Not fiFile.Exists Then
                        IsOk = False
                        Return New Byte() {}
                    End If
                    I = 10
                    Do While I > 0
                        Try
                            fs = New FileStream(_FilePathName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            I = 0
                        Catch ex
                            System.Threading.Thread.Sleep(50)
                            I -= 1
                            If I = 0 Then Throw ex
                        End Try
                    Loop
                End If
                aryRead = New Byte(Info.TotLength - 1) {}
                fs.Position = Info.Start
                ' A short read means the entry reaches past the end of the file; throwing sends it
                ' to the Catch.
                If fs.Read(aryRead, 0, aryRead.Length) < aryRead.Length Then Throw New EndOfStreamException()
                aryRet = aryRead

            Catch ex
                IsOk = False
                Return New Byte() {}
            Finally
                If _FS Is Nothing Then
                    If Not fs Is Nothing Then
                        fs.Close()
                        fs.Dispose()
                    End If
                End If
            End Try
            Return aryRet
        End Function

        ''' <summary>
        ''' Opens MultiAccess to TlvFile
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>simple file open </remarks>
        Public Function StartMultiAccess() As Boolean
            ' Opens the file once with exclusive access and keeps the stream in _FS, creating
            ' directory and file if needed, so that later calls share that handle. If a shared
            ' stream is already open, it returns True at once.
            Dim bRet As Boolean
            Dim fiFile As FileInfo
            Dim I As Integer
            Dim ex As Exception
            Dim rndm As Random
            Dim Dt As Date
            If Not _FS Is Nothing Then
                Return True
            Else
                Try
                    bRet = True
                    fiFile = New FileInfo(Me._FilePathName)
                    If Not fiFile.Exists Then
                        If Not fiFile.Directory.Exists Then
                            fiFile.Directory.Create()
                        End If
                    End If
                    I = 10
                    Do While I > 0
                        Try
                            ' Open or CreateNew is chosen from the existence checked before the
                            ' loop.
                            If fiFile.Exists Then
                                Me._FS = New FileStream(Me._FilePathName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                            Else
                                Me._FS = New FileStream(Me._FilePathName, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
                            End If
                            I = 0
                        Catch ex
                            Dt = Date.Now
                            rndm = New Random(BitConverter.ToInt32(BitConverter.GetBytes(Dt.Ticks), 0))
                            System.Threading.Thread.Sleep(rndm.Next(100))
                            I -= 1
                            If I = 0 Then Throw ex
                        End Try
                    Loop
                Catch ex
                    ' On failure no half-opened stream is kept, so _FS stays Nothing and the
                    ' per-call mode remains in effect.
                    bRet = False
                    If Not Me._FS Is Nothing Then
                        Try
                            Me._FS.Close()
                            Me._FS.Dispose()
                        Finally
                            Me._FS = Nothing
                        End Try
                    End If
                End Try
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Stops MultiAccess to TlvFile
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>simple file close </remarks>
        Public Function StopMultiAccess() As Boolean
            ' Flushes and closes the shared stream. A flush failure returns False, but the stream
            ' is still closed and _FS cleared. With no shared stream it simply returns True.
            Dim bRet As Boolean
            If (Me._FS Is Nothing) Then
                Return True
            Else
                bRet = True
                Try
                    Me._FS.Flush()
                Catch ex As Exception
                    bRet = False
                Finally
                    'disposing
                    Try
                        Me._FS.Close()
                        Me._FS.Dispose()
                    Finally
                        Me._FS = Nothing
                    End Try
                End Try
                Return bRet
            End If
        End Function
#End Region

    End Class
End Namespace
