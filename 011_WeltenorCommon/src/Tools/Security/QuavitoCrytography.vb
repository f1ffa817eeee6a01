' Encrypts and decrypts bytes with Rijndael under a 32-byte key and a 16-byte IV, and derives keys
' and random values. The instance Encrypt and Decrypt overloads turn a string (as UTF-16 bytes), a
' byte array or a MemoryStream into bytes. They hand these, with the stored key or an explicit
' one, to _EncryptData or _DecryptData, which fit the key to KeyLen bytes and run a CryptoStream.
' Failures there return an empty array and land in _LastExcept, read through LastException and
' HasException. The shared EncryptData and DecryptData repeat this work with the shared IV and
' keep no error record, and the key makers hash their input through QuavitoHashCodes and then
' stretch or cut the hash.
Option Explicit On
Option Strict On

Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.BitConverter
Imports System.Array

Namespace Tools.Security
    ''' <summary>
    ''' Ein 256-Bit-Key (32 Bytes) ist für Rijndael ausreichend, ein 136-Bit-Key (17 Bytes)
    ''' wäre schon vertretbar.
    ''' Die Longitätsprobleme anderer Algos fangen bei erst bei 512 Bits (64 Byte) an.
    ''' In der Praxis sind Schlüssel mit mehr als 512 Bits nicht mehr handhabbar (auch wegen
    ''' akzeptabler Ver- und Entschlüsselungszeiten).
    ''' </summary>
    <QuavitoCodeInfo("Max Beispiel", "2009-12-05", "0.9.5", LastChangeDesc:="Verschlüsselungsroutinen überarbeitet, Fehler beseitigt.")> _
    Public NotInheritable Class QuavitoCrytography
        ''' <summary>
        ''' Key size in bytes (256 bits) that every cipher key is padded or cut to, and also the
        ''' default derived key length; methods with a KeyLen parameter shadow it and so must name
        ''' it as QuavitoCrytography.KeyLen.
        ''' </summary>
        Private Const KeyLen As Integer = 32

        ''' <summary>Merkt sich die letzte Exception (wenn ein Fehler auftritt).</summary>
        Private _LastExcept As Exception

        ''' <summary>Immer gleicher Initialisierungsvektor.</summary>
        Private _IV() As Byte = New Byte() {&H5, &H4E, &H62, &H37, &H13, &H9E, &HFD, &H2D, &HB8, &H2, &H0, &H2D, &HAE, &HDA, &HA9, &HC5}

        ''' <summary>Immer gleicher Initialisierungsvektor (shared).</summary>
        Private Shared _sIV() As Byte = New Byte() {&H5, &H4E, &H62, &H37, &H13, &H9E, &HFD, &H2D, &HB8, &H2, &H0, &H2D, &HAE, &HDA, &HA9, &HC5}

        ''' <summary>Enthält den Key als Array aus Bytes.</summary>
        Private _Key() As Byte

        ''' <summary>
        '''   Instanziert ein Objekt QuavitoCrytography ohne einen Key.
        '''   Da kein Key mitgegeben wurde, werden alle Methoden, die einen Key benötigen, mit einer Exception
        '''   quittiert, aber alle ohne einen Key zu übergeben, funktionieren. Sprich: Die Methoden ohne Key müssen
        '''   mir einem abweichenden Key-Parameter gesucht werden.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>Instanziert ein Objekt QuavitoCrytography mit einem Key.</summary>
        ''' <param name="InitialKey">Initialer Key.</param>
        Public Sub New(ByVal InitialKey() As Byte)
            ' Goes through KeyBinary, so a short key is zero-padded and a long one is cut to
            ' KeyLen bytes.
            KeyBinary = InitialKey
        End Sub

        ''' <summary>Instanziert ein Objekt QuavitoCrytography mit einem Key.</summary>
        ''' <param name="InitialKey">Initialer Key.</param>
        Public Sub New(ByVal InitialKey() As Byte, ByVal InitialVector() As Byte)
            KeyBinary = InitialKey
            ' The Vector setter copies into the existing 16-byte _IV rather than keeping the
            ' caller's array.
            Vector = InitialVector
        End Sub

        ''' <summary>
        ''' Encrypts the string's Encoding.Unicode (UTF-16) bytes with the stored key; decrypting
        ''' the result and applying Encoding.Unicode.GetString gives the text back.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Encrypt(ByVal Data As String) As Byte()

            ' This outer Try covers work done before _EncryptData, such as GetBytes on a Nothing
            ' string, which then also ends as an empty array with LastException set.
            Try
                _LastExcept = Nothing
                Return _EncryptData(Encoding.Unicode.GetBytes(Data), _Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Encrypt(ByVal Data() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _EncryptData(Data, _Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' MemoryStream.ToArray copies the whole content wherever Position stands, so earlier reads
        ''' or writes on the stream do not shorten what gets encrypted.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Encrypt(ByVal Data As MemoryStream) As Byte()

            Try
                _LastExcept = Nothing
                Return _EncryptData(Data.ToArray, _Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Overloads with a Key argument ignore _Key entirely, so they work on an instance made
        ''' without a key.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Encrypt(ByVal Data As String, ByVal Key() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _EncryptData(Encoding.Unicode.GetBytes(Data), Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Encrypt(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _EncryptData(Data, Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Encrypt(ByVal Data As MemoryStream, ByVal Key() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _EncryptData(Data.ToArray, Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>Verschlüsselt die Daten in einem Byte-Array.</summary>
        ''' <param name="Data">Daten als Byte[].</param>
        ''' <param name="Key">Key als Byte[].</param>
        ''' <returns>Daten als Byte[].</returns>
        <QuavitoCodeInfo("Max Beispiel", "2009-12-05", "0.9.1")> _
        Private Function _EncryptData(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
            ' Fits Key to KeyLen bytes, sets it with the current _IV on a RijndaelManaged, and
            ' writes Data through an encrypting CryptoStream into a MemoryStream whose bytes
            ' become the result.
            Dim TrfCs As CryptoStream
            Dim Transform As ICryptoTransform
            Dim KeyLengthToUse As Integer
            Dim NewKey(), IV() As Byte
            Dim EncryptedStream As MemoryStream

            Try
                _LastExcept = Nothing
                Dim Rijndael As New RijndaelManaged
                NewKey = New Byte(KeyLen - 1) {}
                IV = _IV
                ' A 20-byte key fills NewKey(0..19) and leaves bytes 20..31 at zero, while a
                ' 40-byte key contributes only its first 32 bytes. A Nothing key fails on
                ' Key.Length and ends in the Catch.
                If NewKey.Length < Key.Length Then KeyLengthToUse = NewKey.Length Else KeyLengthToUse = Key.Length
                Copy(Key, NewKey, KeyLengthToUse)
                Rijndael.Key = NewKey
                Rijndael.IV = IV
                ' Mode, padding and block size stay at RijndaelManaged's defaults, CBC with PKCS7
                ' on 128-bit blocks, which matches the 16-byte IV.
                Transform = Rijndael.CreateEncryptor
                EncryptedStream = New MemoryStream()
                TrfCs = New CryptoStream(EncryptedStream, Transform, CryptoStreamMode.Write)
                TrfCs.Write(Data, 0, Data.Length)
                ' Writes the last padded block; without it the tail would be missing. With PKCS7
                ' the output length is the next multiple of 16 above the input length: 20 bytes
                ' give 32, 16 bytes give 32, and an empty input gives 16.
                TrfCs.FlushFinalBlock()
                _EncryptData = EncryptedStream.ToArray
                TrfCs.Close()
                EncryptedStream.Close()
                Rijndael.Clear()
            Catch ex As Exception
                _LastExcept = ex
                _EncryptData = New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Uses the string's Encoding.Unicode bytes as the ciphertext, so it only round-trips a
        ''' string whose UTF-16 bytes are exactly what an encrypt call produced.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Decrypt(ByVal Data As String) As Byte()

            Try
                _LastExcept = Nothing
                Return _DecryptData(Encoding.Unicode.GetBytes(Data), _Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Decrypt(ByVal Data() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _DecryptData(Data, _Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Decrypt(ByVal Data As MemoryStream) As Byte()

            Try
                _LastExcept = Nothing
                Return _DecryptData(Data.ToArray, _Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Decrypt(ByVal Data As String, ByVal Key() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _DecryptData(Encoding.Unicode.GetBytes(Data), Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Decrypt(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _DecryptData(Data, Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function Decrypt(ByVal Data As MemoryStream, ByVal Key() As Byte) As Byte()

            Try
                _LastExcept = Nothing
                Return _DecryptData(Data.ToArray, Key)
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>Entschlüsselt die Daten in einem Byte-Array.</summary>
        ''' <param name="Data">Daten als Byte[].</param>
        ''' <param name="Key">Key als Byte[].</param>
        ''' <returns>Daten als Byte[].</returns>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Private Function _DecryptData(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
            ' Mirrors _EncryptData: it fits Key the same way, builds a decryptor from the current
            ' _IV, and reads the plaintext out of a CryptoStream over Data in 16-byte pieces into
            ' CStreamMemory.
            Dim Rijndael As RijndaelManaged
            Dim NewKey(), IV() As Byte
            Dim DataReader As BinaryReader
            Dim DataRead() As Byte
            Dim Transform As ICryptoTransform
            Dim CStreamMemory, DecryptSource As MemoryStream
            Dim BytesRead, KeyLengthToUse As Integer
            Dim TrfCs As CryptoStream

            Try
                _LastExcept = Nothing
                Rijndael = New RijndaelManaged
                NewKey = New Byte(KeyLen - 1) {}
                IV = _IV
                ' The key must be fitted exactly as _EncryptData does it, otherwise a key that is
                ' not KeyLen bytes long would give a different cipher key than the one used for
                ' encryption.
                If NewKey.Length < Key.Length Then KeyLengthToUse = NewKey.Length Else KeyLengthToUse = Key.Length
                Copy(Key, NewKey, KeyLengthToUse)
                Rijndael.Key = NewKey
                Rijndael.IV = IV
                Transform = Rijndael.CreateDecryptor(Rijndael.Key, Rijndael.IV)
                DecryptSource = New MemoryStream(Data)
                TrfCs = New CryptoStream(DecryptSource, Transform, CryptoStreamMode.Read)
                DataReader = New BinaryReader(TrfCs)
                DataRead = New Byte(15) {}
                BytesRead = DataRead.Length
                CStreamMemory = New MemoryStream
                ' Loops while the last read filled the buffer and stops on the first shorter read.
                ' For 20 plaintext bytes the reads return 16 and then 4; for exactly 32 they
                ' return 16, 16 and then 0, and writing 0 bytes adds nothing.
                Do While BytesRead = DataRead.Length
                    BytesRead = TrfCs.Read(DataRead, 0, DataRead.Length)
                    CStreamMemory.Write(DataRead, 0, BytesRead)
                Loop
                _DecryptData = CStreamMemory.ToArray
                DecryptSource.Close()
                DecryptSource.Dispose()
                CStreamMemory.Close()
                CStreamMemory.Dispose()
                Rijndael.Clear()
            Catch ex As Exception
                ' A wrong key, altered data or a length that is not a multiple of 16 usually makes
                ' the decryptor raise an exception while reading, which leaves an empty result
                ' here.
                _DecryptData = New Byte() {}
                _LastExcept = ex
            End Try
        End Function

        ''' <summary>
        ''' Delegates to the shared MakeKeyQuavito, so a failure returns an empty array but leaves
        ''' LastException as it was.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function MakeQuavitoKey(ByVal Data As String) As Byte()
            Return MakeKeyQuavito(Data, KeyLen)
        End Function

        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function MakeQuavitoKey(ByVal Data As String, ByVal KeyLen As Integer) As Byte()
            Dim HashCode As QuavitoHashCodes
            Dim HashCodeBinary(), NewKey() As Byte

            Try
                _LastExcept = Nothing
                ' A KeyLen of 0 means the class default of 32.
                If KeyLen = 0 Then KeyLen = QuavitoCrytography.KeyLen
                HashCode = New QuavitoHashCodes
                With HashCode
                    .DataToHashUCString = Data
                    .ComputeSHA1()
                    ' QuavitoHashCodes reports its own failure through HasException, and that
                    ' exception is copied into _LastExcept instead of being thrown.
                    If Not .HasException Then
                        NewKey = New Byte(KeyLen - 1) {}
                        HashCodeBinary = .HashAsByteA
                        If HashCodeBinary.Length >= KeyLen Then
                            Copy(HashCodeBinary, NewKey, KeyLen)
                        Else
                            Dim Coped As Integer = 0
                            ' The hash is repeated end to end until NewKey is full. For a 20-byte
                            ' hash and KeyLen 32, the first pass copies 20 bytes (Coped 20); the
                            ' second has 12 left, which is not more than 20, so it copies 12
                            ' (Coped 32) and the loop ends.
                            Do Until Coped >= KeyLen
                                If KeyLen - Coped > HashCodeBinary.Length Then
                                    ConstrainedCopy(HashCodeBinary, 0, NewKey, Coped, HashCodeBinary.Length)
                                    Coped = Coped + HashCodeBinary.Length
                                Else
                                    ConstrainedCopy(HashCodeBinary, 0, NewKey, Coped, KeyLen - Coped)
                                    Coped = Coped + (KeyLen - Coped)
                                End If
                            Loop
                        End If
                        Return NewKey
                    Else
                        _LastExcept = .LastException
                        Return New Byte() {}
                    End If
                End With
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Like the string overload, this goes to the shared MakeKeyQuavito and leaves
        ''' LastException untouched.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function MakeQuavitoKey(ByVal Data() As Byte) As Byte()
            Return MakeKeyQuavito(Data, KeyLen)
        End Function

        ''' <summary>
        ''' Same derivation as the string overload, but it hashes the raw bytes instead of a string.
        ''' </summary>
        <QuavitoCodeInfo("Max Beispiel", "2009-11-28", "0.9.0")> _
        Public Function MakeQuavitoKey(ByVal Data() As Byte, ByVal KeyLen As Integer) As Byte()
            Dim HashCode As QuavitoHashCodes
            Dim HashCodeBinary(), NewKey() As Byte

            Try
                _LastExcept = Nothing
                If KeyLen = 0 Then KeyLen = QuavitoCrytography.KeyLen
                HashCode = New QuavitoHashCodes
                With HashCode
                    .DataToHashByteA = Data
                    .ComputeSHA1()
                    If Not .HasException Then
                        NewKey = New Byte(KeyLen - 1) {}
                        HashCodeBinary = .HashAsByteA
                        If HashCodeBinary.Length >= KeyLen Then
                            Copy(HashCodeBinary, NewKey, KeyLen)
                        Else
                            Dim Coped As Integer = 0
                            Do Until Coped >= KeyLen
                                If KeyLen - Coped > HashCodeBinary.Length Then
                                    ConstrainedCopy(HashCodeBinary, 0, NewKey, Coped, HashCodeBinary.Length)
                                    Coped = Coped + HashCodeBinary.Length
                                Else
                                    ConstrainedCopy(HashCodeBinary, 0, NewKey, Coped, KeyLen - Coped)
                                    Coped = Coped + (KeyLen - Coped)
                                End If
                            Loop
                        End If
                        Return NewKey
                    Else
                        _LastExcept = .LastException
                        Return New Byte() {}
                    End If
                End With
            Catch ex As Exception
                _LastExcept = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>Initialisierungsvektor (IV) benutzt von den Rijndael-Algos.
        ''' Der IV ist also nur relevant für die Verschlüsselung/Entschlüsselung
        ''' wenn Rijndael benutzt wird.</summary>
        Public Property Vector() As Byte()
            Get
                ' Returns the live _IV array itself, so changes a caller makes to it apply to
                ' later encrypt and decrypt calls.
                Return _IV
            End Get
            Set(ByVal value As Byte())
                ' Nothing or empty restores the default IV bytes. A shorter value overwrites only
                ' its leading bytes: a 4-byte value replaces bytes 0..3, and bytes 4..15 keep
                ' their previous values. A longer value contributes its first 16 bytes.
                If value Is Nothing OrElse value.Length <= 0 Then
                    _IV = New Byte() {&H5, &H4E, &H62, &H37, &H13, &H9E, &HFD, &H2D, &HB8, &H2, &H0, &H2D, &HAE, &HDA, &HA9, &HC5}
                ElseIf value.Length <= _IV.Length Then
                    Copy(value, _IV, value.Length)
                Else
                    Copy(value, _IV, _IV.Length)
                End If
            End Set
        End Property

        Public Property KeyBinary() As Byte()
            Get
                If Not _Key Is Nothing Then
                    Return _Key
                Else
                    Return New Byte() {}
                End If
            End Get
            Set(ByVal value As Byte())
                ' Empty or Nothing clears the key. Otherwise a new KeyLen-byte array is made: a
                ' 10-byte value fills bytes 0..9 and leaves 10..31 at zero, and a 40-byte value
                ' gives its first 32 bytes. The caller's array is copied, not kept.
                If value Is Nothing OrElse value.Length <= 0 Then
                    _Key = Nothing
                ElseIf value.Length <= KeyLen Then
                    _Key = New Byte(KeyLen - 1) {}
                    Copy(value, _Key, value.Length)
                Else
                    _Key = New Byte(KeyLen - 1) {}
                    Copy(value, _Key, KeyLen)
                End If
            End Set
        End Property

        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastExcept
            End Get
        End Property

        Public ReadOnly Property HasException() As Boolean
            Get
                Return Not (_LastExcept Is Nothing)
            End Get
        End Property

        ''' <summary>Entschlüsselt die Daten in einem Byte-Array.</summary>
        ''' <param name="Data">Daten als Byte[].</param>
        ''' <param name="Key">Key als Byte[].</param>
        ''' <returns>Daten als Byte[].</returns>
        Public Shared Function DecryptData(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
            ' Same steps as _DecryptData but with _sIV, so an instance's Vector has no effect
            ' here; failures give an empty array and leave no exception record.
            Dim Rijndael As RijndaelManaged
            Dim NewKey() As Byte
            Dim DataReader As BinaryReader
            Dim DataRead() As Byte
            Dim Transform As ICryptoTransform
            Dim CStreamMemory, DecryptSource As MemoryStream
            Dim BytesRead, KeyLengthToUse As Integer
            Dim TrfCs As CryptoStream

            Try
                Rijndael = New RijndaelManaged
                NewKey = New Byte(KeyLen - 1) {}
                If NewKey.Length < Key.Length Then KeyLengthToUse = NewKey.Length Else KeyLengthToUse = Key.Length
                Copy(Key, NewKey, KeyLengthToUse)
                Rijndael.Key = NewKey
                Rijndael.IV = _sIV
                Transform = Rijndael.CreateDecryptor
                DecryptSource = New MemoryStream(Data)
                TrfCs = New CryptoStream(DecryptSource, Transform, CryptoStreamMode.Read)
                DataReader = New BinaryReader(TrfCs)
                DataRead = New Byte(15) {}
                BytesRead = DataRead.Length
                CStreamMemory = New MemoryStream
                Do While BytesRead = DataRead.Length
                    BytesRead = TrfCs.Read(DataRead, 0, DataRead.Length)
                    CStreamMemory.Write(DataRead, 0, BytesRead)
                Loop
                DecryptData = CStreamMemory.ToArray
                DecryptSource.Close()
                DecryptSource.Dispose()
                CStreamMemory.Close()
                CStreamMemory.Dispose()
                Rijndael.Clear()
            Catch ex As Exception
                DecryptData = New Byte() {}
            End Try
        End Function

        ''' <summary>Verschlüsselt die Daten in einem Byte-Array.</summary>
        ''' <param name="Data">Daten als Byte[].</param>
        ''' <param name="Key">Key als Byte[].</param>
        ''' <returns>Daten als Byte[].</returns>
        Public Shared Function EncryptData(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
            ' Counterpart of DecryptData using _sIV. Its output decrypts with DecryptData, or with
            ' an instance's Decrypt under the same key while that instance's Vector is unchanged.
            Dim TrfCs As CryptoStream
            Dim Transform As ICryptoTransform
            Dim KeyLengthToUse As Integer
            Dim NewKey() As Byte
            Dim EncryptedStream As MemoryStream

            Try
                Dim Rijndael As New RijndaelManaged
                NewKey = New Byte(KeyLen - 1) {}
                If NewKey.Length < Key.Length Then KeyLengthToUse = NewKey.Length Else KeyLengthToUse = Key.Length
                Copy(Key, NewKey, KeyLengthToUse)
                Rijndael.Key = NewKey
                Rijndael.IV = _sIV
                Transform = Rijndael.CreateEncryptor
                EncryptedStream = New MemoryStream()
                TrfCs = New CryptoStream(EncryptedStream, Transform, CryptoStreamMode.Write)
                TrfCs.Write(Data, 0, Data.Length)
                TrfCs.FlushFinalBlock()
                EncryptData = EncryptedStream.ToArray
                TrfCs.Close()
                EncryptedStream.Close()
                Rijndael.Clear()
            Catch ex As Exception
                EncryptData = New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Stretches or cuts HashCode to KeyLen bytes with the same repeat-and-truncate scheme as
        ''' MakeQuavitoKey; a Nothing HashCode fails on Length and returns an empty array.
        ''' </summary>
        Public Shared Function MakeKeyOfData(ByVal HashCode() As Byte, ByVal KeyLen As Integer) As Byte()
            Dim NewKey() As Byte

            Try

                Try
                    ' Lengths below 8, including 0 and negatives, fall back to 32, so the result
                    ' is at least 8 bytes unless the method fails.
                    If KeyLen < 8 Then KeyLen = QuavitoCrytography.KeyLen
                Catch ex As Exception
                    KeyLen = QuavitoCrytography.KeyLen
                End Try
                NewKey = New Byte(KeyLen - 1) {}
                ' An empty HashCode skips the fill, so the result is KeyLen bytes still at their
                ' initial zero values.
                If HashCode.Length > 0 Then
                    If HashCode.Length >= KeyLen Then
                        Copy(HashCode, NewKey, KeyLen)
                    Else
                        Dim Coped As Integer = 0
                        ' For an 8-byte HashCode and KeyLen 20, the passes copy 8, 8 and then the
                        ' remaining 4, ending with Coped at 20.
                        Do Until Coped >= KeyLen
                            If KeyLen - Coped > HashCode.Length Then
                                ConstrainedCopy(HashCode, 0, NewKey, Coped, HashCode.Length)
                                Coped = Coped + HashCode.Length
                            Else
                                ConstrainedCopy(HashCode, 0, NewKey, Coped, KeyLen - Coped)
                                Coped = Coped + (KeyLen - Coped)
                            End If
                        Loop
                    End If
                End If
                Return NewKey
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        Public Shared Function MakeKeyQuavito(ByVal Data As String) As Byte()
            Return MakeKeyQuavito(Data, KeyLen)
        End Function

        Public Shared Function MakeKeyQuavito(ByVal Data As String, ByVal KeyLen As Integer) As Byte()
            Dim HashCode As QuavitoHashCodes

            Try
                ' Values of 0 or below become 32, and MakeKeyOfData then lifts 1 to 7 to 32 as
                ' well: a request for 5 gives 32 bytes, and one for 16 gives 16.
                If KeyLen <= 0 Then KeyLen = QuavitoCrytography.KeyLen
                HashCode = New QuavitoHashCodes
                With HashCode
                    .DataToHashUCString = Data
                    .ComputeSHA1()
                    ' A hashing failure reported by QuavitoHashCodes returns an empty array and
                    ' records the exception nowhere.
                    If Not .HasException Then
                        Return MakeKeyOfData(.HashAsByteA, KeyLen)
                    Else : Return New Byte() {}
                    End If
                End With
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        Public Shared Function MakeKeyQuavito(ByVal Data() As Byte) As Byte()
            Return MakeKeyQuavito(Data, KeyLen)
        End Function

        Public Shared Function MakeKeyQuavito(ByVal Data() As Byte, ByVal KeyLen As Integer) As Byte()
            Dim HashCode As QuavitoHashCodes

            Try
                ' Only 0 is replaced here, yet negative and small values still end as 32 because
                ' MakeKeyOfData maps everything below 8 to 32.
                If KeyLen = 0 Then KeyLen = QuavitoCrytography.KeyLen
                HashCode = New QuavitoHashCodes
                With HashCode
                    .DataToHashByteA = Data
                    .ComputeSHA1()
                    If Not .HasException Then
                        Return MakeKeyOfData(.HashAsByteA, KeyLen)
                    Else : Return New Byte() {}
                    End If
                End With
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function

        Public Shared Function GetRndByte() As Byte
            Dim RndNum As New RNGCryptoServiceProvider
            Dim RndData(0) As Byte

            RndNum.GetBytes(RndData)
            Return RndData(0)
        End Function

        Public Shared Function GetRndUInt32() As UInt32
            Dim RndNum As New RNGCryptoServiceProvider
            Dim RndData(3) As Byte

            RndNum.GetBytes(RndData)
            ' BitConverter reads the four bytes in the machine's byte order; since every byte is
            ' random, each UInt32 value is equally likely either way.
            Return ToUInt32(RndData, 0)
        End Function

        Public Shared Function GetRndUInt64() As UInt64
            Dim RndNum As New RNGCryptoServiceProvider
            Dim RndData(7) As Byte

            RndNum.GetBytes(RndData)
            Return ToUInt64(RndData, 0)
        End Function

        Public Shared Function GetRndByteArray(ByVal NumberOfByte As Integer) As Byte()
            ' Rejects counts below 1 by throwing, unlike the encrypt and key methods, which report
            ' failure as an empty array.
            If NumberOfByte < 1 Then Throw New ArgumentOutOfRangeException("NumberOfByte", NumberOfByte, "Werte kleiner 1 sind nicht zulässig")
            Dim RndData() As Byte
            Dim RndNum As New RNGCryptoServiceProvider

            RndData = New Byte(NumberOfByte - 1) {}
            RndNum.GetBytes(RndData)
            Return RndData
        End Function

        ''' <summary>Generiert ein zufälliges Password</summary>
        ''' <param name="Length">Länge des Passworts.</param>
        ''' <returns>String mit neuem Password.</returns>
        Public Shared Function GetRndPwd(ByVal Length As Integer) As String
            Dim MaxNum(), PwdChar() As Byte
            Dim DataIndex As Integer

            ' Lengths below 1 fall back to an 8-character password.
            If Length < 1 Then Length = 8
            ' Draws ten random bytes for each wanted character; only bytes in the accepted code
            ' ranges below are kept, and every other byte is skipped.
            MaxNum = GetRndByteArray(Length * 10)
            PwdChar = New Byte(Length - 1) {}
            DataIndex = 0
            Do Until DataIndex > Length - 1
                For Each cb As Byte In MaxNum
                    Dim CBVal As Integer = cb
                    Select Case CBVal
                        ' The two Case lines accept 82 of the 256 byte values, all below 128, so
                        ' about 32 percent of the draws are kept.
                        Case 33, 35 To 38, 40 To 43 : PwdChar(DataIndex) = cb : DataIndex += 1
                        Case 47 To 57, 60 To 93, 97 To 123, 125 : PwdChar(DataIndex) = cb : DataIndex += 1
                    End Select
                    If DataIndex = Length Then Exit For
                Next
                ' Draws a fresh batch, and if the previous one ran out first, filling continues at
                ' DataIndex. With Length 8, 80 bytes yield about 26 usable ones on average, so one
                ' batch nearly always suffices.
                MaxNum = GetRndByteArray(Length * 10)
            Loop
            ' Every kept byte is below 128, so ASCIIEncoding turns each one into exactly one
            ' character and the string has Length characters.
            Return New ASCIIEncoding().GetString(PwdChar)
        End Function
    End Class
End Namespace
