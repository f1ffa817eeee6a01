Imports System.Buffer
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System

Namespace Security
  Public NotInheritable Class KsCryption
    Private Const KeyLen As Integer = 32
    Private _LastExcept As Exception
    Private _IV As Byte() = {&H5, &H4E, &H62, &H62, &H14, &H9D, &HF3, &H23, &HAE, &H2, &H12, &H5F, &H90, &H76, &HA9, &HC5}
    Private _Key As Byte()
    Private Shared _sIV As Byte() = {&H5, &H4E, &H62, &H62, &H14, &H9D, &HF3, &H23, &HAE, &H2, &H12, &H5F, &H90, &H76, &HA9, &HC5}

    Public Sub New()

    End Sub


    Public Sub New(ByVal InitialKey As Byte())
      Me.KeyBinary = InitialKey
    End Sub

    Public Sub New(ByVal InitialKey() As Byte, ByVal InitialVector() As Byte)
      Me.KeyBinary = InitialKey
      Me.Vector = InitialVector
    End Sub

    Public Shadows Function Encrypt(ByVal Data As String) As Byte()
      Try
        _LastExcept = Nothing
        Return _EncryptData(New System.Text.UnicodeEncoding().GetBytes(Data), Me._Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try

    End Function

    Public Shadows Function Encrypt(ByVal Data() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _EncryptData(Data, Me._Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Encrypt(ByVal Data As MemoryStream) As Byte()
      Try
        _LastExcept = Nothing
        Return _EncryptData(Data.ToArray, Me._Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try

    End Function

    Public Shadows Function Encrypt(ByVal Data As String, ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _EncryptData(New System.Text.UnicodeEncoding().GetBytes(Data), Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try

    End Function

    Public Shadows Function Encrypt(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _EncryptData(Data, Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Encrypt(ByVal Data As MemoryStream, ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _EncryptData(Data.ToArray, Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Private Function _EncryptData(ByVal Data As Byte(), ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Dim DesaltKey As Byte()
        Dim SaltedInitVector As Byte()
        Dim DesaltKeyLen As Integer


        'Erzeugen einer aktuellen Verschlüsselungsklasse
        Dim oRM As New RijndaelManaged

        'Suche den längsten der beinden Schlüssel
        'da das Array aber verkürzt werden kann (nicht gesalzener Key oder default IV)
        'wird stattdessen  der Umfang des kürzesten Arrays verwendet
        'weitere Details entsprechen der Funktion DecryptData!!
        'Leeres Array in Länge des normalen Keys (kann 256-bit potentiell  aber nicht fassen)
        DesaltKey = New Byte(oRM.Key.Length - 1) {}
        'Aktuellen normalen IV holen (kann 128-bit potentiell  aber nicht fassen)
        SaltedInitVector = Me._IV

        'nun über die Länge  des kürzesten Key/IV Satzes Schleifen
        If (DesaltKey.Length < Key.Length) Then
          DesaltKeyLen = DesaltKey.Length
        Else
          DesaltKeyLen = Key.Length
        End If

        Array.Copy(Key, DesaltKey, DesaltKeyLen)

        'In die Entschlüsselungsklasse schieben
        oRM.Key = DesaltKey
        oRM.IV = SaltedInitVector

        'Verschlüsselungsklasse erzeugen
        Dim oICT As ICryptoTransform = oRM.CreateEncryptor()

        'Stream für die verschlüsselten Daten bereitstellen
        Dim oStream As New MemoryStream
        Dim oCS As New CryptoStream(oStream, oICT, CryptoStreamMode.Write)

        'Verschlüsselter Text in Stream schreiben
        oCS.Write(Data, 0, Data.Length)
        oCS.FlushFinalBlock()

        'holen des verschlüsselten Streams und zurück als Bytefeld
        _EncryptData = oStream.ToArray()

        'aufräumen!
        oCS.Close()
        oStream.Close()
        oRM.Clear()
      Catch ex As Exception
        'Im Fehlerfall leeres Byte-Array zurückliefern
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    'Die folgende Methode entschlüsselt Zeichenketten die mit EncryptData verschlüsselt wurden.(mit demselben key)


    Public Shadows Function Decrypt(ByVal Data As String) As Byte()
      Try
        _LastExcept = Nothing
        Return _DecryptData(New System.Text.UnicodeEncoding().GetBytes(Data), Me._Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Decrypt(ByVal Data() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _DecryptData(Data, Me._Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Decrypt(ByVal Data As MemoryStream) As Byte()
      Try
        _LastExcept = Nothing
        Return _DecryptData(Data.ToArray, Me._Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Decrypt(ByVal Data As String, ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _DecryptData(New System.Text.UnicodeEncoding().GetBytes(Data), Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Decrypt(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _DecryptData(Data, Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Shadows Function Decrypt(ByVal Data As MemoryStream, ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        Return _DecryptData(Data.ToArray, Key)
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Private Function _DecryptData(ByVal Data As Byte(), ByVal Key() As Byte) As Byte()
      Try
        _LastExcept = Nothing
        'notwendige Variablen deklarieren
        Dim DesaltKey As Byte()
        Dim SaltedInitVector As Byte()
        Dim DesaltKeyLen As Integer


        'Erzeugen einer aktuellen Entschlüsselungsklasse
        Dim oRM As New RijndaelManaged

        'Leeres Array in Länge des normalen Keys (kann 256-bit potentiell aber nicht fassen)
        DesaltKey = New Byte(oRM.Key.Length - 1) {}
        'Aktuellen normalen IV holen (kann 128-bit potentiell aber nicht fassen)
        SaltedInitVector = Me._IV

        'nun über die Länge  des kürzesten Key/IV Satzes Schleifen
        If (DesaltKey.Length < Key.Length) Then
          DesaltKeyLen = DesaltKey.Length
        Else
          DesaltKeyLen = Key.Length
        End If

        Array.Copy(Key, DesaltKey, DesaltKeyLen)

        'In die Entschlüsselungsklasse schieben
        oRM.Key = DesaltKey 'Key
        oRM.IV = SaltedInitVector 'IV

        'Erzeugen des Entschlüsselers
        Dim oICT As ICryptoTransform = oRM.CreateDecryptor(oRM.Key, oRM.IV)
        'Stream für die entschlüsselten Daten bereitstellen
        Dim oStream As New MemoryStream(Data)
        Dim oCS As New CryptoStream(oStream, oICT, CryptoStreamMode.Read)
        Dim oSR As New BinaryReader(oCS)

        'Variablen deklarieren
        Dim Text(15) As Byte
        Dim ByteCount As Integer = Text.Length

        Dim Block As MemoryStream = New MemoryStream

        'Entschlüsselte Daten in ein Memorystream und ins Binärarray schieben
        While (ByteCount = Text.Length)
          ByteCount = oCS.Read(Text, 0, Text.Length)
          Block.Write(Text, 0, ByteCount)
        End While

        _DecryptData = Block.ToArray()


        'ggf. streams entsorgen
        oStream.Close()
        oStream.Dispose()

        Block.Close()
        Block.Dispose()

        'Zum Schluss aufräumen
        oRM.Clear()
      Catch ex As Exception
        _DecryptData = New Byte() {}
        Me._LastExcept = ex
      End Try
    End Function

    Public Function KsMakeKey(ByVal Data As String) As Byte()
      Return KsCryption.KsMakeKeyS(Data, KeyLen)
    End Function

    Public Function KsMakeKey(ByVal Data As String, ByVal KeyLen As Integer) As Byte()
      Try
        _LastExcept = Nothing
        If KeyLen = 0 Then KeyLen = KsCryption.KeyLen
        Dim KsHash1 As New KsHashing
        With KsHash1
          Dim SHA1Key As String = KsHash1.GetSHA1Hash(New System.Text.UnicodeEncoding().GetBytes(Data))
          If Not String.IsNullOrEmpty(SHA1Key) Then
            Dim as256BitKey As Byte() = New Byte(0 To KeyLen - 1) {}
            Dim as160BitKey As Byte() = Convert.FromBase64String(SHA1Key)
            If as160BitKey.Length >= KeyLen Then
              Array.Copy(as160BitKey, as256BitKey, KeyLen) ' quick'n dirty
            Else
              Dim iR As Integer = 0
              Dim iV As Integer = 0
              'Organisiere Rest des 256 bit Keys entsprechend dem verfügbaren 160-bit Key
              While (iR < KeyLen)
                If (KeyLen - iR) > as160BitKey.Length Then
                  Array.ConstrainedCopy(as160BitKey, 0, as256BitKey, iR, as160BitKey.Length)
                  iR += as160BitKey.Length
                Else
                  Array.ConstrainedCopy(as160BitKey, 0, as256BitKey, iR, KeyLen - iR)
                  iR += KeyLen - iR
                End If
              End While

            End If
            Return as256BitKey
          Else
            Throw New ApplicationException("SHA1-Hash failed")
          End If
        End With
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try

    End Function

    Public Function KsMakeKey(ByVal Data() As Byte) As Byte()
      Return KsCryption.KsMakeKeyS(Data, KeyLen)
    End Function

    Public Function KsMakeKey(ByVal Data() As Byte, ByVal KeyLen As Integer) As Byte()
      Try
        _LastExcept = Nothing
        If KeyLen = 0 Then KeyLen = KsCryption.KeyLen
        Dim KsHash1 As New KsHashing
        With KsHash1
          Dim SHA1Key As String = KsHash1.GetSHA1Hash(Data)
          If Not String.IsNullOrEmpty(SHA1Key) Then
            Dim as256BitKey As Byte() = New Byte(0 To KeyLen - 1) {}
            Dim as160BitKey As Byte() = Convert.FromBase64String(SHA1Key)
            If as160BitKey.Length >= KeyLen Then
              Array.Copy(as160BitKey, as256BitKey, KeyLen) ' quick'n dirty
            Else
              Dim iR As Integer = 0
              Dim iV As Integer = 0
              'Organisiere Rest des 256 bit Keys entsprechend dem verfügbaren 160-bit Key
              While (iR < KeyLen)
                If (KeyLen - iR) > as160BitKey.Length Then
                  Array.ConstrainedCopy(as160BitKey, 0, as256BitKey, iR, as160BitKey.Length)
                  iR += as160BitKey.Length
                Else
                  Array.ConstrainedCopy(as160BitKey, 0, as256BitKey, iR, KeyLen - iR)
                  iR += KeyLen - iR
                End If
              End While

            End If
            Return as256BitKey
          Else
            Throw New ApplicationException("SHA1-Hash failed")
          End If
        End With
      Catch ex As Exception
        Me._LastExcept = ex
        Return New Byte() {}
      End Try
    End Function

    Public Property Vector() As Byte()
      Get
        Return Me._IV
      End Get
      Set(ByVal value As Byte())
        If value Is Nothing OrElse value.Length <= 0 Then
          'Standard Vector
          Me._IV = New Byte() {&H5, &H4E, &H62, &H37, &H13, &H9E, &HFD, &H2D, &HB8, &H2, &H0, &H2D, &HAE, &HDA, &HA9, &HC5}
        ElseIf value.Length <= Me._IV.Length Then
          Array.Copy(value, Me._IV, value.Length)
        Else
          Array.Copy(value, Me._IV, Me._IV.Length)
        End If
      End Set
    End Property

    Public Property KeyBinary() As Byte()
      Get
        If Me._Key Is Nothing Then
          Return New Byte() {}
        Else
          Return Me._Key
        End If
      End Get
      Set(ByVal value As Byte())
        If (value Is Nothing OrElse value.Length <= 0) Then
          Me._Key = Nothing
        Else
          Me._Key = New Byte(0 To KeyLen - 1) {}
          If value.Length <= KeyLen Then
            Array.Copy(value, Me._Key, value.Length)
          Else
            Array.Copy(value, Me._Key, KeyLen)
          End If
        End If
      End Set
    End Property


    Public ReadOnly Property LastException() As Exception
      Get
        Return Me._LastExcept
      End Get
    End Property

    Public ReadOnly Property HasException() As Boolean
      Get
        Return Not Me._LastExcept Is Nothing
      End Get
    End Property

    Public Shared Function CryptData(ByVal DataUTF8 As String, ByVal KeyUTF8 As String, ByVal Encrypt As Boolean) As String
      Return CryptData(DataUTF8, KeyUTF8, False, Encrypt, False)
    End Function
    Public Shared Function CryptData(ByVal DataUTF8 As String, ByVal KeyUTF8 As String, ByVal Encrypt As Boolean, ByVal ResultAsBase64 As Boolean) As String
      Return CryptData(DataUTF8, KeyUTF8, False, Encrypt, ResultAsBase64)
    End Function
    Public Shared Function CryptData(ByVal DataUTF8 As String, ByVal KeyUTF8 As String, ByVal KeyIsBase64 As Boolean, ByVal Encrypt As Boolean, ByVal ResultAsBase64 As Boolean) As String
      Try
        Dim TempUTF8 As New System.Text.UTF8Encoding
        Dim PlainData As Byte()
        If Encrypt Then
          PlainData = TempUTF8.GetBytes(DataUTF8)
        Else
          PlainData = Convert.FromBase64String(DataUTF8)
        End If
        Dim KeySrc As Byte()
        If KeyIsBase64 Then
          ' Daten von Base64 nach Byte-Array umsetzen
          KeySrc = Convert.FromBase64String(KeyUTF8)
          'Prüfen der Länge des Keys.
          'Entweder 32 Bytes (256Bit) oder die Anzahl, die Encrypt bereitstellt.
          '(Sonst wird die Bytefolge ab dem 17. Byte abgehackt)
          If KeySrc.Length <> KeyLen Then
            KeySrc = KsMakeKeyS(KeySrc, KeyLen)
          End If
        Else
          KeySrc = KsMakeKeyS(KeyUTF8) 'wird von UTF8 in Base64 umgesetzt
        End If
        'Prüfen, ob ChryptData entschlüsseln oder verschlüsseln soll
        If Encrypt Then
          'Ergebnis des Verschlüsselungsalgorithmus
          Return Convert.ToBase64String(EncryptData(PlainData, KeySrc))
        Else
          'Ergebnis des Entschlüsselungsalgorithmus
          If ResultAsBase64 Then
            Return Convert.ToBase64String(DecryptData(PlainData, KeySrc))
          Else
            Return TempUTF8.GetString(DecryptData(PlainData, KeySrc))
          End If
        End If
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    Public Shared Function CryptData(ByVal DataUTF8 As String, ByVal DataIsBase64 As Boolean, ByVal KeyUTF8 As String, ByVal Encrypt As Boolean) As String
      Return CryptData(DataUTF8, DataIsBase64, KeyUTF8, False, Encrypt, False)
    End Function
    Public Shared Function CryptData(ByVal DataUTF8 As String, ByVal DataIsBase64 As Boolean, ByVal KeyUTF8 As String, ByVal Encrypt As Boolean, ByVal ResultAsBase64 As Boolean) As String
      Return CryptData(DataUTF8, DataIsBase64, KeyUTF8, False, Encrypt, ResultAsBase64)
    End Function
    Public Shared Function CryptData(ByVal DataUTF8 As String, ByVal DataIsBase64 As Boolean, ByVal KeyUTF8 As String, ByVal KeyIsBase64 As Boolean, ByVal Encrypt As Boolean, ByVal ResultAsBase64 As Boolean) As String
      Try
        Dim TempUTF8 As New System.Text.UTF8Encoding
        Dim PlainData() As Byte
        If DataIsBase64 Then
          ' Daten von Base64 nach Byte-Array umsetzen
          PlainData = Convert.FromBase64String(DataUTF8)
        Else
          PlainData = TempUTF8.GetBytes(DataUTF8)
        End If
        ' nun Key behandeln wie bei Source = Base64
        Dim KeySrc As Byte()
        If KeyIsBase64 Then
          ' Daten von Base64 nach Byte-Array umsetzen
          KeySrc = Convert.FromBase64String(KeyUTF8)
          'Prüfen der Länge des Keys.
          'Entweder 32 Bytes (256Bit) oder die Anzahl, die Encrypt bereitstellt.
          '(Sonst wird die Bytefolge ab dem 17. Byte abgehackt)
          If KeySrc.Length <> KeyLen Then
            KeySrc = KsMakeKeyS(KeySrc, KeyLen)
          End If
        Else
          KeySrc = KsMakeKeyS(KeyUTF8) 'wird von UTF8 in Base64 umgesetzt
        End If
        'Prüfen, ob ChryptData entschlüsseln oder verschlüsseln soll
        If Encrypt Then
          'Ergebnis des Verschlüsselungsalgorithmus
          Return Convert.ToBase64String(EncryptData(PlainData, KeySrc))
        Else
          'Ergebnis des Entschlüsselungsalgorithmus
          If ResultAsBase64 Then
            Return Convert.ToBase64String(DecryptData(PlainData, KeySrc))
          Else
            Return TempUTF8.GetString(DecryptData(PlainData, KeySrc))
          End If
        End If
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function


    Public Shared Function CryptData(ByVal Data() As Byte, ByVal Key() As Byte, ByVal Encrypt As Boolean) As Byte()
      Try
        'Abfrage was geschehen soll
        If Encrypt Then
          Return EncryptData(Data, Key)
        Else
          Return DecryptData(Data, Key)
        End If
      Catch ex As Exception
        'Im Fehlerfall leeres Byte-Array zurückliefern
        Return New Byte() {}
      End Try
    End Function


    Private Shared Function DecryptData(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
      Try
        'notwendige Variablen deklarieren
        Dim DesaltKey As Byte()
        Dim DesaltKeyLen As Integer


        'Erzeugen einer aktuellen Entschlüsselungsklasse
        Dim oRM As New RijndaelManaged

        'Leeres Array in Länge des normalen Keys (kann 256-bit potentiell aber nicht fassen)
        DesaltKey = New Byte(oRM.Key.Length - 1) {}

        'nun über die Länge  des kürzesten Key/IV Satzes Schleifen
        If (DesaltKey.Length < Key.Length) Then
          DesaltKeyLen = DesaltKey.Length
        Else
          DesaltKeyLen = Key.Length
        End If

        Array.Copy(Key, DesaltKey, DesaltKeyLen)

        'In die Entschlüsselungsklasse schieben
        oRM.Key = DesaltKey 'Key
        oRM.IV = _sIV 'IV

        'Erzeugen des Entschlüsselers
        Dim oICT As ICryptoTransform = oRM.CreateDecryptor()
        'Stream für die entschlüsselten Daten bereitstellen
        Dim oStream As New MemoryStream(Data)
        Dim oCS As New CryptoStream(oStream, oICT, CryptoStreamMode.Read)
        Dim oSR As New BinaryReader(oCS)

        'Variablen deklarieren
        Dim Text(15) As Byte
        Dim ByteCount As Integer = Text.Length

        Dim Block As MemoryStream = New MemoryStream

        'Entschlüsselte Daten in ein Memorystream und ins Binärarray schieben
        While (ByteCount = Text.Length)
          ByteCount = oCS.Read(Text, 0, Text.Length)
          Block.Write(Text, 0, ByteCount)
        End While

        DecryptData = Block.ToArray()


        'ggf. streams entsorgen
        oStream.Close()
        oStream.Dispose()

        Block.Close()
        Block.Dispose()

        'Zum Schluss aufräumen
        oRM.Clear()
      Catch ex As Exception
        Return New Byte() {}
      End Try
    End Function

    Private Shared Function EncryptData(ByVal Data() As Byte, ByVal Key() As Byte) As Byte()
      Try
        Dim DesaltKeyLen As Integer
        'Erzeugen einer aktuellen Verschlüsselungsklasse
        Dim oRM As New RijndaelManaged
        Dim DesaltKey As Byte() = New Byte(oRM.Key.Length - 1) {}

        'Suche den längsten der beinden Schlüssel
        'da das Array aber verkürzt werden kann (nicht gesalzener Key oder default IV)
        'wird stattdessen  der Umfang des kürzesten Arrays verwendet
        'weitere Details entsprechen der Funktion DecryptData!!
        'Leeres Array in Länge des normalen Keys (kann 256-bit potentiell  aber nicht fassen)

        If (DesaltKey.Length < Key.Length) Then
          DesaltKeyLen = DesaltKey.Length
        Else
          DesaltKeyLen = Key.Length
        End If

        Array.Copy(Key, DesaltKey, DesaltKeyLen)

        'In die Entschlüsselungsklasse schieben
        oRM.Key = DesaltKey
        oRM.IV = _sIV

        'Verschlüsselungsklasse erzeugen
        Dim oICT As ICryptoTransform = oRM.CreateEncryptor()

        'Stream für die verschlüsselten Daten bereitstellen
        Dim oStream As New MemoryStream
        Dim oCS As New CryptoStream(oStream, oICT, CryptoStreamMode.Write)

        'Verschlüsselter Text in Stream schreiben
        oCS.Write(Data, 0, Data.Length)
        oCS.FlushFinalBlock()

        'holen des verschlüsselten Streams und zurück als Bytefeld
        EncryptData = oStream.ToArray()

        'aufräumen!
        oCS.Close()
        oStream.Close()
        oRM.Clear()
      Catch ex As Exception
        Return New Byte() {}
      End Try
    End Function

    Public Shared Function KsSvrMakeKeyOfData(ByVal HashCode() As Byte, ByVal KeyLen As Integer) As Byte()
      Try
        Try
          'Mindestlänge des Keys prüfen (min. 8 Bytes)
          If (KeyLen < 8) Then KeyLen = KsCryption.KeyLen
        Catch ex As Exception
          'Key length validation failed - use default
          KeyLen = KsCryption.KeyLen
        End Try
        Dim DataKey(0 To KeyLen - 1) As Byte
        If (HashCode.Length > 0) Then
          If (HashCode.Length >= KeyLen) Then
            Array.Copy(HashCode, DataKey, KeyLen) ' quick'n dirty
          Else
            Dim iR As Integer = 0
            Dim iV As Integer = 0
            'compile rest part of target key from available 160-bit column
            While (iR < KeyLen)
              If (KeyLen - iR) > HashCode.Length Then
                Array.ConstrainedCopy(HashCode, 0, DataKey, iR, HashCode.Length)
                iR += HashCode.Length
              Else
                Array.ConstrainedCopy(HashCode, 0, DataKey, iR, KeyLen - iR)
                iR += KeyLen - iR
              End If
            End While
          End If
        End If
        Return DataKey
      Catch ex As Exception
        Return New Byte() {}
      End Try
    End Function


    Public Shared Function KsMakeKeyS(ByVal Data As String) As Byte()
      Return KsCryption.KsMakeKeyS(Data, KeyLen)

    End Function

    Public Shared Function KsMakeKeyS(ByVal Data As String, ByVal KeyLen As Integer) As Byte()
      Try
        If KeyLen <= 0 Then KeyLen = KsCryption.KeyLen
        Dim KsHash1 As New KsHashing
        With KsHash1
          Dim SHA1Key As String = KsHash1.GetSHA1Hash(New System.Text.UnicodeEncoding().GetBytes(Data))
          If Not String.IsNullOrEmpty(SHA1Key) Then
            Return KsSvrMakeKeyOfData(Convert.FromBase64String(SHA1Key), KeyLen)
          Else
            Return New Byte() {}
          End If
        End With
      Catch ex As Exception
        Return New Byte() {}
      End Try

    End Function

    Public Shared Function KsMakeKeyS(ByVal Data() As Byte) As Byte()
      Return KsCryption.KsMakeKeyS(Data, KeyLen)
    End Function

    Public Shared Function KsMakeKeyS(ByVal Data() As Byte, ByVal KeyLen As Integer) As Byte()
      Try
        If KeyLen <= 0 Then KeyLen = KsCryption.KeyLen
        Dim KsHash1 As New KsHashing
        With KsHash1
          Dim SHA1Key As String = KsHash1.GetSHA1Hash(Data)
          If Not String.IsNullOrEmpty(SHA1Key) Then
            Return KsSvrMakeKeyOfData(Convert.FromBase64String(SHA1Key), KeyLen)
          Else
            Return New Byte() {}
          End If
        End With
      Catch ex As Exception
        Return New Byte() {}
      End Try
    End Function

    Public Shared Function GetRndByte() As Byte
      Dim Prov As New RNGCryptoServiceProvider()
      Dim Data(0) As Byte
      Prov.GetBytes(Data)
      Prov.Dispose()

      Return Data(0)
    End Function

    Public Shared Function GetRndUInt32() As UInt32
      Dim Prov As New RNGCryptoServiceProvider()
      Dim Data(3) As Byte
      Prov.GetBytes(Data)
      Prov.Dispose()

      Return BitConverter.ToUInt32(Data, 0)
    End Function

    Public Shared Function GetRndUInt64() As UInt64
      Dim Prov As New RNGCryptoServiceProvider()
      Dim Data(7) As Byte
      Prov.GetBytes(Data)
      Prov.Dispose()

      Return BitConverter.ToUInt64(Data, 0)
    End Function

    Public Shared Function GetRndByteArray(ByVal NumberOfByte As Integer) As Byte()
      If NumberOfByte < 1 Then Throw New ArgumentOutOfRangeException("NumberOfByte", NumberOfByte, "Werte kleiner 1 sind nicht zulässig")
      Dim Prov As New RNGCryptoServiceProvider()
      Dim Data(0 To NumberOfByte - 1) As Byte
      Prov.GetBytes(Data)
      Prov.Dispose()

      Return Data
    End Function

    Public Shared Function GetRndPwd(ByVal Length As Integer) As String
      If Length < 1 Then Length = 8
      ' Betrachtenswerte Zeichen sind
      ' Dezimale BYTE-Werte:
      ' 33:
      ' 35 .. 38
      ' 40 .. 43
      ' 47 .. 57
      ' 60 .. 93
      ' 97 .. 123
      ' 125:
      Dim Data() As Byte = GetRndByteArray(Length * 10) ' Wir brauchen ein vielfaches der gewünschten Passwortlänge
      Dim Passwd(0 To Length - 1) As Byte ' Byte-Array für das Passwort
      Dim PwLen As Integer = 0 ' Messung der Länge des generierten Passworts

      ' Nun so lange durchprobieren, bis wir genügend akzeptable Zeichen haben!
      While PwLen <= Length - 1 ' Probier nur so oft,bis genügend viele akzeptable Zeichen zusammengefunden sind
        Dim B As Byte
        For Each B In Data
          Select Case B
            Case 33, 35 To 38, 40 To 43, 47 To 57, 60 To 93, 97 To 123, 125
              Passwd(PwLen) = B
              PwLen += 1
          End Select
          If PwLen = Length Then Exit For ' Wenn wir schon das gewünschte Passwort haben,finde keine weiteren akzeptablen Zeichen
        Next
        Data = GetRndByteArray(Length * 10)
      End While

      ' Konvertierung des ByteArrays in eine ASCII-komforme Zeichenkette
      Dim Enc As New ASCIIEncoding
      Return Enc.GetString(Passwd)
    End Function

    <System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function KsSvrCheckPwd(ByVal Pwd As String, ByVal MinLen As Integer, ByVal WithMsg As Boolean) As Boolean
      Dim AllokAlphabet As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!""§$%&/()=ß?*'-_;,.#+\@€äöüÄÖÜ"
      Dim Ret As Boolean = True

      If MinLen < 4 Then MinLen = 4
      If MinLen > 20 Then MinLen = 20

      Dim PwdHat As String = String.Empty
      If Not KsSvrCheckPwd(Pwd, MinLen, PwdHat) Then
        If Not String.IsNullOrEmpty(PwdHat) And WithMsg Then
          MsgBox(PwdHat, MsgBoxStyle.Exclamation, "Paßwortprüfung")
        End If

        Return False
      End If

      Return Ret

    End Function

    ''' <summary>
    ''' Prüfung eines Paßwortes.
    ''' Es wird lediglich die Zeichenfolge daraufhin überprüft, ob sie den Paßwortkriterien entspricht.
    ''' Die Prüfung, ob das Kennwort überhaupt anderweitig verwendet werden darf, bleibt dem Programmierer überlassen.
    ''' Zur Prüfung wird die Paßwortlänge herangezogen und außerdem werden auch Sequenzen auf- bzw. absteigender Zahlen und Buchstaben erkannt und abgewiesen.
    ''' 
    ''' Bsp.: abcdef oder 7654 wird abgewiesen
    ''' Aber es dürfen auch drei gleiche Zeichen nicht hintereinander stehen.
    ''' </summary>
    ''' <param name="Pwd">Das zu prüfende Paßwort</param>
    ''' <param name="MinLen">Die minimale Länge des Paßworts in Zeichen (4 bis 20 Zeichen)</param>
    ''' <returns>Gibt <código>True</código> zurück, wenn das Kennwort den Kriterien entspricht; sonst <código>False</código></returns>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> Public Shared Function KsSvrCheckPwd(ByVal Pwd As String, ByVal MinLen As Integer, ByRef Msg As String) As Boolean
      Try
        Dim AllokAlphabet As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!""§$%&/()=ß?*'-_;,.#+\@€äöüÄÖÜ"
        Dim Ret As Boolean = True


        'Wir lassen grundsätzlich keine Kennwörter zu,die weniger als 4 und mehr
        'als 20 Zeichen lang sind
        If MinLen < 4 Then MinLen = 4
        If MinLen > 20 Then MinLen = 20
        If Pwd.Length < MinLen Then
          Msg = "Länge nicht ausreichend"
          Return False
        End If

        'Prüfen, ob Leerzeichen enthalten sind
        If Pwd.IndexOf(" ") > -1 Then
          'Ups, Leerzeichen gefunden
          Msg = "Leerzeichen sind nicht gestattet"
          Return False
        End If
        If Pwd.IndexOf(vbCrLf) > -1 Or Pwd.Contains(vbCr) Or Pwd.Contains(vbLf) Then
          'Ups, Zeilenumbrüche gefunden
          Msg = "Zeilenumbrüche sind nicht gestattet"
          Return False
        End If

        'Prüfen ob geeignete Sonderzeichen und Ziffern verwendet wurden
        Dim intPos As Integer
        For intPos = 0 To Pwd.Length - 1
          If AllokAlphabet.IndexOf(Pwd.Substring(intPos, 1)) < 0 Then
            Msg = "Mindestens ein unerlaubtes Zeichen gefunden! Erlaubte Zeichen sind:" & vbCrLf & "0 ... 9, a ... z, A ... Z, äöüÄÖÜ" & vbCrLf & "!""§$%&/()=ß?*'-_:;,.#+\@€"
            Return False
          End If
        Next
        'Keine drei gleichen Zeichen hintereinander
        Dim n As Integer
        For n = 0 To AllokAlphabet.Length - 1
          If Pwd.IndexOf(AllokAlphabet.Substring(n, 1).PadRight(3, AllokAlphabet.Substring(n, 1).ToCharArray()(0))) > -1 Then
            Msg = "Es sind nicht mehr als drei gleiche Zeichen hintereinander gestattet"
            Return False
          End If
        Next

        '4 Zeichen auf- oder absteigend sind auch verboten
        Dim AufAbsteigen As String = "0123456789abcdefghijklmnopqrstuvwxyz!""§$%&/()=?"
        Dim Seq4, Seq4rev As String
        Seq4 = String.Empty
        Seq4rev = String.Empty
        Dim i As Integer
        For i = 0 To AufAbsteigen.Length - 4
          Seq4 = AufAbsteigen.Substring(i, 4)

          If Pwd.ToLower.IndexOf(Seq4) > -1 Or Pwd.ToLower.IndexOf(New String(Seq4.AsEnumerable.Reverse.ToArray)) > -1 Then
            Msg = "Es sind nicht mehr als drei Zeichen in auf- oder absteigender Folge gestattet"
            Return False
          End If
        Next

        ' Darüber hinaus sind keine Standard Phrasen gestattet
        ' Das ist ruck zuck erweiterbar!
        Dim ArrGesperrteWorte() As String = {"Passwort", "Paßwort", "Password", "Administrator", _
                                             "Admin", "0815", "08/15", "4711", "pwd", "test"}
        Dim j As Integer
        Dim sTeil As String
        For j = ArrGesperrteWorte.GetLowerBound(0) To ArrGesperrteWorte.GetUpperBound(0)
          ' erst auf direkten Text prüfen:
          If Pwd.ToLower = ArrGesperrteWorte(j).ToLower Then
            Msg = "Einige Wörter/Zeichenfolgen sind nicht gestattet und dürfen auch nicht enthalten sein"
            Return False
          End If
          ' Das Wort kann auch verlängert werden! (z.B. Passwort1234)
          ' Langedann die betreffende Bytezahl auswerten und auf Gleichheit
          ' testen:
          If Pwd.Length < ArrGesperrteWorte(j).Length Then
            sTeil = ArrGesperrteWorte(j).Substring(0, Pwd.Length)
            If Pwd.ToLower.Equals(sTeil.ToLower) Then ' Ist das Startwort identisch?
              Msg = "Einige Wörter/Zeichenfolgen sind nicht gestattet und dürfen auch nicht enthalten sein"
              Return False
            End If
          ElseIf Pwd.ToLower.IndexOf(ArrGesperrteWorte(j).ToLower) > -1 Then
            Msg = "Einige Wörter/Zeichenfolgen sind nicht gestattet und dürfen auch nicht enthalten sein"
            Return False
          End If
        Next

        ' Alle Test bestanden!
        Return Ret


      Catch ex As Exception
        Msg = "ERROR!"
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Prüfung eines Paßwortes mit einer Mindestlänge von 8 Zeichen.
    ''' Es wird lediglich die Zeichenfolge daraufhin überprüft, ob sie den Paßwortkriterien entspricht.
    ''' Die Prüfung, ob das Kennwort überhaupt anderweitig verwendet werden darf, bleibt dem Programmierer überlassen.
    ''' Zur Prüfung wird die Paßwortlänge herangezogen und außerdem werden auch Sequenzen auf- bzw. absteigender Zahlen und Buchstaben erkannt und abgewiesen.
    ''' 
    ''' Bsp.: abcdef oder 7654 wird abgewiesen
    ''' Aber es dürfen auch drei gleiche Zeichen nicht hintereinander stehen.
    ''' </summary>
    ''' <param name="Pwd">Das zu prüfende Paßwort</param>
    ''' <returns>Gibt <código>True</código> zurück, wenn das Kennwort den Kriterien entspricht; sonst <código>False</código></returns>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> Public Shared Function KsSvrCheckPwd(ByVal Pwd As String) As Boolean
      Return KsSvrCheckPwd(Pwd, 8, False)        'Standard für Kennwörter sind mindestens 8 Zeichen
    End Function

  End Class
End Namespace
