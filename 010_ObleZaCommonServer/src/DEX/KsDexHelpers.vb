' Helpers for the client-server DEX exchange: they encrypt and decrypt message payloads under a
' byte key, check them against an encrypted SHA-1 checksum, look up status texts by return code,
' and read or write binary files whole or at an offset. EncryptData and DecryptData form a pair.
' EncryptData hashes the plaintext, stores the encrypted hash in HashToValidate, sets DataCryption
' to DexCrpyt_Standard and replaces RawDataB64 with the ciphertext. DecryptData requires that tag,
' decrypts both values and writes the plaintext back only when the hashes match. The User and
' String overloads Base64-decode the key and forward to the Byte() overloads.
Imports ObleZa.Common.Server.Security

Namespace DEX
''' <summary>
''' Hilfsfunktion zum ver- und entschlüsseln innerhalb den Cleint-Sever-DEX
''' </summary>
Public Class KsDexHelpers

#Region "Private Inits"

    ''' <summary>
    ''' EncryptData writes this tag into DataCryption and DecryptData accepts no other, so changing
    ''' it breaks decryption of messages tagged with the old value.
    ''' </summary>
    Public Const DexCrpyt_Standard As String = "DexStandardCrpyt_01"

#End Region

#Region "Public Methods/Functions"

    Public Shared Function GetDexStatusMsg(ByVal ReturnCode As Integer) As String
        Try
            ' The resource key is "Dex" plus the code padded to three digits, e.g. 7 -> "Dex007",
            ' 123 -> "Dex123".
            Dim Msg As String = My.Resources.ResourceManager.GetString("Dex" & ReturnCode.ToString("000"))
            If Msg Is Nothing Then Return "Keine Fehlermeldung zum Code """ & ReturnCode.ToString() & """ vorhanden"
            Return Msg
        Catch mex As System.Resources.MissingManifestResourceException
            Return "Keine Fehlermeldung zum Code """ & ReturnCode.ToString() & """ vorhanden"
        Catch ex As Exception
            ' Any other failure yields an empty string, which callers can tell apart from the "no
            ' message" text.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' ANY-Functions
    ''' Prüft, ob die übergebenen Schlüssel das erfolgreiche Ver- und Entschlüsseln der Nachricht ermöglicht.
    ''' Dies ist eine 1:1-Prüfung, kein 2:Nx-Check!
    ''' </summary>
    Public Shared Function CheckCryptionIsOk(ByVal UserPwd As String, ByVal DataObj As KsDexMessageBase) As Boolean
        ' Nothing catches the Base64 decoding here, so a null or malformed password throws out of
        ' this overload.
        Return CheckCryptionIsOk(Convert.FromBase64String(UserPwd), DataObj)
    End Function

    Public Shared Function CheckCryptionIsOk(ByVal User As IKsDexUser, ByVal DataObj As KsDexMessageBase) As Boolean
        Return CheckCryptionIsOk(Convert.FromBase64String(User.UserPwd), DataObj)
    End Function

    ''' <summary>
    ''' Only checks the message and never changes DataObj; the ciphertext comes from DataBinary, not
    ''' RawDataB64.
    ''' </summary>
    Public Shared Function CheckCryptionIsOk(ByVal Key As Byte(), ByVal DataObj As KsDexMessageBase) As Boolean
        Try
            ' Overwritten by the hash comparison below; any exception returns False instead.
            CheckCryptionIsOk = True

            Dim RawDataBase64 As Byte() = DataObj.DataBinary

            ' Prüfung 1: Checksumme Ok
            Dim HashCodesClnt As New KsSvrHashCodes()
            HashCodesClnt.DataToHashByteA = Security.KsSvrCrypt.DecryptData(RawDataBase64, Key)
            HashCodesClnt.ComputeSHA1()
            ' The stored hash is decrypted with the same key, and both hashes are compared as
            ' Base64 strings.
            Dim HashCodeDataNew As String = Convert.ToBase64String(Security.KsSvrCrypt.DecryptData(Convert.FromBase64String(DataObj.HashToValidate), Key))
            CheckCryptionIsOk = HashCodesClnt.HashAsBase64.Equals(HashCodeDataNew)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function EncryptData(ByVal User As IKsDexUser, ByVal DataObj As KsDexMessageBase) As Boolean
        Return EncryptData(Convert.FromBase64String(User.UserPwd), DataObj)
    End Function

    Public Shared Function EncryptData(ByVal UserPwd As String, ByVal DataObj As KsDexMessageBase) As Boolean
        Try
            Return EncryptData(Convert.FromBase64String(UserPwd), DataObj)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Order matters: the hash must be taken from the plaintext before step 4 replaces RawDataB64
    ''' with ciphertext, because DecryptData recomputes it from the decrypted payload.
    ''' </summary>
    Public Shared Function EncryptData(ByVal Key As Byte(), ByVal DataObj As KsDexMessageBase) As Boolean
        Try
            EncryptData = True

            ' Verschlüsselung der Nutzdaten


            ' Schritt 1: Bildung der Checksumme
            Dim HashCodes As New KsSvrHashCodes()
            ' RawDataB64 must hold Base64 plaintext on entry; invalid Base64 throws and ends in
            ' the Catch with False.
            HashCodes.DataToHashByteA = Convert.FromBase64String(DataObj.RawDataB64)
            HashCodes.ComputeSHA1()
            ' When hashing fails, the method returns before touching DataObj, so the message stays
            ' unencrypted.
            If HashCodes.HasException Then
                'Exception im Hashen
                Return False
            Else
                '   SChritt 2: Verschlüsseln der Hashcodes
                DataObj.HashToValidate = Convert.ToBase64String(Security.KsSvrCrypt.EncryptData(HashCodes.HashAsByteA, Key))
            End If
            '   Schritt 3: Codierung anpassen
            DataObj.DataCryption = KsDexHelpers.DexCrpyt_Standard
            ' ... und Schritt 4: Verschlüsselung durchführen
            DataObj.RawDataB64 = Convert.ToBase64String(Security.KsSvrCrypt.EncryptData(Convert.FromBase64String(DataObj.RawDataB64), Key))
        Catch ex As Exception
            ' An exception after HashToValidate or DataCryption was set can leave DataObj partly
            ' updated.
            Return False
        End Try
    End Function

    Public Shared Function DecryptData(ByVal User As IKsDexUser, ByVal DataObj As KsDexMessageBase) As Boolean
        Return DecryptData(Convert.FromBase64String(User.UserPwd), DataObj)
    End Function

    Public Shared Function DecryptData(ByVal UserPwd As String, ByVal DataObj As KsDexMessageBase) As Boolean
        Try
            Return DecryptData(Convert.FromBase64String(UserPwd), DataObj)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reverses EncryptData and returns True only when the decrypted payload hashes to the
    ''' decrypted HashToValidate.
    ''' </summary>
    Public Shared Function DecryptData(ByVal Key As Byte(), ByVal DataObj As KsDexMessageBase) As Boolean
        Try
            DecryptData = True

            ' Prüfung 0: DataCryption 
            If Not DataObj.DataCryption.Equals(KsDexHelpers.DexCrpyt_Standard) Then
                ' Rejects every other tag, including the empty one set after a successful decrypt,
                ' so a message is never decrypted twice.
                Return False
            End If

            ' Prüfung 1: Checksumme Ok

            Dim RawDataBase64 As Byte() = Convert.FromBase64String(DataObj.RawDataB64)

            Dim HashCodesClnt As New KsSvrHashCodes()
            ' The plaintext is kept in a local so that it can be hashed and, only if valid,
            ' written back.
            Dim RawDataPlain As Byte() = Security.KsSvrCrypt.DecryptData(RawDataBase64, Key)
            HashCodesClnt.DataToHashByteA = RawDataPlain
            HashCodesClnt.ComputeSHA1()
            Dim HashCodeDataNew As String = Convert.ToBase64String(Security.KsSvrCrypt.DecryptData(Convert.FromBase64String(DataObj.HashToValidate), Key))

            If HashCodesClnt.HashAsBase64.Equals(HashCodeDataNew) Then
                ' Ergebnis kopieren
                DataObj.RawDataB64 = Convert.ToBase64String(RawDataPlain)
                ' Clearing the tag marks DataObj as plaintext for later calls.
                DataObj.DataCryption = String.Empty
            Else
                ' On a mismatch DataObj keeps its ciphertext and tag.
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file; IsOk reports success, and failures return an empty array rather than
    ''' throwing.
    ''' </summary>
    Public Shared Function ReadFileBin(ByVal FileNamePath As String, ByRef IsOk As Boolean) As Byte()
        Try
            IsOk = True
            Dim FI As System.IO.FileInfo = Nothing
            Dim FS As System.IO.FileStream = Nothing
            ReadFileBin = New Byte() {}
            Try
                FI = New System.IO.FileInfo(FileNamePath)
                If FI.Exists Then
                    ' The file is opened for reading only and shares read and write access with
                    ' other handles.
                    FS = New System.IO.FileStream(FileNamePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                    ' Laden der Datei, ggf. MemoryStream anlegen (kann auch resigned, expandiert werden)
                    Dim MS As New System.IO.MemoryStream()
                    ' The file is copied in 2048-byte chunks, and the loop ends on the first short
                    ' read, e.g. a 5000-byte file reads 2048, 2048, then 904.
                    Dim Buffer As Byte() = New Byte(2047) {}
                    Dim Temp As Integer = 0
                    Do
                        Temp = FS.Read(Buffer, 0, Buffer.Length)
                        MS.Write(Buffer, 0, Temp)
                    Loop While Temp >= Buffer.Length
                    ReadFileBin = MS.ToArray
                    MS.Close()
                Else
                    IsOk = False
                    ReadFileBin = New Byte() {}
                End If
            Catch iox As Exception
                IsOk = False
                ReadFileBin = New Byte() {}
            Finally
                ' The stream is closed on every path, including failures inside the read loop.
                If FS IsNot Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try
        Catch ex As Exception
            IsOk = False
            ReadFileBin = New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Reads an inclusive byte range From..UpTo with a single Read call; IsOk reports failure and
    ''' the result is then empty.
    ''' </summary>
    Public Shared Function ReadFileBin(ByVal FileNamePath As String, ByVal From As Long, ByVal UpTo As Long, ByRef IsOk As Boolean) As Byte()
        Try
            IsOk = True
            Dim FI As System.IO.FileInfo = Nothing
            Dim FS As System.IO.FileStream = Nothing
            ReadFileBin = New Byte() {}
            Dim ByteSum As Integer = 0
            Try
                ' Converting the Long difference to Integer throws when out of range, which is why
                ' this has its own Try.
                ByteSum = UpTo - From
            Catch ioe As Exception
                IsOk = False
                ReadFileBin = New Byte() {}
                Exit Function
            End Try
            Try
                FI = New System.IO.FileInfo(FileNamePath)
                If FI.Exists Then
                    FS = New System.IO.FileStream(FileNamePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                    ' Laden der Datei, ggf. MemoryStream anlegen (kann auch resigned, expandiert werden)
                    Dim MS As New System.IO.MemoryStream()
                    ' Byte(ByteSum) allocates ByteSum+1 bytes, so both ends are included:
                    ' From=100, UpTo=199 gives 100 bytes.
                    Dim Buffer As Byte() = New Byte(ByteSum) {}
                    Dim Temp As Integer = 0
                    ' A negative From throws from the Position setter and ends in the Catch with
                    ' IsOk False.
                    FS.Position = From
                    Temp = FS.Read(Buffer, 0, Buffer.Length)
                    ' Only the bytes actually read are kept, e.g. a 150-byte file with From=100,
                    ' UpTo=199 yields 50 bytes.
                    MS.Write(Buffer, 0, Temp)
                    ReadFileBin = MS.ToArray
                    MS.Close()
                Else
                    IsOk = False
                    ReadFileBin = New Byte() {}
                End If
            Catch iox As Exception
                IsOk = False
                ReadFileBin = New Byte() {}
            Finally
                If FS IsNot Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try
        Catch ex As Exception
            IsOk = False
            ReadFileBin = New Byte() {}
        End Try
    End Function

    Public Shared Function WriteFileBin(ByVal FileNamePath As String, ByVal Append As Boolean, ByVal Data As Byte()) As Boolean
        ' Wraps the array so that both overloads share one copy loop.
        Return WriteFileBin(FileNamePath, Append, New System.IO.MemoryStream(Data))
    End Function

    ''' <summary>
    ''' An existing file is appended to or truncated, depending on Append; a missing one is created.
    ''' </summary>
    Public Shared Function WriteFileBin(ByVal FileNamePath As String, ByVal Append As Boolean, ByVal MS As System.IO.MemoryStream) As Boolean
        Try
            WriteFileBin = True
            Dim FI As System.IO.FileInfo = Nothing
            Dim FS As System.IO.FileStream = Nothing
            Try
                FI = New System.IO.FileInfo(FileNamePath)
                If FI.Exists Then
                    If Append Then
                        FS = New System.IO.FileStream(FileNamePath, IO.FileMode.Append)
                    Else
                        FS = New System.IO.FileStream(FileNamePath, IO.FileMode.Truncate)
                    End If
                Else
                    FS = New System.IO.FileStream(FileNamePath, IO.FileMode.Create)
                End If

                Dim Buffer As Byte() = New Byte(2047) {}
                Dim Temp As Integer = 0
                ' Rewinding makes the whole stream get written, whatever position the caller left
                ' it at.
                MS.Position = 0
                Do
                    Temp = MS.Read(Buffer, 0, Buffer.Length)
                    FS.Write(Buffer, 0, Temp)
                Loop While Temp >= Buffer.Length
                FS.Flush()
                ' The caller's stream is closed here and cannot be reused afterwards.
                MS.Close()
            Catch iox As Exception
                WriteFileBin = False
            Finally
                If FS IsNot Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared Function WriteFileBin(ByVal FileNamePath As String, ByVal From As Long, ByVal Data As Byte()) As Boolean
        Return WriteFileBin(FileNamePath, From, New System.IO.MemoryStream(Data))
    End Function

    ''' <summary>
    ''' Overwrites bytes starting at From and leaves the rest intact, e.g. 100 bytes at From=200 in
    ''' a 1000-byte file replace offsets 200..299 and the length stays 1000.
    ''' </summary>
    Public Shared Function WriteFileBin(ByVal FileNamePath As String, ByVal From As Long, ByVal MS As System.IO.MemoryStream) As Boolean
        Try
            WriteFileBin = True
            Dim FI As System.IO.FileInfo = Nothing
            Dim FS As System.IO.FileStream = Nothing
            Try
                FI = New System.IO.FileInfo(FileNamePath)
                ' OpenOrCreate keeps existing content, unlike the Truncate and Create modes used
                ' by the Append overload.
                FS = New System.IO.FileStream(FileNamePath, IO.FileMode.OpenOrCreate)

                ' A 65535-byte buffer is used, so most chunk writes take a single pass.
                Dim Buffer As Byte() = New Byte(65534) {}
                Dim Temp As Integer = 0
                MS.Position = 0
                FS.Position = From
                Do
                    Temp = MS.Read(Buffer, 0, Buffer.Length)
                    FS.Write(Buffer, 0, Temp)
                Loop While Temp >= Buffer.Length
                FS.Flush()
                MS.Close()
            Catch iox As Exception
                WriteFileBin = False
            Finally
                If FS IsNot Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
End Namespace
