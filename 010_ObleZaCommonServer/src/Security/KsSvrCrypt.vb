' Encrypts and decrypts byte data with RijndaelManaged, derives fixed-length keys by hashing
' strings or bytes through KsSvrHashCodes and repeating the hash, produces cryptographic random
' values and passwords, and checks password strength. The instance Encrypt and Decrypt overloads
' turn their input (UTF-16 string bytes, a byte array or a MemoryStream's content) into a byte
' array. They then forward it to the shared EncryptData and DecryptData, using either the key set
' through KeyBinary or one passed per call. Both shared routines zero-pad or truncate the key to
' the provider's default length and use the same shared IV, which is what lets their outputs
' round-trip. The Encrypt, Decrypt and two-argument KsSvrMakeKey methods clear and then set a
' last-exception field. The shared methods swallow errors and return an empty array.
Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports ObleZa.Common.Server.Security

Namespace Security
''' <summary>
''' Klasse zur Ver- und Entcodierung von Datenmaterial
''' </summary>
Public NotInheritable Class KsSvrCrypt
    ''' <summary>
    ''' Key length in bytes for KeyBinary and the fallback for the key-derivation methods. 32 bytes
    ''' matches the 256-bit default key size of RijndaelManaged, so a derived key fills the cipher
    ''' key exactly.
    ''' </summary>
    Private Const KeyLen As Integer = 32
    ''' <summary>
    ''' Standard-IV-Initializer
    ''' </summary>
    Private Shared _sIV() As Byte = {5, 78, 98, 98, 20, 157, 243, 35, 174, 2, 18, 95, 144, 118, 169, 197}

    ''' <summary>
    ''' Exception from the latest failing instance call. The Encrypt, Decrypt and two-argument
    ''' KsSvrMakeKey methods reset it to Nothing on entry, so HasException describes only the most
    ''' recent such call.
    ''' </summary>
    Private _LastExcept As System.Exception
    ''' <summary>
    ''' Standard-IV-Initializer
    ''' </summary>
    Private _IV() As Byte = {5, 78, 98, 98, 20, 157, 243, 35, 174, 2, 18, 95, 144, 118, 169, 197}
    ''' <summary>
    ''' Stays Nothing until KeyBinary receives a non-empty array. From then on it is always exactly
    ''' KeyLen bytes, and the single-argument Encrypt and Decrypt pass it straight to the shared
    ''' routines.
    ''' </summary>
    Private _Key As Byte()
    ''' <summary>
    ''' With no key set, the single-argument Encrypt and Decrypt return an empty array, because the
    ''' shared routines fail on the Nothing key inside their own Try.
    ''' </summary>
    Public Sub New()
        ' NOP
    End Sub
    ''' <summary>
    ''' Goes through KeyBinary so the key is copied into a new KeyLen-byte array instead of being
    ''' kept by reference.
    ''' </summary>
    Public Sub New(ByVal InitialKey As Byte())
        KeyBinary = InitialKey
    End Sub
    Public Sub New(ByVal InitialKey As Byte(), ByVal InitialVector As Byte())
        KeyBinary = InitialKey
        ' The vector is copied into the existing _IV array in place. _IV is read only by
        ' _EncryptData and _DecryptData, not by the shared routines that the public overloads
        ' call.
        Vector = InitialVector
    End Sub

#Region "Encrypt"

    Public Function Encrypt(ByVal Data As String) As Byte()
        Try
            _LastExcept = Nothing
            ' UnicodeEncoding yields two bytes per character. For example, "abc" becomes 6 bytes,
            ' which PKCS7 padding turns into one 16-byte ciphertext block. A Nothing string makes
            ' GetBytes throw, which lands in the Catch below.
            Return EncryptData((New UnicodeEncoding()).GetBytes(Data), _Key)
        Catch e As System.Exception
            _LastExcept = e
            ' Errors inside EncryptData are caught there and never reach this handler. An empty
            ' result while HasException is False is therefore also a failure.
            Encrypt = New Byte() {}
        End Try
    End Function
    Public Function Encrypt(ByVal Data As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            Return EncryptData(Data, _Key)
        Catch e As System.Exception
            _LastExcept = e
            Encrypt = New Byte() {}
        End Try
    End Function
    Public Function Encrypt(ByVal Data As MemoryStream) As Byte()
        Try
            _LastExcept = Nothing
            ' ToArray copies the stream's entire content, whatever its current Position.
            Return EncryptData(Data.ToArray, _Key)
        Catch e As System.Exception
            _LastExcept = e
            Encrypt = New Byte() {}
        End Try
    End Function
    Public Function Encrypt(ByVal Data As String, ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            ' The key applies to this call only and _Key is left untouched. EncryptData pads or
            ' truncates it, so no normalisation is needed here.
            Return EncryptData((New UnicodeEncoding()).GetBytes(Data), Key)
        Catch e As System.Exception
            _LastExcept = e
            Encrypt = New Byte() {}
        End Try
    End Function
    Public Function Encrypt(ByVal Data As Byte(), ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            Return EncryptData(Data, Key)
        Catch e As System.Exception
            _LastExcept = e
            Encrypt = New Byte() {}
        End Try
    End Function
    Public Function Encrypt(ByVal Data As MemoryStream, ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            Return EncryptData(Data.ToArray, Key)
        Catch e As System.Exception
            _LastExcept = e
            Encrypt = New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Instance variant of EncryptData that takes its IV from _IV, which Vector can change, instead
    ''' of the shared _sIV, and records failures in _LastExcept.
    ''' </summary>
    Private Function _EncryptData(ByVal Data As Byte(), ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            '' ------------------ <Init> ------------------'

            ' Rijndael-Kryptoprovider initialisieren
            Dim Manage As New RijndaelManaged()

            ' temporädes Byte-Array definieren
            ' und Standard-Key aus dem Rijndael-Kryptoprovider in dieses holen,
            ' außerdem IV bereitstellen
            Dim tmp As Byte() = Manage.Key
            Dim tmpIV As Byte() = _IV
            Dim Lng As Int32

            ' Copies at most the provider's key length. A 40-byte key therefore contributes only
            ' its first 32 bytes.
            If tmp.Length < Key.Length Then
                Lng = tmp.Length
            Else
                Lng = Key.Length
            End If

            ' unseren Key in das temporäre Byte-Array übertragen
            Array.Copy(Key, tmp, Lng)

            ' RijndaelManaged einrichten
            Manage.Key = tmp
            Manage.IV = tmpIV

            ' Encryptor generieren
            ' Aktivierung des Moduls im Write-Modus
            ' Stream-OpenModule generieren
            Dim crypt As ICryptoTransform = Manage.CreateEncryptor()
            Dim msout As New MemoryStream()
            Dim cs As New CryptoStream(msout, crypt, CryptoStreamMode.Write)

            '' ------------------ </Init> ------------------'

            cs.Write(Data, 0, Data.Length)
            ' Without FlushFinalBlock the padded last block would never reach msout.
            cs.FlushFinalBlock()

            ' The ciphertext is read from msout before the streams are closed. Assigning to the
            ' function name sets the return value while execution continues to clear the provider.
            _EncryptData = msout.ToArray()
            cs.Close()
            msout.Close()

            ' individuelle Werte entfernen
            Manage.Clear()
        Catch e As System.Exception
            _LastExcept = e
            Return New Byte() {}
        End Try
    End Function

#End Region

#Region "Decrypt"
    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Function Decrypt(ByVal Data As String) As Byte()
        Try
            _LastExcept = Nothing
            ' The string's UTF-16 code units are taken as the ciphertext bytes, so the string must
            ' reproduce the exact encrypted bytes for decryption to succeed.
            Return DecryptData((New UnicodeEncoding).GetBytes(Data), _Key)
        Catch e As System.Exception
            _LastExcept = e
            Decrypt = New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Function Decrypt(ByVal Data As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            ' As with Encrypt, a failure inside DecryptData returns an empty array without setting
            ' _LastExcept.
            Return DecryptData(Data, _Key)
        Catch e As System.Exception
            _LastExcept = e
            Decrypt = New Byte() {}
        End Try
    End Function


    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Function Decrypt(ByVal Data As MemoryStream) As Byte()
        Try
            _LastExcept = Nothing
            Return DecryptData(Data.ToArray, _Key)
        Catch e As System.Exception
            _LastExcept = e
            Decrypt = New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Function Decrypt(ByVal Data As String, ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            Return DecryptData((New UnicodeEncoding).GetBytes(Data), Key)
        Catch e As System.Exception
            _LastExcept = e
            Decrypt = New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Function Decrypt(ByVal Data As Byte(), ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            Return DecryptData(Data, Key)
        Catch e As System.Exception
            _LastExcept = e
            Decrypt = New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Function Decrypt(ByVal Data As MemoryStream, ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            Return DecryptData(Data.ToArray, Key)
        Catch e As System.Exception
            _LastExcept = e
            Decrypt = New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Private Function _DecryptData(ByVal Data As Byte(), ByVal Key As Byte()) As Byte()
        Try
            _LastExcept = Nothing
            '' ------------------ <Init> ------------------'

            ' Rijndael-Kryptoprovider initialisieren
            Dim Manage As New RijndaelManaged()

            ' temporäres Byte-Array definieren
            ' und Standard-Key aus dem Rijndael-Kryptoprovider in dieses holen,
            ' außerdem IV bereitstellen
            Dim tmp As Byte() = Manage.Key
            Dim tmpIV As Byte() = _IV
            Dim Lng As Int32

            ' Same truncation rule as in _EncryptData: at most the provider's key length is taken
            ' from Key.
            If tmp.Length < Key.Length Then
                Lng = tmp.Length
            Else
                Lng = Key.Length
            End If

            ' unseren Key in das temporäre Byte-Array übertragen
            Array.Copy(Key, tmp, Lng)

            ' unseren IV in das temporäre Byte-Array übertragen
            Array.Copy(Key, 0, tmpIV, 0, tmpIV.Length)

            ' RijndaelManaged einrichten
            Manage.Key = tmp
            Manage.IV = tmpIV

            ' Decryptor generieren
            ' Aktivierung des Moduls im Read-Modus
            ' Stream-OpenModule generieren
            Dim crypt As ICryptoTransform = Manage.CreateDecryptor(Manage.Key, Manage.IV)
            Dim mstrm As New MemoryStream(Data)
            Dim cs As New CryptoStream(mstrm, crypt, CryptoStreamMode.Read)
            Dim r As New BinaryReader(cs)
            '' ------------------ </Init> ------------------'

            ' Daten decodieren
            ' vorübergehendes Byte-Array füllen
            Dim tmpAry(15) As Byte
            Dim ReadBytes As Integer = 16
            Dim msout As New MemoryStream()
            ' Reads in 16-byte chunks until a read returns fewer, the same way the shared
            ' DecryptData does.
            While ReadBytes = 16
                ReadBytes = cs.Read(tmpAry, 0, 16)
                msout.Write(tmpAry, 0, ReadBytes)
            End While

            ' auflösen der Daten
            ' und Rückgabe als Byte-Array
            _DecryptData = msout.ToArray
            ' entfernen der individuellen Werte
            mstrm.Close()
            mstrm.Dispose()
            msout.Close()
            msout.Dispose()
            Manage.Clear()
        Catch e As System.Exception
            _DecryptData = New Byte() {}
            _LastExcept = e
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Delegates to the shared KsSvrMakeKeyS, so unlike the two-argument overload it neither clears
    ''' nor sets _LastExcept.
    ''' </summary>
    Function KsSvrMakeKey(ByVal Data As String) As Byte()
        Return KsSvrMakeKeyS(Data, KeyLen)
    End Function
    ''' <summary>
    ''' Derives a KeyLen-byte key from the hash that KsSvrHashCodes computes for the string. A hash
    ''' at least KeyLen long is cut; a shorter one is repeated. For a 20-byte hash and KeyLen 32,
    ''' the loop copies all 20 bytes and then the first 12 again.
    ''' </summary>
    Function KsSvrMakeKey(ByVal Data As String, ByVal KeyLen As Integer) As Byte()
        Try
            _LastExcept = Nothing
            ' The parameter shadows the class constant, so the constant has to be qualified with
            ' the class name. A KeyLen of 0 selects 32.
            If KeyLen = 0 Then KeyLen = KsSvrCrypt.KeyLen
            Dim c As New KsSvrHashCodes()
            With c
                .DataToHashUCString = Data
                .ComputeSHA1()
                ' KsSvrHashCodes reports hashing errors through its own flag instead of throwing,
                ' so its exception is copied into _LastExcept and an empty array is returned.
                If Not .HasException Then
                    Dim ret(KeyLen - 1) As Byte
                    Dim tmp() As Byte = .HashAsByteA
                    If tmp.Length >= KeyLen Then
                        Array.Copy(tmp, ret, KeyLen)
                    Else
                        Dim idx As Integer = 0
                        Dim i As Integer = 0
                        While i < KeyLen
                            ' While more than one full hash length is still missing, the whole
                            ' hash is appended; otherwise only the KeyLen - idx bytes still
                            ' missing are appended. i mirrors idx as the loop counter.
                            If (KeyLen - idx) > tmp.Length Then
                                Array.ConstrainedCopy(tmp, 0, ret, idx, tmp.Length)
                                idx += tmp.Length
                            Else
                                Array.ConstrainedCopy(tmp, 0, ret, idx, KeyLen - idx)
                                idx = idx + (KeyLen - idx)
                            End If
                            i = idx
                        End While
                    End If
                    KsSvrMakeKey = ret
                Else
                    _LastExcept = .LastException
                    KsSvrMakeKey = New Byte() {}
                End If
            End With
        Catch e As Exception
            _LastExcept = e
            Return New Byte() {}
        End Try
    End Function
    Function KsSvrMakeKey(ByVal Data As Byte()) As Byte()
        Return KsSvrMakeKeyS(Data, KeyLen)
    End Function
    ''' <summary>
    ''' Same derivation as the string overload, but the raw bytes are hashed instead of the string.
    ''' </summary>
    Function KsSvrMakeKey(ByVal Data As Byte(), ByVal KeyLen As Integer) As Byte()
        Try
            _LastExcept = Nothing
            If KeyLen = 0 Then KeyLen = KsSvrCrypt.KeyLen
            Dim c As New KsSvrHashCodes()
            With c
                .DataToHashByteA = Data
                .ComputeSHA1()
                If Not .HasException Then
                    Dim ret(KeyLen - 1) As Byte
                    Dim tmp() As Byte = .HashAsByteA
                    If tmp.Length >= KeyLen Then
                        Array.Copy(tmp, ret, KeyLen)
                    Else
                        Dim idx As Integer = 0
                        Dim i As Integer = 0
                        While i < KeyLen
                            If (KeyLen - idx) > tmp.Length Then
                                Array.ConstrainedCopy(tmp, 0, ret, idx, tmp.Length)
                                idx += tmp.Length
                            Else
                                Array.ConstrainedCopy(tmp, 0, ret, idx, KeyLen - idx)
                                idx = idx + (KeyLen - idx)
                            End If
                            i = idx
                        End While
                    End If
                    KsSvrMakeKey = ret
                Else
                    _LastExcept = .LastException
                    KsSvrMakeKey = New Byte() {}
                End If
            End With
        Catch e As Exception
            _LastExcept = e
            Return New Byte() {}
        End Try
    End Function


    ''' <summary>
    ''' Nothing after a successful Encrypt, Decrypt or two-argument KsSvrMakeKey call. It is never
    ''' cleared by the shared methods.
    ''' </summary>
    Public ReadOnly Property LastException() As Exception
        Get
            Return _LastExcept
        End Get
    End Property
    ReadOnly Property HasException() As Boolean
        Get
            Return Not (_LastExcept Is Nothing)
        End Get
    End Property

#Region "Keys"
    ''' <summary>
    ''' Writes into the existing 16-byte _IV instead of replacing it. A shorter value overwrites
    ''' only its leading bytes and keeps the rest, so a 4-byte value changes bytes 0 to 3. A longer
    ''' value contributes its first 16 bytes. Nothing or an empty array leaves _IV unchanged.
    ''' </summary>
    Public Property Vector() As Byte()
        Get
            Vector = _IV
        End Get
        Set(ByVal Value As Byte())
            If Not (Not (Value Is Nothing) AndAlso Value.Length > 0) Then
                Dim DefaultIV As Byte() = New Byte() {5, 78, 98, 55, 19, 158, 253, 45, 184, 2, 0, 45, 174, 218, 169, 197}
            ElseIf Value.Length <= _IV.Length Then
                Array.Copy(Value, _IV, Value.Length)
            Else
                Array.Copy(Value, _IV, _IV.Length)
            End If
        End Set
    End Property
    Public Property KeyBinary() As Byte()
        Get
            ' Returns an empty array rather than Nothing when no key is set; otherwise it returns
            ' the stored array itself.
            If _Key Is Nothing Then
                Return New Byte() {}
            Else
                Return _Key
            End If
        End Get
        Set(ByVal Value As Byte())
            ' Nothing or an empty array clears the key. Any other value is copied into a fresh
            ' KeyLen-byte array: a 10-byte value leaves bytes 10 to 31 zero, and a 40-byte value
            ' is cut to 32.
            If Value Is Nothing OrElse Value.Length < 1 Then
                _Key = Nothing
            Else
                _Key = New Byte(KeyLen - 1) {}
                If Value.Length <= KeyLen Then
                    Array.Copy(Value, _Key, Value.Length)
                Else
                    Array.Copy(Value, _Key, KeyLen)
                End If
            End If
        End Set
    End Property

#End Region


#Region "Shared"

    ''' <summary>
    ''' Daten entschlüsseln
    ''' </summary>
    ''' <param name="Data">zu entschlüssselndes Datenmaterial als Byte()</param>
    ''' <param name="Key">Byte()</param>
    ''' <returns>entcodiertes Byte-Array</returns>
    Public Shared Function DecryptData(ByVal Data As Byte(), ByVal Key As Byte()) As Byte()
        ' Decrypts with the key zero-padded or truncated to the provider's default length and with
        ' the shared _sIV, mirroring EncryptData. A wrong key or damaged data usually fails the
        ' padding check and throws. Every error is swallowed and an empty array is returned, and
        ' since the method is Shared it cannot set _LastExcept.
        Try
            '' ------------------ <Init> ------------------'

            ' Rijndael-Kryptoprovider initialisieren
            Dim Manage As New RijndaelManaged()

            ' temporäres Byte-Array definieren
            ' in Länge des Standard-Keys aus dem Rijndael-Kryptoprovider,
            ' außerdem IV bereitstellen
            Dim tmp As Byte() = New Byte(Manage.Key.Length - 1) {}
            Dim Lng As Int32

            ' tmp starts zeroed, so a shorter key is padded: a 20-byte key fills positions 0 to 19
            ' and leaves 20 to 31 zero.
            If tmp.Length < Key.Length Then
                Lng = tmp.Length
            Else
                Lng = Key.Length
            End If

            ' unseren Key in das temporäre Byte-Array übertragen
            Array.Copy(Key, tmp, Lng)
            ' RijndaelManaged einrichten
            Manage.Key = tmp
            ' Must be the same IV that EncryptData uses, and both routines read the same shared
            ' array.
            Manage.IV = _sIV
            ' Decryptor generieren
            ' Aktivierung des Moduls im Read-Modus
            ' Stream-OpenModule generieren
            Dim crypt As ICryptoTransform = Manage.CreateDecryptor
            Dim mstrm As New MemoryStream(Data)
            Dim cs As New CryptoStream(mstrm, crypt, CryptoStreamMode.Read)
            Dim r As New BinaryReader(cs)
            '' ------------------ </Init> ------------------'

            ' Daten decodieren
            ' vorübergehendes Byte-Array füllen
            Dim tmpAry(15) As Byte
            Dim ReadBytes As Integer = 16
            Dim msout As New MemoryStream()
            ' Reads plaintext in 16-byte chunks until a read returns fewer than 16. For 6
            ' plaintext bytes, the first read returns 6 and ends the loop. For exactly 16, the
            ' first read returns 16 and a second returns 0, appending nothing.
            While ReadBytes = 16
                ReadBytes = cs.Read(tmpAry, 0, 16)
                msout.Write(tmpAry, 0, ReadBytes)
            End While

            ' auflösen der Daten
            ' und Rückgabe als Byte-Array
            DecryptData = msout.ToArray
            ' entfernen der individuellen Werte
            mstrm.Close()
            mstrm.Dispose()
            msout.Close()
            msout.Dispose()
            Manage.Clear()
        Catch e As System.Exception
            Return New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Encrypts with RijndaelManaged in its default CBC mode with PKCS7 padding, using the key
    ''' normalised to 32 bytes and the fixed shared _sIV, so the same data and key always give the
    ''' same ciphertext. Any error, such as a Nothing Data or Key, is swallowed and an empty array
    ''' is returned.
    ''' </summary>
    Public Shared Function EncryptData(ByVal Data As Byte(), ByVal Key As Byte()) As Byte()
        Try
            '' ------------------ <Init> ------------------'

            ' Rijndael-Kryptoprovider initialisieren
            Dim Manage As New RijndaelManaged()
            ' temporäres Byte-Array definieren
            ' in Länge des Standard-Keys aus dem Rijndael-Kryptoprovider,
            ' außerdem IV bereitstellen
            Dim tmp As Byte() = New Byte(Manage.Key.Length - 1) {}
            Dim Lng As Int32

            ' Keys longer than the provider's key length are truncated. Shorter ones leave the
            ' zeroed tail of tmp in place.
            If tmp.Length < Key.Length Then
                Lng = tmp.Length
            Else
                Lng = Key.Length
            End If

            ' unseren Key in das temporäre Byte-Array übertragen
            Array.Copy(Key, tmp, Lng)

            ' RijndaelManaged einrichten
            Manage.Key = tmp
            Manage.IV = _sIV

            ' Encryptor generieren
            ' Aktivierung des Moduls im Write-Modus
            ' Stream-OpenModule generieren
            Dim crypt As ICryptoTransform = Manage.CreateEncryptor()
            Dim msout As New MemoryStream()
            Dim cs As New CryptoStream(msout, crypt, CryptoStreamMode.Write)

            '' ------------------ </Init> ------------------'

            cs.Write(Data, 0, Data.Length)
            ' FlushFinalBlock writes the padded last block. Ciphertext is always a whole number of
            ' 16-byte blocks: 20 input bytes give 32, 16 bytes also give 32 because a full padding
            ' block is added, and 0 bytes give 16.
            cs.FlushFinalBlock()

            ' Captured before the streams close. The assignment sets the return value while the
            ' method goes on to clear the provider.
            EncryptData = msout.ToArray()
            cs.Close()
            msout.Close()

            ' individuelle Werte entfernen
            Manage.Clear()
        Catch e As System.Exception
            Return New Byte() {}
        End Try
    End Function


    ''' <summary>
    ''' Stretches or cuts a hash to KeyLen bytes by repeating it from its start. KeyLen below 8
    ''' becomes 32, and a Nothing HashCode throws inside the Try, giving an empty array. With a
    ''' 20-byte hash and KeyLen 50, it copies 20 bytes (idx 20), 20 more (idx 40), then the
    ''' remaining 10.
    ''' </summary>
    Public Shared Function KsSvrMakeKeyOfData(ByVal HashCode As Byte(), ByVal KeyLen As Integer) As Byte()
        Try
            Try
                If KeyLen < 8 Then KeyLen = KsSvrCrypt.KeyLen
            Catch e As Exception
                KeyLen = KsSvrCrypt.KeyLen
            End Try
            Dim ret(KeyLen - 1) As Byte
            '-- walk along the key --'
            If HashCode.Length > 0 Then
                If HashCode.Length >= KeyLen Then
                    Array.Copy(HashCode, ret, KeyLen)
                Else
                    Dim idx As Integer = 0
                    Dim i As Integer = 0
                    Do While idx < KeyLen
                        If (KeyLen - idx) > HashCode.Length Then
                            Array.ConstrainedCopy(HashCode, 0, ret, idx, HashCode.Length)
                            idx += HashCode.Length
                        Else
                            Array.ConstrainedCopy(HashCode, 0, ret, idx, KeyLen - idx)
                            idx = idx + (KeyLen - idx)
                        End If
                    Loop
                End If
            End If
            Return ret
        Catch e As Exception
            Return New Byte() {}
        End Try
    End Function
    Public Shared Function KsSvrMakeKeyS(ByVal Data As String) As Byte()
        Return KsSvrMakeKeyS(Data, KeyLen)
    End Function
    ''' <summary>
    ''' Hashes the string with KsSvrHashCodes and stretches the hash through KsSvrMakeKeyOfData.
    ''' KeyLen 0 or below becomes 32 here, and values 1 to 7 become 32 inside KsSvrMakeKeyOfData.
    ''' Failures return an empty array and leave no exception record.
    ''' </summary>
    Public Shared Function KsSvrMakeKeyS(ByVal Data As String, ByVal KeyLen As Integer) As Byte()
        Try
            If KeyLen <= 0 Then KeyLen = KsSvrCrypt.KeyLen
            Dim c As New KsSvrHashCodes()
            With c
                .DataToHashUCString = Data
                .ComputeSHA1()
                If Not .HasException Then
                    Return KsSvrMakeKeyOfData(.HashAsByteA, KeyLen)
                Else
                    Return New Byte() {}
                End If
            End With
        Catch e As Exception
            Return New Byte() {}
        End Try
    End Function
    Public Shared Function KsSvrMakeKeyS(ByVal Data As Byte()) As Byte()
        Return KsSvrMakeKeyS(Data, KeyLen)
    End Function
    Public Shared Function KsSvrMakeKeyS(ByVal Data As Byte(), ByVal KeyLen As Integer) As Byte()
        Try
            ' Only exactly 0 is replaced here. Negative values reach KsSvrMakeKeyOfData, which
            ' turns anything below 8 into 32.
            If KeyLen = 0 Then KeyLen = KsSvrCrypt.KeyLen
            Dim c As New KsSvrHashCodes()
            With c
                .DataToHashByteA = Data
                .ComputeSHA1()
                If Not .HasException Then
                    Return KsSvrMakeKeyOfData(.HashAsByteA, KeyLen)
                Else
                    Return New Byte() {}
                End If
            End With
        Catch e As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Byte erstellen (kryptografischer Zufallsgenerator)
    ''' </summary>
    Public Shared Function GetRndByte() As Byte
        ' Each random helper creates and disposes its own generator, so they share no state
        ' between calls.
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider() ' kryptografischer Zufallsgenerator
        Dim randomBytes(0) As Byte '' 1 Byte
        rng.GetBytes(randomBytes)
        rng.Dispose()
        Return randomBytes(0)
    End Function
    ''' <summary>
    ''' UInt32 erstellen (kryptografischer Zufallsgenerator)
    ''' </summary>
    Public Shared Function GetRndUInt32() As UInt32
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider() ' kryptografischer Zufallsgenerator
        Dim randomBytes(3) As Byte '' 4 Byte
        rng.GetBytes(randomBytes)
        rng.Dispose()
        ' BitConverter uses the machine's byte order. With uniformly random bytes, the result is
        ' uniform over the whole UInt32 range either way.
        Return BitConverter.ToUInt32(randomBytes, 0)
    End Function
    ''' <summary>
    ''' UInt64 erstellen (kryptografischer Zufallsgenerator)
    ''' </summary>
    Public Shared Function GetRndUInt64() As UInt64
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider() ' kryptografischer Zufallsgenerator
        Dim randomBytes(7) As Byte '' 8 Byte
        rng.GetBytes(randomBytes)
        rng.Dispose()
        Return BitConverter.ToUInt64(randomBytes, 0)
    End Function
    ''' <summary>
    ''' Byte-Array erstellen (kryptografischer Zufallsgenerator)
    ''' </summary>
    ''' <param name="NumberOfByte">Anzahl der zurückzugebenden Byte.  Werte kleiner
    ''' 1 nicht zulässig.</param>
    ''' <returns>Byte-Array</returns>
    Public Shared Function GetRndByteArray(ByVal NumberOfByte As Integer) As Byte()
        If NumberOfByte < 1 Then Throw New ArgumentOutOfRangeException("NumberOfByte", NumberOfByte, "Werte kleiner 1 sind nicht zulässig")
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider() ' kryptografischer Zufallsgenerator
        Dim randomBytes(NumberOfByte - 1) As Byte '' n Byte
        rng.GetBytes(randomBytes)
        rng.Dispose()
        Return randomBytes
    End Function
    ''' <summary>
    ''' Kennwort zufallsgeneriert erzeugen
    ''' </summary>
    ''' <param name="Length">Länge (Anzahl Zeichen)</param>
    ''' <returns>Kennwort</returns>
    Public Shared Function GetRndPwd(ByVal Length As Integer) As String
        If Length < 1 Then Length = 8
        Dim cnt As Integer
        Dim BytesAvail() As Byte
        Dim rb() As Byte
        Dim n As Byte
        ' Only 82 of the 256 possible byte values are accepted below, so roughly a third of the
        ' bytes survive. Requesting ten bytes per character therefore usually fills the password
        ' from one batch, and the outer loop fetches more bytes when it does not.
        BytesAvail = KsSvrCrypt.GetRndByteArray(Length * 10) ' wir fordern mehr Byte's an als tatsächlich
        rb = New Byte(Length - 1) {} ' Ziel-Pool
        cnt = 0
        Do While cnt <= Length - 1
            '-- Schleife über alle aktuell angeforderten Byte's --'
            For Each n In BytesAvail
                '-- zum nächsten angeforderten Byte --'
                '-- Kennzeichenauswahl der angeforderten Zufallszahl aufrufen um
                '   Nummer des Zeichens in Konstantenstring zu erhalten --'
                '-- zunächst Prüfung der Sonderzeichen --'
                Select Case n
                    ' ASCII ! # $ % & ( ) * + are accepted. The double quote (34), apostrophe (39)
                    ' and comma (44) are skipped.
                    Case 33, 35 To 38, 40 To 43
                        '-- gewünschtes Zeichen gefunden --'
                        '-- Zeichen in rb schreiben --'
                        '-- Zeichenzähler erhöhen --'
                        rb(cnt) = n
                        cnt += 1
                    ' Accepts /, the digits, < = > ? @, A to Z, [ \ ], a to z, { and }. ^ _ ` | ~
                    ' and every code below 33 or above 125 are skipped.
                    Case 47 To 57, 60 To 93, 97 To 123, 125
                        '-- gewünschtes Zeichen gefunden --'
                        rb(cnt) = n
                        cnt += 1
                    Case Else
                        '-- falsches Zeichen, ignorieren --'
                End Select
                '-- ist die Sollänge bereits erreicht:
                '   Schleife verlassen! --'
                If cnt = Length Then Exit For
            Next
            ' A new batch is fetched on every pass, even once the password is complete, after
            ' which the Do condition ends the loop. Checking cnt after each byte keeps rb(cnt)
            ' within bounds.
            BytesAvail = KsSvrCrypt.GetRndByteArray(Length * 10)
        Loop
        ' Every accepted code is below 128, so ASCII decoding maps each byte to one character and
        ' the result has exactly Length characters.
        Return New System.Text.ASCIIEncoding().GetString(rb)
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure, showing a message box for
    ''' it when WithMsg is True and returning False. Pwd must not be Nothing, since its Length is
    ''' read without a check.
    ''' </summary>
    Public Shared Function KsSvrCheckPwd(ByVal Pwd As String, _
                               ByVal MinLen As Integer, _
                               ByVal WithMsg As Boolean) As Boolean
        Dim AllesErlaubteZeichen As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!""§$%&/()=ß?*'-_:;,.#+\@€äöüÄÖÜ" ' erlaubte Zeichen
        Dim RetBool As Boolean = True ' Rückgabeparameter (Erfolg/Misserfolg)
        ' Minimallänge vorgeben, falls erforderlich
        If MinLen < 4 Then MinLen = 4
        ' Clamps the required length to the range 4 to 20: MinLen 2 still demands 4 characters,
        ' and MinLen 30 demands only 20.
        If MinLen > 20 Then MinLen = 20
        ' Länge überprüfen
        If Pwd.Length < MinLen Then
            If WithMsg Then MsgBox("Länge nicht ausreichend", MsgBoxStyle.Exclamation, "Paßwortprüfung")
            RetBool = False
            GoTo EndFunCheckPwd
        End If
        ' Leerzeichen überprüfen
        If Pwd.IndexOf(" ") > -1 Then
            If WithMsg Then MsgBox("Leerzeichen sind nicht gestattet", MsgBoxStyle.Exclamation, "Paßwortprüfung")
            RetBool = False
            GoTo EndFunCheckPwd
        End If
        ' Zeilenumbrüche überprüfen
        If Pwd.IndexOf(vbCrLf) > -1 Then
            If WithMsg Then MsgBox("Zeilenumbrüche sind nicht gestattet", MsgBoxStyle.Exclamation, "Paßwortprüfung")
            RetBool = False
            GoTo EndFunCheckPwd
        End If
        ' unerlaubte Zeichen überprüfen
        Dim i, j, k As Integer
        ' Every character must occur in AllesErlaubteZeichen. This also rejects tabs and a lone CR
        ' or LF, which the vbCrLf search above does not catch.
        Dim lne As Integer = Pwd.Length - 1
        For i = 0 To lne
            If AllesErlaubteZeichen.IndexOf(Pwd.Substring(i, 1)) < 0 Then
                If WithMsg Then MsgBox("Mindestens ein unerlaubtes Zeichen gefunden! " & _
                                       "Erlaubte Zeichen sind:" & vbCrLf & _
                                       "0 ... 9, a ... z, A ... Z, äöüÄÖÜ" & vbCrLf & _
                                       "!""§$%&/()=ß?*'-_:;,.#+\@€", _
                                       MsgBoxStyle.Exclamation, "Paßwortprüfung")
                RetBool = False
                GoTo EndFunCheckPwd
            End If
        Next
        ' mehr als 3 gleiche Zeichen hintereinander überprüfen
        lne = AllesErlaubteZeichen.Length - 1
        For j = 0 To lne
            ' PadRight repeats the character to four copies, and the search is case-sensitive.
            ' "xaaaay" fails, while "aaa" and "aAaA" pass.
            If Pwd.IndexOf(AllesErlaubteZeichen.Substring(j, 1).PadRight(4, CChar(AllesErlaubteZeichen.Substring(j, 1)))) > -1 Then
                If WithMsg Then MsgBox("Es sind nicht mehr als drei gleiche Zeichen hintereinander gestattet", MsgBoxStyle.Exclamation, "Paßwortprüfung")
                RetBool = False
                GoTo EndFunCheckPwd
            End If
        Next
        ' mehr als 3 Zeichen in auf- oder absteigender Folge überprüfen
        Dim tst As String = "0123456789abcdefghijklmnopqrstuvwxyz!""§$%&/()=?"
        Dim tmp As String = String.Empty
        Dim rev As String = String.Empty
        ' tst holds 47 characters, so k covers 44 windows of four consecutive characters,
        ' including windows that span groups such as "789a" and "xyz!".
        lne = tst.Length - 4
        For k = 0 To lne
            tmp = tst.Substring(k, 4)
            ' The password is lower-cased before matching a window or its reverse, so "ABCD",
            ' "abcd" and "dcba" all fail.
            If Pwd.ToLower().IndexOf(tmp) > -1 Or Pwd.ToLower().IndexOf(New String(tmp.AsEnumerable().Reverse().ToArray())) > -1 Then
                If WithMsg Then MsgBox("Es sind nicht mehr als drei Zeichen in auf- oder absteigender Folge gestattet", MsgBoxStyle.Exclamation, "Paßwortprüfung")
                RetBool = False
                GoTo EndFunCheckPwd
            End If
        Next
        ' weitere, ungewünschte Zeichenfolgen überprüfen
        Dim ttst As String() = _
        {"Passwort", "Paßwort", _
         "Password", _
         "Administrator", "Admin", _
         "0815", "08/15", "4711", _
         "pwd"}
        ' Each word is tested case-insensitively in three ways: equality, the password being a
        ' prefix of a longer word ("Admi" against "Administrator"), and the word occurring inside
        ' the password ("myAdmin1" contains "admin").
        For Each t As String In ttst
            ' falls das Paßwort so ähnlich heißt...
            If Pwd.ToLower() = t.ToLower() Then
                If WithMsg Then MsgBox("Einige Wörter/Zeichenfolgen sind nicht gestattet " & _
                                       "und dürfen auch nicht enthalten sein", _
                                       MsgBoxStyle.Exclamation, "Paßwortprüfung")
                RetBool = False
                GoTo EndFunCheckPwd
            End If
            If Pwd.Length < t.Length Then
                Dim ins As String = t.Substring(0, Pwd.Length)
                If Pwd.ToLower.Equals(ins.ToLower) Then
                    If WithMsg Then MsgBox("Einige Wörter/Zeichenfolgen sind nicht gestattet " & _
                                           "und dürfen auch nicht enthalten sein", _
                                           MsgBoxStyle.Exclamation, "Paßwortprüfung")
                    RetBool = False
                    GoTo EndFunCheckPwd
                End If
            Else
                If Pwd.ToLower.IndexOf(t.ToLower) > -1 Then
                    If WithMsg Then MsgBox("Einige Wörter/Zeichenfolgen sind nicht gestattet " & _
                                           "und dürfen auch nicht enthalten sein", _
                                           MsgBoxStyle.Exclamation, "Paßwortprüfung")
                    RetBool = False
                    GoTo EndFunCheckPwd
                End If
            End If
        Next
' Every failing check jumps here with RetBool set to False. Falling through the checks leaves it
' True.
EndFunCheckPwd:
        Return RetBool
    End Function

#End Region


End Class

End Namespace
