' Packs a byte payload, descriptive header strings, a hash of the payload, optional encryption
' state and a list of process items into one container that can be written to and read from files
' in a binary or a line-based text form. Callers fill the payload, a MemoryStream, with AddData or
' WriteData. MakeHash, GetBytes and ToSerialString recompute the payload hash through a
' replaceable hash delegate before writing. FromBytes and FromSerialString recompute it after
' reading and fail when it differs from the stored one. Cryption swaps the payload for its
' encrypted or decrypted form through a replaceable crypt delegate and keeps a private state that
' blocks further writes while the payload is encrypted. Files start with an 8-character type tag
' plus CRLF, which ReadFromFile, IsTransportContainer and the shared FileAddProcessItem helpers
' inspect to pick the format.
Option Explicit On
Option Strict On
Option Infer On
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.Data
Imports ObleZa.Common20.FileHandling
Imports ObleZa.Common20.Security
Imports ObleZa.Common20.Transport
Namespace Transport
    Public Class KsDataTrnspContainer : Implements IKsBinSerial, IKsSerialString

        ''' <summary>
        ''' DateTime format with escaped underscores: year, month and day, then hour, minute and
        ''' second, then milliseconds, with a literal underscore between the three groups; together
        ''' with cFileExt it is public for callers naming container files.
        ''' </summary>
        Public Const cFmtFileName As String = "yyyyMMdd\_HHmmss\_fff"
        Public Const cFileExt As String = ".KDTC"

#Region " Private "

        ''' <summary>
        ''' Type tags written at the start of a container file, each exactly 8 characters, so with
        ''' the following CRLF the header is 10 bytes; ReadFromFile and IsTransportContainer compare
        ''' the first 8 decoded bytes, and FileAddProcessItem finds the binary length field at tag
        ''' length plus 2.
        ''' </summary>
        Private Const cTypBIN As String = "KsDTCbin"
        Private Const cTypFLT As String = "KsDTCflt"
        Private Const cTypJSN As String = "KsDTCjsn"

        ''' <summary>
        ''' Date pattern with seven fractional-second digits and no separators.
        ''' </summary>
        Private Const cFmtDate As String = "yyyyMMddHHmmssfffffff"
        Private Const cFmtVers As String = "1.0.0"

        ''' <summary>
        ''' Values of _CryptHdl: 0 means the payload has not been through Cryption since the last
        ''' Reset, 1 that Cryption encrypted it, 2 that Cryption decrypted it; only the encrypted
        ''' state blocks AddData and WriteData.
        ''' </summary>
        Private Const cIsEncrypted As Integer = 1
        Private Const cIsDecrypted As Integer = 2

        Private Const cIsNotCrypt As Integer = 0

        ''' <summary>
        ''' Record marker written right after the length prefix of the binary form; FromBytes
        ''' rejects any record whose marker differs.
        ''' </summary>
        Private Const cBinSerType As Integer = &H8000500

        ''' <summary>
        ''' Field names for the flat text form, each written as a "Name:value" line and matched
        ''' case-insensitively when read.
        ''' </summary>
        Private Const cNmeVersion As String = "Version"
        Private Const cNmeTranspID As String = "TranspID"
        Private Const cNmeHashType As String = "HashType"
        Private Const cNmeHashCode As String = "HashCode"
        Private Const cNmeCrypType As String = "CrypType"
        Private Const cNmeCrypHash As String = "CrypHash"
        Private Const cNmeContType As String = "ContType"
        Private Const cNmeData As String = "Data"
        Private Const cNmeProcItem As String = "ProcItem"

        Private _Level As Integer
        Private _Intent As Integer


        ''' <summary>
        ''' Starts at cFmtVers; FromBytes overwrites the field directly from the stream, bypassing
        ''' the trimming done by the Version setter.
        ''' </summary>
        Private _Version As String = KsDataTrnspContainer.cFmtVers
        Private _TranspID As String = String.Empty
        Private _HashType As String = String.Empty
        Private _HashCode As String = String.Empty
        Private _CrypType As String = String.Empty
        Private _CrypHash As String = String.Empty
        Private _ContType As String = String.Empty

        ''' <summary>
        ''' Payload buffer; writes land at its current position, while hashing, GetDataArray and
        ''' both serial forms use its whole content from offset 0.
        ''' </summary>
        Private _Data As New MemoryStream

        Private _PrcItms As New List(Of KsTrnspHandlingItem)

        ''' <summary>
        ''' Encoding used for the file type headers and for the flat text body.
        ''' </summary>
        Private _Enc As New Text.UTF8Encoding
        Private _CI As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>
        ''' Writes, reads and sizes the UTF-8 string fields of the binary form; GetBytes, FromBytes
        ''' and GetPayLoadLen all go through it, so the computed record length matches what is
        ''' written.
        ''' </summary>
        Private _THlp As New KsBinConvertHelper

        ''' <summary>
        ''' Replaceable strategies for cryption and hashing; both start at the built-in routines
        ''' below and are swapped through CryptionDeletate and HashDelegate.
        ''' </summary>
        Private _dlgtCrypt As New KsDataTrnspContCryptHandleDelegate(AddressOf pvtKsStdCrpt)
        Private _dlgtHash As New KsDataTrnspContHashHandleDelegate(AddressOf pvtKsHashMe)
        ''' <summary>
        ''' Cryption state, one of cIsNotCrypt, cIsEncrypted or cIsDecrypted; Reset puts it back to
        ''' cIsNotCrypt, so a freshly loaded container accepts both encryption and decryption.
        ''' </summary>
        Private _CryptHdl As Integer = cIsNotCrypt

        Private _FleHlp As New FileHelp

        ''' <summary>
        ''' Set by WriteToFile before it opens the file and by ReadFromFile once the file is known
        ''' to exist, so it still names the file when the later open, write or parse fails.
        ''' </summary>
        Private _LastHdlFile As FileInfo = Nothing

#End Region

        Public Property Version() As String
            Get
                Return _Version
            End Get
            Set(ByVal value As String)
                ' Concatenating with an empty string turns Nothing into an empty string before
                ' trimming; the other string setters use the same idiom.
                _Version = (String.Empty & value).Trim
            End Set
        End Property

        Public Property TransportID() As String
            Get
                Return _TranspID
            End Get
            Set(ByVal value As String)
                _TranspID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property HashType() As String
            Get
                Return _HashType
            End Get
            Set(ByVal value As String)
                ' Upper-cased so the built-in hash routine's Select Case and the hash-type
                ' comparisons after reading match regardless of the case supplied.
                _HashType = (String.Empty & value).Trim.ToUpper
            End Set
        End Property

        Public Property HashCode() As String
            Get
                Return _HashCode
            End Get
            Set(ByVal value As String)
                ' Kept verbatim, not trimmed; it is compared with Equals against a recomputed
                ' Base64 hash.
                _HashCode = String.Empty & value
            End Set
        End Property

        Public Property CryptionType() As String
            Get
                Return _CrypType
            End Get
            Set(ByVal value As String)
                ' Upper-cased like HashType; Cryption passes this property by reference to the
                ' crypt delegate, so a delegate that assigns the type has its value stored here.
                _CrypType = (String.Empty & value).Trim.ToUpper
            End Set
        End Property

        Public Property CryptionHash() As String
            Get
                Return _CrypHash
            End Get
            Set(ByVal value As String)
                ' Holds the plaintext hash while the payload is encrypted; Cryption sets it on
                ' encrypt and clears it on decrypt, and IsCrypted tests it.
                _CrypHash = String.Empty & value
            End Set
        End Property

        Public Property ContentType() As String
            Get
                Return _ContType
            End Get
            Set(ByVal value As String)
                _ContType = (String.Empty & value).Trim
            End Set
        End Property

        Public ReadOnly Property LastHandledFile() As FileInfo
            Get
                Return _LastHdlFile
            End Get
        End Property

        ''' <summary>
        ''' Derived from CryptionHash, not from _CryptHdl, so it also reports an encrypted payload
        ''' loaded by FromBytes or FromSerialString, where _CryptHdl is back at cIsNotCrypt.
        ''' </summary>
        Public ReadOnly Property IsCrypted() As Boolean
            Get
                Return Not String.IsNullOrEmpty(_CrypHash)
            End Get
        End Property
        ''' <summary>
        ''' Nothing restores the built-in pvtKsStdCrpt, so the delegate field is never left empty.
        ''' </summary>
        Public WriteOnly Property CryptionDeletate() As KsDataTrnspContCryptHandleDelegate
            Set(ByVal value As KsDataTrnspContCryptHandleDelegate)
                If value Is Nothing Then
                    _dlgtCrypt = New KsDataTrnspContCryptHandleDelegate(AddressOf pvtKsStdCrpt)
                Else
                    _dlgtCrypt = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nothing restores the built-in pvtKsHashMe, as with CryptionDeletate.
        ''' </summary>
        Public WriteOnly Property HashDelegate() As KsDataTrnspContHashHandleDelegate
            Set(ByVal value As KsDataTrnspContHashHandleDelegate)
                If value Is Nothing Then
                    _dlgtHash = New KsDataTrnspContHashHandleDelegate(AddressOf pvtKsHashMe)
                Else
                    _dlgtHash = value
                End If
            End Set
        End Property

        Public Property DataPosition() As Long
            Get
                Return _Data.Position
            End Get
            Set(ByVal Value As Long)
                ' Negative positions are clamped to 0; positions past the end are passed to the
                ' MemoryStream, where a later write extends the stream up to that point.
                If Value < 0 Then
                    Value = 0
                End If
                _Data.Position = Value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the payload stream with an empty one; disposal errors are swallowed so the new
        ''' stream is always installed, and header fields, process items and the cryption state stay
        ''' untouched.
        ''' </summary>
        Public Sub ClearData()
            Try
                _Data.Dispose()
            Catch ex As Exception
            Finally
                _Data = New MemoryStream
            End Try
        End Sub

        ''' <summary>
        ''' Empties the payload, hash, cryption and content fields, the process items and the
        ''' cryption state, but keeps Version, TransportID and HashType, so a later MakeHash uses
        ''' the same algorithm.
        ''' </summary>
        Public Sub Reset()
            Try
                _Data.Dispose()
            Catch ex As Exception
            Finally
                _Data = New MemoryStream
                _HashCode = String.Empty
                _CrypType = String.Empty
                _CrypHash = String.Empty
                _ContType = String.Empty
                _PrcItms.Clear()
                _CryptHdl = cIsNotCrypt
            End Try
        End Sub

        ''' <summary>
        ''' Returns False without writing while the payload is encrypted or the buffer is Nothing;
        ''' with Reset the old payload is dropped first, otherwise bytes go to the current position,
        ''' which only appends when DataPosition is at the end.
        ''' </summary>
        Public Function AddData(ByVal Buffer() As Byte, ByVal Reset As Boolean) As Boolean
            Try
                AddData = True

                If _CryptHdl = cIsEncrypted Then Return False

                If Buffer Is Nothing Then Return False

                If Reset Then ClearData()
                _Data.Write(Buffer, 0, Buffer.Length)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same encrypted-state guard as AddData but with no reset and no Nothing check; argument
        ''' errors from the stream are caught and reported as False.
        ''' </summary>
        Public Function WriteData(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
            Try
                WriteData = True

                If _CryptHdl = cIsEncrypted Then Return False

                _Data.Write(Buffer, Offset, Count)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads from the current position and advances it; returns the byte count, 0 at the end of
        ''' the payload, or -1 when the stream throws, for example when offset and count do not fit
        ''' Buffer.
        ''' </summary>
        Public Function ReadData(ByRef Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
            Try
                ReadData = _Data.Read(Buffer, Offset, Count)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Copies the whole payload regardless of DataPosition; an empty array stands for failure.
        ''' </summary>
        Public Function GetDataArray() As Byte()
            Try
                GetDataArray = _Data.ToArray
            Catch ex As Exception
                GetDataArray = New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Swaps the payload for its encrypted (Encrypt True) or decrypted form. Encryption is
        ''' allowed from the not-crypted or decrypted state and decryption from the not-crypted or
        ''' encrypted state, so repeating the same direction returns False. When the delegate fails,
        ''' the function ends with its default result False and the payload is unchanged. On success
        ''' the payload hash is recomputed with MakeHash, whose result is returned.
        ''' </summary>
        Public Function Cryption(ByVal Key As String, ByVal Encrypt As Boolean) As Boolean
            Dim PayLoad As Byte()
            Dim Cyphr As Byte()
            Try
                If Encrypt And (_CryptHdl = cIsNotCrypt Or _CryptHdl = cIsDecrypted) Then
                    PayLoad = Nothing
                    ' The default delegate writes the hash of the plaintext into a local copy,
                    ' which is stored in CryptionHash only once the ciphertext is in place. That
                    ' stored hash is what a later decrypt is checked against, and it makes
                    ' IsCrypted true.
                    Dim strCrHsh As String = CryptionHash
                    ' The delegate gets a copy of the payload; AddData with Reset installs the
                    ' ciphertext while _CryptHdl still allows writes, and only afterwards is the
                    ' state switched to encrypted.
                    If _dlgtCrypt(Key, _Data.ToArray, PayLoad, strCrHsh, CryptionType, True) Then
                        If AddData(PayLoad, True) Then
                            CryptionHash = strCrHsh
                            _CryptHdl = cIsEncrypted
                            Return MakeHash()
                        Else
                            Return False
                        End If
                    Else
                        Exit Try
                    End If
                ElseIf Not Encrypt And (_CryptHdl = cIsNotCrypt Or _CryptHdl = cIsEncrypted) Then
                    Cyphr = Nothing
                    ' CryptionHash is passed in as the plaintext hash the decrypted bytes must
                    ' match.
                    If _dlgtCrypt(Key, _Data.ToArray, Cyphr, CryptionHash, CryptionType, False) Then
                        Dim intPrvHdl As Integer = _CryptHdl
                        ' The state must leave cIsEncrypted before AddData, which refuses writes
                        ' in that state; the previous state is restored if the write fails.
                        _CryptHdl = cIsDecrypted
                        If AddData(Cyphr, True) Then
                            'Ok
                            ' Clearing CryptionHash makes IsCrypted false again.
                            CryptionHash = String.Empty
                            Return MakeHash()
                        Else
                            _CryptHdl = intPrvHdl
                            Return False
                        End If
                    Else
                        Exit Try
                    End If
                Else
                    Return False
                End If

            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Recomputes HashCode over the whole payload with the current hash delegate. HashCode and
        ''' HashType are passed by reference, so VB writes the delegate's results back through the
        ''' property setters; for example, an empty HashType comes back as SHA1. Finally restores
        ''' the payload position whatever the delegate does with it.
        ''' </summary>
        Public Function MakeHash() As Boolean
            Dim lngCurPos As Long = -1
            Try
                Try
                    MakeHash = True
                    lngCurPos = _Data.Position

                    Return _dlgtHash(Me._Data, Me.HashCode, Me.HashType)
                Catch ex As Exception
                    Return False
                End Try
            Finally
                If lngCurPos > -1 Then
                    _Data.Position = lngCurPos
                End If
            End Try
        End Function

        ''' <summary>
        ''' Built-in hash that picks the algorithm from the container's own HashType, not from the
        ''' HashType argument. It rewinds the stream to 0, hashes to the end and returns the digest
        ''' as Base64 together with the normalized algorithm name. An empty HashType or SHA both
        ''' select SHA1, and any other unlisted name returns False, which makes MakeHash, GetBytes
        ''' and ToSerialString fail. The caller's position is restored in each branch and again in
        ''' Finally.
        ''' </summary>
        Private Function pvtKsHashMe(ByVal Inp As Stream, ByRef Hash As String, ByRef HashType As String) As Boolean
            Dim lngCurPos As Long = -1
            Try
                Try
                    pvtKsHashMe = True
                    lngCurPos = Inp.Position
                    Select Case Me.HashType
                        Case "SHA1", "SHA", ""
                            Inp.Position = 0
                            With New SHA1Managed
                                Hash = Convert.ToBase64String(.ComputeHash(Inp))
                            End With
                            Inp.Position = lngCurPos
                            HashType = "SHA1"
                        Case "SHA256"
                            Inp.Position = 0
                            With New SHA256Managed
                                Hash = Convert.ToBase64String(.ComputeHash(Inp))
                            End With
                            Inp.Position = lngCurPos
                            HashType = "SHA256"
                        Case "SHA384"
                            Inp.Position = 0
                            With New SHA384Managed
                                Hash = Convert.ToBase64String(.ComputeHash(Inp))
                            End With
                            Inp.Position = lngCurPos
                            HashType = "SHA384"
                        Case "SHA512"
                            Inp.Position = 0
                            With New SHA512Managed
                                Hash = Convert.ToBase64String(.ComputeHash(Inp))
                            End With
                            Inp.Position = lngCurPos
                            HashType = "SHA512"
                        Case Else
                            Return False
                    End Select
                Catch ex As Exception
                    Return False
                End Try
            Finally
                If lngCurPos > -1 Then
                    Inp.Position = lngCurPos
                End If
            End Try
        End Function

        ''' <summary>
        ''' Built-in cryption using KsCryption with a key derived from the Key string. Encrypting
        ''' hashes the plaintext into Hash, encrypts it, decrypts the result again and succeeds only
        ''' if the round trip hashes to the same value and type. Decrypting succeeds only if the
        ''' output hashes to the Hash passed in, so a wrong key or altered ciphertext yields False.
        ''' Out is assigned before the checks, but Cryption only uses it on True, and any exception
        ''' returns False.
        ''' </summary>
        Private Function pvtKsStdCrpt(ByVal Key As String, ByVal Inp() As Byte, ByRef Out() As Byte, ByRef Hash As String, ByRef CryptType As String, ByVal Encrypt As Boolean) As Boolean
            Try
                Dim objCrypt As New KsCryption
                Dim KeyParam() As Byte = KsCryption.KsMakeKeyS(Key)
                If Encrypt Then
                    'verschlüsseln
                    If _dlgtHash(New MemoryStream(Inp), Hash, Me.HashType) Then
                        Out = objCrypt.Encrypt(Inp, KeyParam)
                        'Testen
                        Dim scrtyHashCode As String = String.Empty
                        Dim scrtyHashType As String = String.Empty
                        Dim RoundTrip As Byte() = objCrypt.Decrypt(New MemoryStream(Out), KeyParam)
                        If _dlgtHash(New MemoryStream(RoundTrip), scrtyHashCode, scrtyHashType) Then
                            If scrtyHashCode.Equals(Hash) And scrtyHashType.ToUpper.Equals(Me.HashType) Then
                                Return True
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    'nicht verschlüsseln (decrypt)
                    Out = objCrypt.Decrypt(Inp, KeyParam)
                    'Testen
                    Dim scrtyHashCode As String = String.Empty
                    Dim scrtyHashType As String = String.Empty
                    If _dlgtHash(New MemoryStream(Out), scrtyHashCode, scrtyHashType) Then
                        If scrtyHashCode.Equals(Hash) And scrtyHashType.ToUpper.Equals(Me.HashType) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public ReadOnly Property ProcessItemCount() As Integer
            Get
                Return _PrcItms.Count
            End Get
        End Property

        ''' <summary>
        ''' Out-of-range indexes return Nothing instead of throwing.
        ''' </summary>
        Default Public ReadOnly Property ProcessItem(ByVal Index As Integer) As KsTrnspHandlingItem
            Get
                Try
                    Return _PrcItms.Item(Index)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Sub ClearPrcItems()
            Try
                _PrcItms.Clear()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Rejects Nothing; items keep insertion order, which is also their order in both serial
        ''' forms.
        ''' </summary>
        Public Function AddProcessItem(ByVal Item As KsTrnspHandlingItem) As Boolean
            Try
                AddProcessItem = True
                If Item Is Nothing Then Return False

                _PrcItms.Add(Item)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' These overloads only build a KsTrnspHandlingItem from their arguments and pass it to the
        ''' item overload above, so they share its Nothing check and result.
        ''' </summary>
        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal Process As String) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, Process))
        End Function

        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, [End], Process))
        End Function

        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, [End], Process, Descrpt))
        End Function

        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal Result As String) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, Result))
        End Function

        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal RetCode As Integer) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, RetCode))
        End Function

        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal Result As String, ByVal RetCode As Integer) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, Result, RetCode))
        End Function

        Public Function AddProcessItem(ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal Machine As String, ByVal Program As String, ByVal Result As String, ByVal RetCode As Integer) As Boolean
            Return AddProcessItem(New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, Machine, Program, Result, RetCode))
        End Function

        ''' <summary>
        ''' Writes a 10-byte type header followed by the binary record or the UTF-8 flat text.
        ''' TextJSON and any unlisted format return False without touching the file, as does a body
        ''' shorter than 10 bytes, which covers the empty results GetBytes and ToSerialString return
        ''' on failure. An existing file is overwritten, by truncation, only when Override is True.
        ''' Otherwise a missing directory is created and the file is opened with CreateNew, so a
        ''' file that appeared in between makes the open fail.
        ''' </summary>
        Public Function WriteToFile(ByVal FI As FileInfo, ByVal Override As Boolean, ByVal Format As KsDtaTrnspContFormat) As Boolean
            Dim fsFle As FileStream = Nothing
            Try
                WriteToFile = True

                Dim TransportBuff() As Byte = Nothing
                Dim TypeHeader() As Byte = Nothing
                Select Case Format
                    Case KsDtaTrnspContFormat.KsBinary
                        TypeHeader = _Enc.GetBytes(cTypBIN & vbCrLf)
                        TransportBuff = Me.GetBytes
                    Case KsDtaTrnspContFormat.TextFlat
                        TypeHeader = _Enc.GetBytes(cTypFLT & vbCrLf)
                        TransportBuff = _Enc.GetBytes(Me.ToSerialString)
                    Case KsDtaTrnspContFormat.TextJSON
                        Return False
                End Select

                If TransportBuff Is Nothing Then Return False
                If TransportBuff.Length < 10 Then Return False

                FI.Refresh()
                _LastHdlFile = FI
                If FI.Exists Then
                    'nach Override fragen
                    If Override Then
                        fsFle = FI.Open(FileMode.Truncate, FileAccess.ReadWrite, FileShare.None)
                    Else
                        Return False
                    End If
                Else
                    If Not FI.Directory.Exists Then FI.Directory.Create()
                    fsFle = FI.Open(FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
                End If

                fsFle.Write(TypeHeader, 0, TypeHeader.Length)
                fsFle.Write(TransportBuff, 0, TransportBuff.Length)

                fsFle.Flush()
                fsFle.Close()

            Catch ex As Exception
                Return False
            Finally
                _FleHlp.CloseFile(fsFle)
            End Try
        End Function

        ''' <summary>
        ''' Reads the 10-byte header, picks the parser from its first 8 characters and feeds it the
        ''' rest of the file. The file is opened read-write with no sharing, so this fails while
        ''' another handle has it open. The result is that of FromBytes or FromSerialString, and an
        ''' unknown tag or an exception returns False. Both parsers Reset the container before
        ''' filling it, so a failed parse can leave it partly loaded.
        ''' </summary>
        Public Function ReadFromFile(ByVal FI As FileInfo) As Boolean
            Dim fsFle As FileStream = Nothing
            Try
                Dim Buff(1024 * 10 - 1) As Byte
                Dim intRD As Integer
                Dim TypeHeader() As Byte = New Byte(9) {}
                Dim ms As MemoryStream = Nothing

                FI.Refresh()
                If Not FI.Exists Then Return False
                _LastHdlFile = FI

                fsFle = FI.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                fsFle.Read(TypeHeader, 0, TypeHeader.Length)
                Select Case _Enc.GetString(TypeHeader, 0, 8)
                    Case cTypFLT, cTypBIN
                        intRD = 0
                        ms = New MemoryStream
                        ' Copies the body in 10 KB chunks and stops after the first read that does
                        ' not fill the buffer; for example, a 25,000-byte body is read as 10,240 +
                        ' 10,240 + 4,520 bytes, and a body of exactly 20,480 bytes takes a third
                        ' read that returns 0 and writes nothing.
                        Do
                            intRD = fsFle.Read(Buff, 0, Buff.Length)
                            ms.Write(Buff, 0, intRD)
                        Loop While intRD >= Buff.Length

                        If _Enc.GetString(TypeHeader, 0, 8) = cTypBIN Then
                            ' The copy is rewound so FromBytes starts at the length prefix.
                            ms.Position = 0
                            Return Me.FromBytes(CType(ms, Stream))
                        Else
                            ' The text body is passed as plain text, not Base64, matching what
                            ' WriteToFile stores.
                            Return Me.FromSerialString(_Enc.GetString(ms.ToArray))
                        End If
                    Case Else
                        fsFle.Close()
                        Return False
                End Select
            Catch ex As Exception
                Return False
            Finally
                _FleHlp.CloseFile(fsFle)
            End Try
        End Function

#Region " static Helper "

        ''' <summary>
        ''' Appends one process item to an existing container file in place, without loading the
        ''' payload. Only the 8-character tag is read to choose between the binary and text forms,
        ''' and other tags, a missing file or a Nothing item return False. Finally flushes, closes
        ''' and disposes the stream, each step guarded separately so one failure does not skip the
        ''' others.
        ''' </summary>
        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Item As KsTrnspHandlingItem) As Boolean
            Dim fsFle As FileStream = Nothing
            Try
                FileAddProcessItem = True
                If Item Is Nothing Then Return False

                FI.Refresh()
                If Not FI.Exists Then Return False

                fsFle = FI.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)

                Dim Encdr As New Text.UTF8Encoding
                Dim TypeHeader() As Byte = New Byte(7) {}
                fsFle.Read(TypeHeader, 0, TypeHeader.Length)
                Dim strTypHdr As String = Encdr.GetString(TypeHeader)
                Dim Buffer() As Byte = Nothing
                Select Case strTypHdr
                    Case cTypBIN
                        Buffer = Item.GetBytes
                        ' Item serializations shorter than 8 bytes are refused before anything is
                        ' written.
                        If Buffer.Length < 8 Then Return False
                        ' The item is appended at the end of the file, then the record length just
                        ' after the 10-byte header is raised by the item size so FromBytes reads
                        ' the new item as part of the record; for example, a stored length of 500
                        ' and a 60-byte item become 560.
                        fsFle.Position = fsFle.Length
                        fsFle.Write(Buffer, 0, Buffer.Length)
                        fsFle.Position = cTypBIN.Length + 2
                        Dim brdr As New BinaryReader(fsFle)
                        Dim lngTotlen As Integer = brdr.ReadInt32
                        fsFle.Position = cTypBIN.Length + 2
                        Dim bwrt As New BinaryWriter(fsFle)
                        bwrt.Write(lngTotlen + Buffer.Length)
                    Case cTypFLT
                        'LineProc
                        Dim strLine As String = Item.ToSerialString(True, Nothing)
                        If String.IsNullOrEmpty(strLine) Then Return False

                        strLine = "ProcItem:" & strLine & vbCrLf
                        Buffer = Encdr.GetBytes(strLine)
                        fsFle.Position = fsFle.Length
                        fsFle.Write(Buffer, 0, Buffer.Length)

                    Case Else
                        Return False
                End Select
            Catch ex As Exception
                Return False
            Finally
                If fsFle IsNot Nothing Then
                    Try
                        fsFle.Flush()
                    Catch ex As Exception
                    End Try

                    Try
                        fsFle.Close()
                    Catch ex As Exception
                    End Try

                    Try
                        fsFle.Dispose()
                    Catch ex As Exception
                    End Try
                End If
            End Try
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal Process As String) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, Process))
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, [End], Process))
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, [End], Process, Descrpt))
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal Result As String) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, Result))
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal RetCode As Integer) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, RetCode))
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal Result As String, ByVal RetCode As Integer) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, Result, RetCode))
        End Function

        Public Shared Function FileAddProcessItem(ByVal FI As FileInfo, ByVal Begin As DateTime, ByVal [End] As DateTime, ByVal Process As String, ByVal Descrpt As String, ByVal Machine As String, ByVal Program As String, ByVal Result As String, ByVal RetCode As Integer) As Boolean
            Return FileAddProcessItem(FI, New KsTrnspHandlingItem(Begin, [End], Process, Descrpt, Machine, Program, Result, RetCode))
        End Function

        ''' <summary>
        ''' Passing Nothing for the ByRef argument discards the detected format.
        ''' </summary>
        Public Shared Function IsTransportContainer(ByVal FI As FileInfo) As Boolean
            Return IsTransportContainer(FI, Nothing)
        End Function

        ''' <summary>
        ''' Checks only the first 10 bytes, which must decode to the binary or text tag followed by
        ''' CRLF. The file is opened read-only with read sharing, so the check also works on files
        ''' other readers have open. ContainerType is set to Unknown first and changed only on a
        ''' match.
        ''' </summary>
        Public Shared Function IsTransportContainer(ByVal FI As FileInfo, ByRef ContainerType As KsDtaTrnspContFormat) As Boolean
            Dim fshandl As FileStream = Nothing
            Try
                ContainerType = KsDtaTrnspContFormat.Unknown
                If FI Is Nothing Then Return False
                FI.Refresh()
                If Not FI.Exists Then Return False
                fshandl = FI.Open(FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim Header(9) As Byte
                fshandl.Read(Header, 0, Header.Length)
                fshandl.Close()
                Dim strHead As String = New Text.UTF8Encoding().GetString(Header)
                If Not strHead.EndsWith(vbCrLf) Then Return False
                Select Case strHead.Substring(0, 8)
                    Case cTypFLT
                        ContainerType = KsDtaTrnspContFormat.TextFlat
                        Return True
                    Case cTypBIN
                        ContainerType = KsDtaTrnspContFormat.KsBinary
                        Return True
                    Case Else
                        Return False
                End Select
            Catch ex As Exception
                ContainerType = KsDtaTrnspContFormat.Unknown
                Return False
            Finally
                If fshandl IsNot Nothing Then
                    Try
                        fshandl.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        fshandl.Dispose()
                    Catch ex As Exception
                    End Try
                End If
            End Try
        End Function

#End Region

#Region " IKsBinSerial "

        ''' <summary>
        ''' Reads the Int32 length at Offset and adds 4 for the prefix itself, so a stored 100
        ''' frames 104 bytes; that slice is wrapped in a MemoryStream and parsed by the stream
        ''' overload, and a slice running past the end of Buffer throws and returns False.
        ''' </summary>
        Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
            Try
                FromBytes = False
                Dim intLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
                Dim ms As New MemoryStream(Buffer, Offset, intLen)
                ms.Position = 0
                Return Me.FromBytes(CType(ms, Stream))
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Parses one binary record from the stream's current position. The leading Int32 counts
        ''' every byte after itself, so the record ends at the position after the prefix plus that
        ''' length. After the marker check the container is Reset and the seven header strings and
        ''' the payload are read. The payload is then rehashed with the stored HashType and compared
        ''' to the stored HashCode, and on a mismatch the stream is moved to the record end and
        ''' False returned. Process items are read until the record end, and success requires
        ''' landing exactly on it.
        ''' </summary>
        Public Function FromBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
            Try
                FromBytes = False
                Dim lngTotLen As Integer
                Dim intVersTyp As Integer
                Dim brdr As New BinaryReader(Stream)
                lngTotLen = brdr.ReadInt32
                Dim lngOrgPosInStream As Long = Stream.Position

                intVersTyp = brdr.ReadInt32
                Select Case intVersTyp
                    Case cBinSerType
                        Me.Reset()
                        With brdr
                            _Version = _THlp.ReadStringUTF8(.BaseStream)
                            Me.TransportID = _THlp.ReadStringUTF8(.BaseStream)
                            Me.HashType = _THlp.ReadStringUTF8(.BaseStream)
                            Me.HashCode = _THlp.ReadStringUTF8(.BaseStream)
                            Me.CryptionType = _THlp.ReadStringUTF8(.BaseStream)
                            Me.CryptionHash = _THlp.ReadStringUTF8(.BaseStream)
                            Me.ContentType = _THlp.ReadStringUTF8(.BaseStream)

                            Dim lngDtaLen As Integer = .ReadInt32
                            If lngDtaLen > 0 Then
                                ' A zero or negative length leaves the payload empty; a stored
                                ' CryptionHash does not block AddData because Reset has set the
                                ' state to cIsNotCrypt.
                                Me.AddData(.ReadBytes(lngDtaLen), True)
                            End If

                            Dim strHshCde As String = String.Empty
                            Dim strHshTyp As String = String.Empty
                            If _dlgtHash(_Data, strHshCde, strHshTyp) Then
                                If strHshCde.Equals(Me.HashCode) And strHshTyp.Equals(Me.HashType) Then
                                    'OKdies
                                Else
                                    ' Moving to the record end leaves the stream positioned after
                                    ' this record even though parsing stopped early.
                                    .BaseStream.Position = lngOrgPosInStream + lngTotLen
                                    Return False
                                End If
                            Else
                                .BaseStream.Position = lngOrgPosInStream + lngTotLen
                                Return False
                            End If

                            While .BaseStream.Position < lngOrgPosInStream + lngTotLen
                                Dim prcItm As New KsTrnspHandlingItem
                                If prcItm.FromBytes(.BaseStream) Then
                                    _PrcItms.Add(prcItm)
                                Else
                                    Return False
                                End If
                            End While

                            FromBytes = Stream.Position = lngOrgPosInStream + lngTotLen

                        End With
                    Case Else
                        Return False
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Serializes into a private MemoryStream; an empty array stands for failure, which
        ''' WriteToFile rejects through its minimum-length check.
        ''' </summary>
        Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
            Try
                Dim ms As New IO.MemoryStream
                If Me.GetBytes(CType(ms, Stream)) Then
                    GetBytes = ms.ToArray
                Else
                    GetBytes = New Byte() {}
                End If
                ms.Dispose()
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Writes one binary record at the stream's position: total length, marker, the seven UTF-8
        ''' header strings through _THlp, payload length and bytes, then each process item. MakeHash
        ''' runs first so the stored HashCode matches the payload a reader will rehash, and an
        ''' unknown HashType stops serialization before anything is written. The BinaryWriter is
        ''' only flushed, not disposed, so the caller's stream stays open.
        ''' </summary>
        Public Function GetBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
            Try
                GetBytes = True
                If Not Me.MakeHash() Then Return False
                With New BinaryWriter(Stream)
                    Dim lngTotLen As Integer
                    Dim binCvrt As New KsBinConvertHelper
                    ' The length is computed before writing, so GetPayLoadLen must change together
                    ' with the fields written below.
                    lngTotLen = Me.GetTotalLen
                    .Write(lngTotLen)
                    .Write(cBinSerType)
                    .Write(_THlp.GetBytesUTF8(_Version))
                    .Write(_THlp.GetBytesUTF8(Me.TransportID))
                    .Write(_THlp.GetBytesUTF8(Me.HashType))
                    .Write(_THlp.GetBytesUTF8(Me.HashCode))
                    .Write(_THlp.GetBytesUTF8(Me.CryptionType))
                    .Write(_THlp.GetBytesUTF8(Me.CryptionHash))
                    .Write(_THlp.GetBytesUTF8(Me.ContentType))
                    ' CInt throws for a payload longer than Integer.MaxValue bytes, which ends up
                    ' as False.
                    Dim intDtLen As Integer = CInt(Me._Data.Length)
                    .Write(intDtLen)
                    .Write(Me._Data.ToArray)
                    For Each prcItm In _PrcItms
                        If prcItm.GetBytes(.BaseStream) Then
                        Else
                            Return False
                        End If
                    Next
                    .Flush()
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Byte count of everything after the marker: the seven strings as sized by _THlp, 4 for
        ''' the payload length field, the payload bytes, and 4 plus each item's total length;
        ''' returns 0 if any size computation throws.
        ''' </summary>
        Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
            Try
                GetPayLoadLen = 0
                GetPayLoadLen += _THlp.GetSizeUTF8(_Version)
                GetPayLoadLen += _THlp.GetSizeUTF8(Me.TransportID)
                GetPayLoadLen += _THlp.GetSizeUTF8(Me.HashType)
                GetPayLoadLen += _THlp.GetSizeUTF8(Me.HashCode)
                GetPayLoadLen += _THlp.GetSizeUTF8(Me.CryptionType)
                GetPayLoadLen += _THlp.GetSizeUTF8(Me.CryptionHash)
                GetPayLoadLen += _THlp.GetSizeUTF8(Me.ContentType)
                GetPayLoadLen += 4
                GetPayLoadLen += CInt(_Data.Length)
                For Each ph As KsTrnspHandlingItem In _PrcItms
                    GetPayLoadLen += 4 + ph.GetTotalLen
                Next
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Adds the 4-byte record marker; this is the value written as the leading length, which
        ''' does not count itself.
        ''' </summary>
        Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
            Return Me.GetPayLoadLen + 4
        End Function

#End Region

#Region " IKsSerialString "

        ''' <summary>
        ''' Reads plain text, not Base64.
        ''' </summary>
        Public Function FromSerialString(ByVal SerialData As String) As Boolean Implements IKsSerialString.FromSerialString
            Return Me.FromSerialString(SerialData, False)
        End Function

        ''' <summary>
        ''' Resets the container, optionally decodes Base64 into UTF-8 text, then reads it line by
        ''' line. A line starting with a known name and a colon, in any case, sets that field, and
        ''' empty or unrecognised lines are ignored. Repeated fields overwrite earlier values,
        ''' except ProcItem lines, which each add an item. The result is True only when the payload,
        ''' rehashed with the loaded HashType, matches the loaded hash and type; a failing ProcItem,
        ''' invalid Base64 or any exception returns False.
        ''' </summary>
        Public Function FromSerialString(ByVal SerialData As String, ByVal AsBase64 As Boolean) As Boolean Implements IKsSerialString.FromSerialString
            Try
                FromSerialString = True
                Me.Reset()
                If AsBase64 Then SerialData = _Enc.GetString(Convert.FromBase64String(SerialData))

                With New StringReader(SerialData)
                    Dim strLine As String = Nothing
                    Do
                        strLine = .ReadLine
                        If Not [String].IsNullOrEmpty(strLine) Then
                            Select Case True
                                Case strLine.ToUpper.StartsWith(cNmeVersion.ToUpper & ":")
                                    ' Only the name and the first colon are cut off, so values may
                                    ' contain further colons; for example, "hashtype:sha256" sets
                                    ' HashType to SHA256 through the upper-casing setter.
                                    Version = strLine.Substring(cNmeVersion.Length + 1).Trim
                                Case strLine.ToUpper.StartsWith(cNmeTranspID.ToUpper & ":")
                                    TransportID = strLine.Substring(cNmeTranspID.Length + 1)
                                Case strLine.ToUpper.StartsWith(cNmeHashType.ToUpper & ":")
                                    HashType = strLine.Substring(cNmeHashType.Length + 1)
                                Case strLine.ToUpper.StartsWith(cNmeHashCode.ToUpper & ":")
                                    HashCode = strLine.Substring(cNmeHashCode.Length + 1)
                                Case strLine.ToUpper.StartsWith(cNmeCrypType.ToUpper & ":")
                                    CryptionType = strLine.Substring(cNmeCrypType.Length + 1)
                                Case strLine.ToUpper.StartsWith(cNmeCrypHash.ToUpper & ":")
                                    CryptionHash = strLine.Substring(cNmeCrypHash.Length + 1)
                                Case strLine.ToUpper.StartsWith(cNmeContType.ToUpper & ":")
                                    ContentType = strLine.Substring(cNmeContType.Length + 1)
                                Case strLine.ToUpper.StartsWith(cNmeData.ToUpper & ":")
                                    ' The Base64 text is trimmed before decoding, and AddData with
                                    ' Reset makes the last Data line win.
                                    AddData(Convert.FromBase64String(strLine.Substring(cNmeData.Length + 1).Trim), True)
                                Case strLine.ToUpper.StartsWith(cNmeProcItem.ToUpper & ":")
                                    Dim Prc As New KsTrnspHandlingItem
                                    If Prc.FromSerialString(strLine.Substring(cNmeProcItem.Length + 1), True) Then
                                        _PrcItms.Add(Prc)
                                    Else
                                        Return False
                                    End If
                            End Select
                        End If
                    Loop While strLine IsNot Nothing
                    Dim strHshCde As String = String.Empty
                    Dim strHshTyp As String = String.Empty
                    If _dlgtHash(_Data, strHshCde, strHshTyp) Then
                        ' The type is compared upper-cased; the built-in delegate already returns
                        ' upper-case names.
                        FromSerialString = strHshCde.Equals(Me.HashCode) And strHshTyp.ToUpper.Equals(Me.HashType)
                        Exit Try
                    Else
                        Return False
                    End If
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Recomputes the hash, then emits one Name:value line per header field, the payload as a
        ''' single Base64 Data line and one ProcItem line per item, each item itself Base64-encoded;
        ''' returns an empty string when hashing fails or any item cannot be serialized, and callers
        ''' treat empty as failure.
        ''' </summary>
        Public Function ToSerialString() As String Implements IKsSerialString.ToSerialString
            Try
                Dim objSB As New Text.StringBuilder
                If Not MakeHash() Then Return String.Empty
                objSB.AppendLine(cNmeVersion & ":" & Me.Version)
                objSB.AppendLine(cNmeTranspID & ":" & Me.TransportID)
                objSB.AppendLine(cNmeHashType & ":" & Me.HashType)
                objSB.AppendLine(cNmeHashCode & ":" & Me.HashCode)
                objSB.AppendLine(cNmeCrypType & ":" & Me.CryptionType)
                objSB.AppendLine(cNmeCrypHash & ":" & Me.CryptionHash)
                objSB.AppendLine(cNmeContType & ":" & Me.ContentType)
                objSB.AppendLine(cNmeData & ":" & Convert.ToBase64String(_Data.ToArray))
                Dim strPrcSrl As String = String.Empty
                For Each ph As KsTrnspHandlingItem In _PrcItms
                    strPrcSrl = ph.ToSerialString(True, Nothing)
                    If String.IsNullOrEmpty(strPrcSrl) Then Return String.Empty
                    objSB.AppendLine(cNmeProcItem & ":" & strPrcSrl)
                Next
                Return objSB.ToString
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' When AsBase64 is True, wraps the whole text once more as Base64 of its UTF-8 bytes, the
        ''' form FromSerialString decodes with its own AsBase64 flag; IsOk is False whenever the
        ''' result is empty.
        ''' </summary>
        Public Function ToSerialString(ByVal AsBase64 As Boolean, ByRef IsOk As Boolean) As String Implements IKsSerialString.ToSerialString
            Try
                IsOk = True
                Dim strSerial As String = Me.ToSerialString
                If String.IsNullOrEmpty(strSerial) Then IsOk = False : Return String.Empty

                If AsBase64 Then
                    Return Convert.ToBase64String(New Text.UTF8Encoding().GetBytes(strSerial))
                Else
                    Return strSerial
                End If

            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

#End Region

    End Class
End Namespace
