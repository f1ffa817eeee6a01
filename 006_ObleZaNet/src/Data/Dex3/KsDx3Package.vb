' Builds, sends and rebuilds packets of a framed format: a fixed 128-byte header, then an optional
' hash, an optional UTF-8 payload-type string and the payload bytes. Callers set type, hash and
' crypt modes through properties, whose setters pick the working hash and crypt delegates. They
' then fill the payload and call ToTransmStream, which lets a derived class serialize its fields
' through GetInheritedData, hashes and optionally encrypts the payload, assembles header and data
' in memory and copies the result to the target stream in 10 KB chunks. Derived packets are
' rebuilt from a base packet through SetDataFromBaseClass and SetInheritedData, as KsDx3PackError
' does for its error number and two strings. Failures are caught and kept in _LastExcpt instead of
' being thrown.
Imports System.Environment
Imports ObleZa.Common20
Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.Security
Imports ObleZa.Net.Tcp20.Common

Namespace Data.Dex3
    Partial Public Class KsDx3PackageBase
        ''' <summary>
        ''' Protocol text written at the start of every header, padded to cProtoLen bytes in ASCII.
        ''' </summary>
        Private Const cProtokoll As String = "KS-DEX3, V.: "
        Private Const cProtoVers As String = "3.0.0"
        Private Const cProtoLen As Integer = 32
        ''' <summary>
        ''' Upper limit, in UTF-8 bytes, for the payload-type string; ToTransmStream throws above it
        ''' and DataPlType trims to it.
        ''' </summary>
        Private Const cPayLdLen As Int32 = 1024
        Private Const cMaxHshLen As Int32 = 4096
        Private Const cPackMaxLen As Int32 = 1024 * 1024
        Private Const cCalc1MB As Int32 = 1024 * 1024
        ''' <summary>
        ''' Size of the fixed header: 32 protocol bytes plus 96 bytes of fields and reserve, so
        ''' hash, payload type and data start at byte 128.
        ''' </summary>
        Private Const cDataStart As Int32 = cProtoLen + 96
        Private Const cVersLen As Int32 = 36

        Private _Protocoll As String = cProtokoll & cProtoVers
        ''' <summary>
        ''' Starts at the bare header size and is recalculated by ToTransmStream to header plus hash
        ''' plus payload type plus the possibly encrypted data.
        ''' </summary>
        Protected _LenTotal As Int32 = cDataStart

        Protected _PackageType As KsDx3PackageTypes = KsDx3PackageTypes.Unknown
        Protected _PackageCrypt As KsDx3PackageCryptType = KsDx3PackageCryptType.NotCrypted
        Protected _PackageHash As KsDx3PackageHashType = KsDx3PackageHashType.NoHash
        Protected _PackageHashVal As String = String.Empty

        ''' <summary>
        ''' Hash byte count from ToTransmStream; kept as UInt16 because it goes into the header as a
        ''' 2-byte field.
        ''' </summary>
        Protected _LenHash As UInt16 = 0
        Protected _LenPayloadType As UInt16 = 0
        Protected _LenData As Int64 = 0
        ''' <summary>
        ''' This and _DataPos default to -1, the lowest value their property setters let through.
        ''' </summary>
        Protected _LenDataTot As Int64 = -1
        Protected _DataPos As Int64 = -1
        Protected _PayloadType As String = String.Empty
        Protected _ProcessCounter As Int32 = 0
        Protected _Guid As Guid

        ''' <summary>
        ''' _Data holds the payload, which ToTransmStream replaces with ciphertext when encrypting;
        ''' _Transm holds the image built by MakeData and is what HeaderStream hands to a copying
        ''' package.
        ''' </summary>
        Protected _Data As System.IO.MemoryStream
        Protected _Transm As System.IO.MemoryStream

        ''' <summary>
        ''' The application's own routines from the constructor; they are reached only through
        ''' HashAppSpec and CryptAppSpec.
        ''' </summary>
        Private _dlgtHash As KsDx3HashDelegate
        Private _dlgtCrpt As KsDx3CryptDelegate
        ''' <summary>
        ''' Delegates actually used for hashing and encrypting; the PackageHash and PackageCrypt
        ''' setters point them at a built-in routine, the app-specific wrapper or Nothing.
        ''' </summary>
        Private _dlgtWrkHash As KsDx3HashDelegate
        Private _dlgtWrkCrpt As KsDx3CryptDelegate
        ''' <summary>
        ''' Progress callback invoked after each chunk ToTransmStream writes.
        ''' </summary>
        Private _dlgtSendDate As KsDx3SetDataTrnsmDate
        Protected _LastExcpt As Exception = Nothing

        ''' <summary>
        ''' Read-state flags exposed by the Ctrl...Complete properties; CtrlHasData treats a
        ''' completed version read as data being present.
        ''' </summary>
        Private _CtrlHdrCompl As Boolean = False
        Private _CtrlVrsCompl As Boolean = False
        Private _CtrlHshCompl As Boolean = False
        Private _CtrlRecCompl As Boolean = False
        Private _CtrlTypCompl As Boolean = False
        ''' <summary>
        ''' Key bytes passed to the crypt delegate by ToTransmStream; Nothing when the parameterless
        ''' constructor is used.
        ''' </summary>
        Private _Key() As Byte

        ''' <summary>
        '''  liefert einfaches Paket ohne Kryptographie und ohne hash
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub
        ''' <summary>
        '''  liefert einfaches Paket mit Schlüssel, ohne Kryptographie und ohne hash
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal KeyBase64 As String)

            ' Convert.FromBase64String throws FormatException on invalid input, so a bad key makes
            ' construction fail.
            _Key = Convert.FromBase64String(KeyBase64)
        End Sub
        ''' <summary>
        '''  liefert Paket mit App.-spez. Handler für Kryptographie/hash
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal KeyBase64 As String, ByVal CryptDlgt As KsDx3CryptDelegate, ByVal HashDlgt As KsDx3HashDelegate)

            _Key = Convert.FromBase64String(KeyBase64)

            ' Only stored here; they take effect once PackageHash or PackageCrypt is set to
            ' AppSpec.
            _dlgtCrpt = CryptDlgt
            _dlgtHash = HashDlgt
        End Sub

        ''' <summary>
        ''' Schreibe Daten der Instanz in den Stream
        ''' </summary>
        Public Function ToTransmStream(ByRef Stream As System.IO.Stream) As KsDx3DataHandleResults

            ' Passed to the progress callback each round; once True, both copy loops stop and the
            ' Finally block reports Aborted.
            Dim Aborted As Boolean = False
            Dim ms As New System.IO.MemoryStream

            Try
                _LastExcpt = Nothing
                If Stream Is Nothing Then
                    Throw New ArgumentNullException("Stream", "No valid streamobject!") ' Gibt es einen Stream?
                End If

                ' Derived packets write their own fields into _Data here, so this must run before
                ' the payload length is taken.
                If Not GetInheritedData() Then ' Wenn das "Basispaket" abgeleitet wurde, 
                    Throw New ApplicationException("Die Daten einer abgeleiteten Klasse" & vbNewLine & "konnten nicht gelesen werden!")
                End If

                ' Always 0 because ms is new; used to compute the padding relative to the buffer
                ' start.
                Dim StreamStart As Int64 = ms.Position ' merke die start-pos des "big streams"
                ' The plaintext length is captured before encryption and written into the header
                ' as is, while _LenTotal below uses the encrypted length.
                Dim PayLoadLen As Int64 = 0 ' get PayLoad
                If _Data IsNot Nothing Then PayLoadLen = _Data.Length ' sind Daten da?

                ' Connect responses, error packets and sign-in packets are sent without hash or
                ' encryption even when those modes are set; an empty payload is never hashed or
                ' encrypted.
                If PayLoadLen > 0 And
                    Not (_PackageType = KsDx3PackageTypes.ConnectResp Or
                         _PackageType = KsDx3PackageTypes.ErrorClt Or
                         _PackageType = KsDx3PackageTypes.ErrorSvr Or
                         _PackageType = KsDx3PackageTypes.SignIn) Then ' Ja, nach Connect/Sign dann mach ...

                    ' Es sind Daten da, und es handelt sich nicht um ein connect- oder signin-Packet, 
                    ' dann Hash u. ggf. Cryption bilden. 
                    ' Wenn nach einem Connect Daten zu senden sind, dann setzt der User einfach einen 
                    ' entsprechenden Status und die Pakettyp muss später im Handler gesetzt werden.
                    ' Aufruf der Delegaten, sofern verfügbar
                    If _dlgtWrkHash IsNot Nothing Then
                        ' The hash covers the plaintext before encryption; an empty result from a
                        ' failing or missing hash routine gives _LenHash 0, so no hash bytes are
                        ' written.
                        Dim hash() As Byte = _dlgtWrkHash.Invoke(_Data.ToArray)
                        _LenHash = hash.Length
                        _PackageHashVal = System.Convert.ToBase64String(hash)
                    End If
                    If _dlgtWrkCrpt IsNot Nothing Then
                        Dim data() As Byte = Nothing
                        ' Encrypts with the key from the constructor; a False return raises error
                        ' 557 and the method returns Error.
                        If Not _dlgtWrkCrpt.Invoke(True, _Key, _Data.ToArray, data) Then
                            Throw New KsDx3FormatException(557, "Sicherheitsfehler:" & vbNewLine & _
                                                           "Die Daten konnten nicht verschlüsselt werden.")
                        Else
                            ' The payload stream is replaced by the ciphertext, so after a
                            ' successful call _Data holds encrypted bytes and a later call starts
                            ' from those.
                            _Data.Close()
                            _Data.Dispose()
                            _Data = New System.IO.MemoryStream
                            _Data.Write(data, 0, data.Length)
                        End If
                    End If
                End If

                Dim Enc As New System.Text.UTF8Encoding
                ' The header stores the byte count, not the character count.
                _LenPayloadType = Enc.GetByteCount(_PayloadType)
                ' pruefen ob die Länge zulässig ist
                If _LenPayloadType > cPayLdLen Then Throw New ArgumentOutOfRangeException("LenPayloadType", "Länge überschreitet den max. Wert von " & _
                                                                         cPayLdLen.ToString("#,##0") & " Byte!")
                ' Berechnung der Gesamtlänge des Pakets (Package) 
                _LenTotal = cDataStart + _LenHash + _LenPayloadType
                ' Example: a 32-byte SHA256 hash, payload type "abc" with 3 bytes and data that is
                ' 112 bytes after encryption give 128 + 32 + 3 + 112 = 275.
                If _Data IsNot Nothing Then _LenTotal = _LenTotal + CInt(_Data.Length)

                ' Fields written next: protocol text 32 bytes, total length Int32, type, crypt and
                ' hash Int32 each, hash length and payload-type length UInt16 each, payload
                ' length, data position and total data length Int64 each, the 16-byte Guid and the
                ' counter Int32, ending at byte 96.
                Dim br As New System.IO.BinaryWriter(ms)

                ' PadRight appends spaces, so the 18-character text fills the first 32 bytes.
                br.Write(New System.Text.ASCIIEncoding().GetBytes((cProtokoll & cProtoVers).PadRight(cProtoLen)))
                br.Write(_LenTotal)
                br.Write(CInt(_PackageType))
                br.Write(CInt(_PackageCrypt))
                br.Write(CInt(_PackageHash))
                br.Write(_LenHash)
                br.Write(_LenPayloadType)
                br.Write(PayLoadLen)
                br.Write(_DataPos)
                br.Write(_LenDataTot)
                br.Write(_Guid.ToByteArray)
                br.Write(_ProcessCounter)
                ' With the fields ending at 96 and StreamStart 0 this gives 128 - 96 - 1 = 31, and
                ' the array below holds PadLen + 1 = 32 zero bytes, bringing the header to exactly
                ' cDataStart.
                Dim PadLen As Integer = cDataStart - CInt(br.BaseStream.Position) + CInt(StreamStart) - 1

                ' nach allgemeinen Daten ist Platz reserviert (32 Byte, 96..127), 
                ' für spätere Erweiterungen
                Dim PadArr() As Byte = CType(Array.CreateInstance(GetType(Byte), PadLen + 1), Byte())
                br.Write(PadArr)

                ' jetzt Header Ende FIX BIS HIER

                If _LenHash > 0 And Not (_PackageHash = KsDx3PackageHashType.NoHash) Then
                    br.Write(System.Convert.FromBase64String(_PackageHashVal))
                End If
                ' The payload-type string follows the hash and precedes the data; this order must
                ' match the lengths stored in the header.
                If _LenPayloadType > 0 Then
                    br.Write(Enc.GetBytes(_PayloadType))
                End If
                ' union header stream with data
                Dim scratch(10240 - 1) As Byte
                Dim tmp As Integer = 0
                If _Data IsNot Nothing AndAlso _Data.Length > 0 Then
                    _Data.Position = 0
                    Do
                        tmp = _Data.Read(scratch, 0, scratch.Length)
                        If tmp > 0 Then ms.Write(scratch, 0, tmp)
                    Loop Until tmp < scratch.Length Or Aborted
                    ms.Flush()
                End If

                ' Rewinds the assembled buffer so sending starts at the header.
                ms.Position = 0

                Dim ISOBgn As DateTime = DateTime.UtcNow

                ' The whole image goes to the target stream chunk by chunk so the progress
                ' callback can follow each write and stop the transfer through Aborted.
                Do
                    tmp = ms.Read(scratch, 0, scratch.Length)

                    If tmp > 0 Then

                        Stream.Write(scratch, 0, tmp)

                        ISOBgn = DateTime.UtcNow
                        ' Gets the time of the last successful write; the Else branch repeats the
                        ' call with the unchanged time for the final empty read.
                        If _dlgtSendDate IsNot Nothing Then _dlgtSendDate.Invoke(ISOBgn, True, Aborted)

                    Else
                        If _dlgtSendDate IsNot Nothing Then _dlgtSendDate.Invoke(ISOBgn, True, Aborted)
                    End If
                Loop Until tmp < scratch.Length Or Aborted
                Stream.Flush()

                Return KsDx3DataHandleResults.Complete

            Catch cncex As System.Net.Sockets.SocketException
                _LastExcpt = cncex
                Return KsDx3DataHandleResults.SocketErr

            Catch ex As Exception
                _LastExcpt = ex
                Return KsDx3DataHandleResults.Error

            Finally
                ' Only the local buffer is disposed; the target stream stays open.
                ms.Dispose()
                ' Sets the function result to Aborted whenever a loop ended because of the abort
                ' flag.
                If Aborted Then
                    ToTransmStream = KsDx3DataHandleResults.Aborted
                End If
            End Try

        End Function

        ''' <summary>
        ''' True once the version has been read; otherwise reports whether _Transm holds any bytes.
        ''' </summary>
        Public Function CtrlHasData() As Boolean
            Try
                _LastExcpt = Nothing

                If _CtrlVrsCompl Then Return True
                If _Transm Is Nothing Then Return False
                Return _Transm.Length > 0

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function


        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastExcpt
            End Get
        End Property

        ''' <summary>
        ''' True = ex. last excpt, FALSE = not ex.
        ''' </summary>
        Public ReadOnly Property HasLastException() As Boolean
            Get
                Return Not _LastExcpt Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Rueckgabe ob Datenpaket komplett gelesen wurde
        ''' </summary>
        Public ReadOnly Property CtrlDataComplete() As Boolean
            Get
                Return _CtrlRecCompl
            End Get
        End Property
        ''' <summary>
        ''' Rueckgabe, ob der Header bereits gelesen wurde
        ''' </summary>
        Public ReadOnly Property CtrlHeaderComplete() As Boolean
            Get
                Return _CtrlHdrCompl
            End Get
        End Property
        ''' <summary>
        ''' Rueckgabe ob das Protokoll gelesen wurde
        ''' </summary>
        Public ReadOnly Property CtrlVersionComplete() As Boolean
            Get
                Return _CtrlVrsCompl
            End Get
        End Property
        ''' <summary>
        ''' Rueckgabe ob die Hashdaten gelesen wurde
        ''' </summary>
        Public ReadOnly Property CtrlHashComplete() As Boolean
            Get
                Return _CtrlHshCompl
            End Get
        End Property
        ''' <summary>
        ''' Rueckgabe ob der Pakettyp gelesen wurde
        ''' </summary>
        Public ReadOnly Property CtrlTypeComplete() As Boolean
            Get
                Return _CtrlTypCompl
            End Get
        End Property
        ''' <summary>
        ''' Setze Aufrufparameter für Delegaten d. Aufrufers für Anzeige d. Transmitierten Datenmenge
        ''' </summary>
        ''' <remarks></remarks>
        Public WriteOnly Property CtrlTrnsmDateDelegate() As KsDx3SetDataTrnsmDate
            Set(ByVal value As KsDx3SetDataTrnsmDate)
                _dlgtSendDate = value
            End Set
        End Property


        ' Position innerhalb Transmit/Data-Stream
        Public Property TransmPosition() As Int32
            Get
                ' -1 signals that no transmit stream exists; the position is narrowed to Int32.
                If _Transm Is Nothing Then Return -1
                Return CType(_Transm.Position, Int32)
            End Get
            Set(ByVal Value As Int32)
                ' Negative values are clamped to 0; without a stream the assignment is ignored.
                If Value < 0 Then Value = 0
                If Not _Transm Is Nothing Then _Transm.Position = Value
            End Set
        End Property
        ' Länge des Transmit-Streams
        Public ReadOnly Property TransmLength() As Int32
            Get
                If _Transm Is Nothing Then Return -1
                Return _Transm.Length
            End Get
        End Property
        ' Länge des Header und Payload
        Public ReadOnly Property TotalPackageSize() As Int32
            Get
                ' Header plus hash plus payload type plus data as last calculated by
                ' ToTransmStream; before that call it is the bare header size of 128.
                Return _LenTotal
            End Get
        End Property
        ' Position innerhalb Payload-Stream
        Public Property PayloadPos() As Int32
            Get
                If _Data Is Nothing Then Return -1
                Return CType(_Data.Position, Int32)
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                If Not _Data Is Nothing Then _Data.Position = Value
            End Set
        End Property
        ' Länge des Payload
        Public ReadOnly Property PayloadLength() As Int32
            Get
                If _Data Is Nothing Then Return -1
                Return _Data.Length
            End Get
        End Property
        ' Zugriff auf den Transmit-Stream intern
        Friend ReadOnly Property HeaderStream() As System.IO.MemoryStream
            Get
                Return _Transm
            End Get
        End Property
        ' Zugriff auf die "Nutzdaten" intern
        Friend ReadOnly Property DataStream() As System.IO.MemoryStream
            Get
                Return _Data
            End Get
        End Property
        ' Payload schreiben
        Public Function WritePayload(ByVal Buffer() As Byte, ByVal Offset As Int32, ByVal Count As Int32) As Boolean

            ' Appends at the current position, creating the payload stream on first use; returns
            ' False and keeps the exception in LastException when the write throws.
            Try
                WritePayload = True
                _LastExcpt = Nothing

                If _Data Is Nothing Then _Data = New System.IO.MemoryStream
                _Data.Write(Buffer, Offset, Count)

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try

        End Function
        ' Payload lesen
        Public Function ReadPayload(ByRef Buffer() As Byte, ByVal Offset As Int32, ByVal Count As Int32) As Int32
            ' Reads from the current PayloadPos; returns 0 after a read that raised no exception
            ' and -1 when it throws, for example when no payload stream exists.
            Try
                ReadPayload = 0
                _LastExcpt = Nothing

                _Data.Read(Buffer, Offset, Count)

            Catch ex As Exception
                _LastExcpt = ex
                Return -1
            End Try
        End Function
        Public Property DataPlType() As String
            Get
                Return _PayloadType
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before
                ' trimming.
                _PayloadType = (String.Empty & value).Trim
                ' Only strings longer than 256 characters are measured; they lose characters from
                ' the end until they fit. Example: 600 characters of 'ä' take 1200 bytes and are
                ' cut to 512 characters, exactly 1024 bytes.
                If _PayloadType.Length > cPayLdLen \ 4 Then ' UTF-8: bis zu 4 Byte je Zeichen
                    Dim Enc As New System.Text.UTF8Encoding
                    While Enc.GetByteCount(_PayloadType) > cPayLdLen
                        _PayloadType = _PayloadType.Substring(0, _PayloadType.Length - 1)
                    End While
                End If

            End Set
        End Property
        ' Ablageposition bei Splitting von Daten
        Public Property DataPos() As Int64
            Get
                Return _DataPos
            End Get
            Set(ByVal value As Int64)
                ' Values below -1 are raised to -1.
                If value < -1 Then value = -1
                _DataPos = value
            End Set
        End Property
        Public Property DataTotLen() As Int64
            Get
                Return _LenDataTot
            End Get
            Set(ByVal value As Int64)
                ' Values below -1 are raised to -1.
                If value < -1 Then value = -1
                _LenDataTot = value
            End Set
        End Property
        Public ReadOnly Property Protocoll() As String
            Get
                Return _Protocoll
            End Get
        End Property
        Public Property PackageType() As KsDx3PackageTypes
            Get
                Return _PackageType
            End Get
            Set(ByVal Value As KsDx3PackageTypes)
                _PackageType = Value
            End Set
        End Property
        Public Property PackageHash() As KsDx3PackageHashType
            Get
                Return _PackageHash
            End Get
            Set(ByVal value As KsDx3PackageHashType)
                _PackageHash = value
                ' Picks the working hash routine; AppSpec goes through HashAppSpec, which yields
                ' an empty hash when no application delegate was given.
                Select Case _PackageHash
                    Case KsDx3PackageHashType.AppSpec
                        _dlgtWrkHash = AddressOf HashAppSpec
                    Case KsDx3PackageHashType.NoHash
                        _dlgtWrkHash = Nothing
                    Case KsDx3PackageHashType.SHA1
                        _dlgtWrkHash = AddressOf HashSHA1
                    Case KsDx3PackageHashType.SHA256
                        _dlgtWrkHash = AddressOf HashSHA256
                    Case KsDx3PackageHashType.SHA384
                        _dlgtWrkHash = AddressOf HashSHA384
                    Case KsDx3PackageHashType.SHA512
                        _dlgtWrkHash = AddressOf HashSHA512
                End Select
            End Set
        End Property
        Public Property PackageCrypt() As KsDx3PackageCryptType
            Get
                Return _PackageCrypt
            End Get
            Set(ByVal value As KsDx3PackageCryptType)
                ' Wenn Crypt <> 0x00 und crypt = 0x00 und hash = 0x00 dann
                ' setze pkghash to SHA256
                If Not value = KsDx3PackageCryptType.NotCrypted And
                        _PackageCrypt = KsDx3PackageCryptType.NotCrypted And
                        _PackageHash = KsDx3PackageHashType.NoHash Then
                    ' Runs before _PackageCrypt changes, so the check sees the old crypt mode:
                    ' switching a fresh package to RijndaelKS also selects SHA256, while an
                    ' already chosen hash mode is kept.
                    PackageHash = KsDx3PackageHashType.SHA256
                End If

                _PackageCrypt = value
                ' Verweis auf Delegaten u. Funktion, entweder private Delegaten oder solche, die 
                ' als Parameter übergeben wurden
                Select Case _PackageCrypt
                    ' AppSpec reaches the constructor's crypt delegate through CryptAppSpec;
                    ' RijndaelKS uses the built-in CryptStandard.
                    Case KsDx3PackageCryptType.AppSpec
                        _dlgtWrkCrpt = AddressOf CryptAppSpec
                    Case KsDx3PackageCryptType.NotCrypted
                        _dlgtWrkCrpt = Nothing
                    Case KsDx3PackageCryptType.RijndaelKS
                        _dlgtWrkCrpt = AddressOf CryptStandard
                End Select
            End Set
        End Property
        Public Property ProcessIdent() As Guid
            Get
                Return _Guid
            End Get
            Set(ByVal value As Guid)
                _Guid = value
            End Set
        End Property
        Public Property ProcessCounter() As Int32
            Get
                Return _ProcessCounter
            End Get
            Set(ByVal value As Int32)
                ' Values below -1 are raised to -1.
                If value < -1 Then value = -1
                _ProcessCounter = value
            End Set
        End Property

        ''' <summary>
        ''' Daten als Datenstruktur erzeugen
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MakeData(ByVal Key() As Byte) As Boolean
            ' Builds a complete packet image in _Transm with the given Key instead of the stored
            ' one; returns False when encryption fails, the fixed fields overrun 128 bytes or an
            ' exception occurs, without recording the exception.
            Try
                MakeData = True
                If Not _Transm Is Nothing Then _Transm.Dispose()

                _Transm = New System.IO.MemoryStream

                Dim bw As New System.IO.BinaryWriter(_Transm)

                ' PayloadLength is -1 without payload; clamped to 0 and written later as the
                ' plaintext length.
                Dim LenData As Long = PayloadLength
                If LenData < 0 Then LenData = 0
                Dim LenTotal As Long = cDataStart + _LenHash + LenData
                Dim MyHash() As Byte = {}
                Dim MyData() As Byte = {}

                With bw
                    ' PadLeft puts the spaces in front of the protocol text here, unlike
                    ' ToTransmStream.
                    .Write(New System.Text.ASCIIEncoding().GetBytes((cProtokoll & cProtoVers).PadLeft(cProtoLen)))
                    ' berechne und setze Länge des Transm-Paketes
                    If _Data Is Nothing Then
                        .Write(CLng(0))
                        PackageCrypt = KsDx3PackageCryptType.NotCrypted
                        PackageHash = KsDx3PackageHashType.NoHash
                    Else
                        MyData = _Data.ToArray
                        ' Hashes the plaintext; the crypt call then replaces MyData with the
                        ' ciphertext through its ByRef argument.
                        If Not _dlgtWrkHash Is Nothing Then MyHash = _dlgtWrkHash.Invoke(MyData)
                        If Not _dlgtWrkCrpt Is Nothing Then
                            If Not _dlgtWrkCrpt.Invoke(True, Key, _Data.ToArray, MyData) Then
                                Return False
                            End If
                        End If
                        ' Example: 100 plaintext bytes with a 32-byte SHA256 hash and 112 bytes of
                        ' ciphertext give 128 + 32 + 112 = 272; the payload-type string is not
                        ' part of this image.
                        LenTotal = cDataStart + MyHash.Length + MyData.Length
                        .Write(LenTotal)
                    End If
                    .Write(CInt(_PackageType))
                    .Write(CInt(_PackageCrypt))
                    .Write(CInt(_PackageHash))
                    ' Field widths differ from ToTransmStream: the total length is Int64 and the
                    ' hash length Int32, so the fixed fields end at byte 100 and Pad is 28.
                    .Write(MyHash.Length)
                    .Write(LenData)
                    .Write(_DataPos)
                    .Write(MyData.LongLength)
                    .Write(_Guid.ToByteArray)
                    .Write(_ProcessCounter)
                    Dim Pad As Integer = cDataStart - CInt(_Transm.Position)

                    If Pad > 0 Then
                        Dim Arr(Pad - 1) As Byte
                        .Write(Arr)
                    End If
                    ' Fixed fields that overrun cDataStart would shift hash and data out of place,
                    ' so the method fails instead.
                    If Pad < 0 Then Return False
                    If MyHash.Length > 0 Then bw.Write(MyHash)
                    If MyData.Length > 0 Then bw.Write(MyData)
                End With

            Catch ex As Exception
                Return False
            End Try

        End Function

        'Daten der Instanz von der abgeleiteten Klasse bereitstellen
        Protected Overridable Function GetInheritedData() As Boolean
            Return True
        End Function
        ' Daten der Instanz von der abgeleiteten Klasse setzen
        Protected Overridable Function SetInheritedData() As Boolean
            Return True
        End Function
        Protected Function SetDataFromBaseClass(ByVal SourcePackage As KsDx3PackageBase) As Boolean
            ' Header fields come from the source's header stream; only when that succeeds is the
            ' payload copied and parsed. Returns False only when an exception occurs.
            Try
                SetDataFromBaseClass = True
                If SetHeaderDataFromStream(SourcePackage.HeaderStream) Then
                    _Data = New System.IO.MemoryStream
                    ' WriteTo copies the whole source stream regardless of its current position.
                    SourcePackage.DataStream.WriteTo(_Data)
                    SetInheritedData()
                End If

            Catch ex As Exception
                Return False

            End Try
        End Function
#Region "Default-Delegat's für hash und crypt"
        ''' <summary>
        ''' hash - Delegat for Class KsDx3PackageBase
        ''' </summary>
        Private Function HashSHA1(ByVal Data() As Byte) As Byte()
            ' Each built-in hash routine returns an empty array on failure, which ToTransmStream
            ' treats as no hash; SHA1 yields 20 bytes.
            Try

                HashSHA1 = New System.Security.Cryptography.SHA1Managed().ComputeHash(Data)

            Catch ex As Exception
                Return New Byte() {}

            End Try
        End Function
        ''' <summary>
        ''' SHA256 yields 32 bytes.
        ''' </summary>
        Private Function HashSHA256(ByVal Data() As Byte) As Byte()
            Try

                HashSHA256 = New System.Security.Cryptography.SHA256Managed().ComputeHash(Data)

            Catch ex As Exception
                Return New Byte() {}

            End Try
        End Function
        ''' <summary>
        ''' SHA384 yields 48 bytes.
        ''' </summary>
        Private Function HashSHA384(ByVal Data() As Byte) As Byte()
            Try

                HashSHA384 = New System.Security.Cryptography.SHA384Managed().ComputeHash(Data)

            Catch ex As Exception
                Return New Byte() {}

            End Try
        End Function
        ''' <summary>
        ''' SHA512 yields 64 bytes.
        ''' </summary>
        Private Function HashSHA512(ByVal Data() As Byte) As Byte()
            Try

                HashSHA512 = New System.Security.Cryptography.SHA512Managed().ComputeHash(Data)

            Catch ex As Exception
                Return New Byte() {}

            End Try
        End Function
        ''' <summary>
        ''' hash - Callback zum app.-spec. Delegaten/Routine
        ''' </summary>
        Private Function HashAppSpec(ByVal Data() As Byte) As Byte()
            Try
                ' Without an application delegate the hash is empty.
                If _dlgtHash Is Nothing Then Return New Byte() {}
                HashAppSpec = _dlgtHash.Invoke(Data)

            Catch ex As Exception
                Return New Byte() {}

            End Try
        End Function
        ''' <summary>
        ''' Lokale vorgegebene Verschluesselung/Entschlüsselung
        ''' </summary>
        Private Function CryptStandard(ByVal Encrypt As Boolean, ByVal Key() As Byte, _
                              ByVal Data() As Byte, ByRef Result() As Byte) As Boolean
            Try

                CryptStandard = True
                Dim Crpt As New KsCryption

                If Data.Length < 0 Then Return True
                If Encrypt Then
                    Result = Crpt.Encrypt(Data, Key)
                    ' Succeeds only when both input and result are non-empty, so an empty payload
                    ' counts as a failure.
                    CryptStandard = Result.Length > 0 And Data.Length > 0
                Else
                    Result = Crpt.Decrypt(Data, Key)
                    CryptStandard = Result.Length > 0 And Data.Length > 0
                End If

            Catch ex As Exception
                Return False

            End Try
        End Function
        ''' <summary>
        ''' Anwendungsspez. Kryptographie mit Delegaten für anwdg.
        ''' </summary>
        Private Function CryptAppSpec(ByVal Encrypt As Boolean, ByVal Key() As Byte, _
                                      ByVal Data() As Byte, ByRef Result() As Byte) As Boolean

            Try
                ' Returns False without an application crypt delegate, so in AppSpec mode every
                ' encryption fails when the constructor got none.
                If _dlgtCrpt Is Nothing Then Return False

                Return _dlgtCrpt.Invoke(Encrypt, Key, Data, Result)

            Catch ex As Exception
                Return False

            End Try

        End Function
#End Region
    End Class

    ''' <summary>
    ''' Error packet: GetInheritedData serializes the error number, message and additional data into
    ''' the payload, and its type is ErrorSvr or ErrorClt, which ToTransmStream sends without hash
    ''' or encryption.
    ''' </summary>
    Public Class KsDx3PackError
        Inherits KsDx3PackageBase

        Private _ErrNr As Int32 = 0
        Private _ErrMsg As String = String.Empty
        ''' <summary>
        ''' Stays Nothing until AddErrorData is set; the setter always stores a non-Nothing string.
        ''' </summary>
        Private _ErrAddData As String
        ''' <summary>
        ''' Writes and reads both strings, so GetInheritedData and SetInheritedData use the same
        ''' format.
        ''' </summary>
        Private _txtHlp As New KsBinConvertHelper()

        Public Sub New(ByVal IsServer As Boolean)
            ' The flag chooses the server or client error type.
            If IsServer Then _PackageType = KsDx3PackageTypes.ErrorSvr Else _PackageType = KsDx3PackageTypes.ErrorClt
        End Sub
        Public Sub New(ByVal IsServer As Boolean, ByVal ErrNr As Int32, ByVal ErrMsg As String)
            If IsServer Then _PackageType = KsDx3PackageTypes.ErrorSvr Else _PackageType = KsDx3PackageTypes.ErrorClt
            ErrorNumber = ErrNr
            ErrorMsg = ErrMsg
        End Sub
        Public Sub New(ByVal IsServer As Boolean, ByVal ErrNr As Int32, ByVal ErrMsg As String, _
                       ByVal ErrAddDta As String)
            If IsServer Then _PackageType = KsDx3PackageTypes.ErrorSvr Else _PackageType = KsDx3PackageTypes.ErrorClt
            ErrorNumber = ErrNr
            ErrorMsg = ErrMsg
            AddErrorData = ErrAddDta
        End Sub
        Public Sub New(ByVal SourcePackage As KsDx3PackageBase)
            ' Setzt die Ableitung auf das Fehlerpaket bereit, 
            ' Erforderlich ist zunächst der Aufruf der Routine SetDataFromBaseClass
            ' Nach Ableitung sind die eigenen Daten zu behandeln.
            SetDataFromBaseClass(SourcePackage)
            ' SetDataFromBaseClass has already copied the header and parsed the payload; a source
            ' of any other type stops construction with error 560.
            If Not _PackageType = KsDx3PackageTypes.ErrorClt And Not _PackageType = KsDx3PackageTypes.ErrorSvr Then
                Throw New KsDx3FormatException(560, "FORMAT-FEHLER:" &
                                            vbNewLine & "Der Pakettyp des Basispakets paßt nicht zur Paketinstanz!" &
                                            vbNewLine & "    Paketinstanz .......: " & Me.GetType().Name &
                                            vbNewLine & "    Pakettyp (Basis) ...: " & _PackageType.ToString)
            End If

        End Sub

        ''' <summary>
        ''' Through a KsDx3PackError reference the type can only be read, keeping the one chosen in
        ''' the constructor; the base property remains settable.
        ''' </summary>
        Public ReadOnly Property PackageType() As KsDx3PackageTypes
            Get
                Return _PackageType
            End Get
        End Property
        Public Property ErrorNumber() As Int32
            Get
                Return _ErrNr
            End Get
            Set(ByVal Value As Int32)
                _ErrNr = Value
            End Set
        End Property
        Public Property ErrorMsg() As String
            Get
                Return _ErrMsg
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes an empty string, and surrounding whitespace is removed.
                _ErrMsg = (String.Empty & Value).Trim
            End Set
        End Property
        Public Property AddErrorData() As String
            Get
                Return _ErrAddData
            End Get
            Set(ByVal Value As String)
                _ErrAddData = String.Empty & Value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds _Data on each send as Int32 error number, then message and additional data
        ''' through the helper; SetInheritedData must read them in the same order.
        ''' </summary>
        Protected Overrides Function GetInheritedData() As Boolean
            Try
                _LastExcpt = Nothing

                GetInheritedData = True
                If Not _Data Is Nothing Then
                    _Data.Close()
                    _Data.Dispose()
                End If
                ' The old payload is discarded so repeated sends do not append the fields twice.
                _Data = New System.IO.MemoryStream
                Dim dt0 As New DateTime(2010, 1, 1, 0, 0, 0, DateTimeKind.Utc)
                Dim bw As New System.IO.BinaryWriter(_Data)
                With bw
                    .Write(_ErrNr)
                    _txtHlp.WriteStringUTF8(.BaseStream, _ErrMsg)
                    _txtHlp.WriteStringUTF8(.BaseStream, _ErrAddData)

                End With

            Catch ex As Exception
                _LastExcpt = ex
                Return False

            End Try
        End Function
        Protected Overrides Function SetInheritedData() As Boolean
            Dim StartPos As Int64 = -1
            Try
                _LastExcpt = Nothing

                SetInheritedData = True
                If _Data Is Nothing Then _Data = New System.IO.MemoryStream
                ' Keeps the caller's position so parsing leaves it unchanged; the Finally block
                ' restores it.
                StartPos = _Data.Position
                ' Reads from the start in the order GetInheritedData wrote the fields.
                _Data.Position = 0
                Dim dt0 As New DateTime(2010, 1, 1, 0, 0, 0, DateTimeKind.Utc)
                Dim br As New System.IO.BinaryReader(_Data)
                With br
                    _ErrNr = .ReadInt32
                    _ErrMsg = _txtHlp.ReadStringUTF8(.BaseStream)
                    _ErrAddData = _txtHlp.ReadStringUTF8(.BaseStream)

                End With

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            Finally
                ' StartPos stays -1 only if the method failed before reading it, and then the
                ' position is left alone.
                If StartPos > -1 Then _Data.Position = StartPos
            End Try
        End Function
    End Class

End Namespace
