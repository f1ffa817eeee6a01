#Region " Namespaces "

Imports System.Security.Cryptography

#End Region

Namespace Tools.Security

    <QuavitoCodeInfo("Jan Beispiel", "2009-12-09", "0.9.10", LastChangeDesc:="Hash-Code-Ausgabe als Base64 hinzugefügt.")> _
    Public Class QuavitoHashCodes

#Region " Class Variables "

        ''' <summary>
        ''' The input bytes stay here until another DataToHash* setter replaces them.
        ''' </summary>
        Private mBytData() As Byte
        ''' <summary>
        ''' Stays Nothing until a Compute* method succeeds; each success overwrites the previous
        ''' hash.
        ''' </summary>
        Private mBytHash() As Byte
        Private mExcept As System.Exception = Nothing

#End Region

#Region " Properties "

        ''' <summary>
        ''' Legt fest, dessen Hashcode berechnet werden soll.
        ''' </summary>
        ''' <value>Binären Datensatzes</value>
        ''' <remarks>
        ''' <b>Übergabeparameter:</b>
        ''' <list type="bullet">
        ''' <item> value -  Binären Datensatzes, für den Hashcode ermittelt werden soll.
        ''' </item>
        ''' </list>
        ''' </remarks>
        Public WriteOnly Property DataToHashByteA() As Byte()
            Set(ByVal Value As Byte())
                Try
                    mExcept = Nothing
                    '
                    ReDim mBytData(Value.Length - 1)
                    ' For a normal VB array the lower bound is 0, so the copy starts at index 0. A
                    ' Nothing value throws on Value.Length before the ReDim, so the previous data
                    ' is kept and the error goes to mExcept.
                    Value.CopyTo(mBytData, Value.GetLowerBound(0))
                Catch e As System.Exception
                    mExcept = e
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Datensatz in ANSI-String aldie Hashcode berechnet werden soll.
        ''' </summary>
        ''' <value>ANSI-String</value>
        ''' <remarks></remarks>
        Public WriteOnly Property DataToHashAscStr() As String
            Set(ByVal Value As String)
                ' Like the other setters, this one clears mExcept before it starts.
                Try
                    mExcept = Nothing
                    '
                    ' UnicodeEncoding writes two bytes per character, for example "AB" gives the 4
                    ' bytes 41 00 42 00.
                    Dim ascEncoder As New System.Text.UnicodeEncoding
                    ReDim mBytData(ascEncoder.GetByteCount(Value) - 1)
                    mBytData = ascEncoder.GetBytes(Value)
                Catch e As System.Exception
                    mExcept = e
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Datensatz in Unicode-String aldie Hashcode berechnet werden soll.
        ''' </summary>
        ''' <value>Unicode-String</value>
        ''' <remarks></remarks>
        Public WriteOnly Property DataToHashUCString() As String
            Set(ByVal Value As String)
                Try
                    mExcept = Nothing
                    '
                    Dim ucEncoder As New System.Text.UnicodeEncoding
                    ReDim mBytData(ucEncoder.GetByteCount(Value) - 1)
                    ' GetBytes returns a new array that replaces the one sized above. An empty
                    ' string gives a zero-length array, which still hashes.
                    mBytData = ucEncoder.GetBytes(Value)
                Catch e As System.Exception
                    mExcept = e
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Ermittelten Hashcode als Byte-Array
        ''' </summary>
        ''' <value>>Byte-Array</value>
        ''' <remarks></remarks>
        Public ReadOnly Property HashAsByteA() As Byte()
            Get
                Try
                    mExcept = Nothing
                    '
                    Dim bytResult(mBytHash.Length - 1) As Byte
                    mBytHash.CopyTo(bytResult, 0)
                    '
                    Return bytResult
                Catch e As System.Exception
                    mExcept = e
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Ermittelten Hashcode als ANSI-String.
        ''' </summary>
        ''' <value>ANSI-String</value>
        ''' <remarks></remarks>
        Public ReadOnly Property HashAsAsciiStr() As String
            Get
                Try
                    mExcept = Nothing
                    '
                    Dim ascEncoder As New System.Text.ASCIIEncoding
                    ' ASCIIEncoding turns bytes above 127 into "?", so different hashes can give
                    ' the same string.
                    Return ascEncoder.GetString(mBytHash, 0, mBytHash.Length)
                Catch e As System.Exception
                    mExcept = e
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Ermittelten Hashcode als Unicode-String.
        ''' </summary>
        ''' <value>Unicode-String</value>
        ''' <remarks></remarks>
        Public ReadOnly Property HashAsUCString() As String
            Get
                Try
                    mExcept = Nothing
                    '
                    Dim ucEncoder As New System.Text.UnicodeEncoding
                    ' Byte pairs are decoded as UTF-16 characters, so a 16-byte MD5 hash gives 8
                    ' characters.
                    Return ucEncoder.GetString(mBytHash, 0, mBytHash.Length)
                Catch e As System.Exception
                    mExcept = e
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Ermittelten Hashcode als HEX-String.
        ''' </summary>
        ''' <value>HEX-String</value>
        ''' <remarks></remarks>
        Public ReadOnly Property HashAsHexStr() As String
            Get
                Try
                    mExcept = Nothing
                    '
                    Dim hexStr As String = ""
                    '
                    For i As Integer = mBytHash.GetLowerBound(0) To mBytHash.GetUpperBound(0)
                        ' Hex drops leading zeros (10 gives "A"), so padding keeps two uppercase
                        ' digits per byte. A 16-byte MD5 hash gives 32 characters.
                        hexStr += Hex(mBytHash(i)).PadLeft(2, "0"c)
                    Next
                    '
                    Return hexStr
                Catch e As System.Exception
                    mExcept = e
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gibt den ermittelten Hashcode in base64-codiertem String zurück.
        ''' </summary>
        ''' <value>base64-codiertem String</value>
        ''' <remarks></remarks>
        Public ReadOnly Property HashAsBase64() As String
            Get
                ' This getter has no Try block, so with no hash present the exception reaches the
                ' caller and mExcept is not updated. A 16-byte hash gives 24 Base64 characters.
                Return System.Convert.ToBase64String(mBytHash)
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Ermittelt den MD5-Hashcode der Daten
        ''' </summary>
        ''' <returns>True wenn fehlerfrei verlaufen, ansonsten false.</returns>
        ''' <remarks></remarks>
        Public Function ComputeMD5() As Boolean
            Dim bolResult As Boolean = True
            ' Failures return False, record the error in mExcept and clear mBytHash.
            Try
                Dim md5Hash As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
                ' With no data set, mBytData is Nothing and ComputeHash throws, which makes the
                ' method return False.
                Dim bytTemp As Byte() = md5Hash.ComputeHash(mBytData)
                '
                ReDim mBytHash(bytTemp.Length - 1)
                bytTemp.CopyTo(mBytHash, 0)
            Catch excp As System.Exception
                mExcept = excp
                mBytHash = Nothing
                bolResult = False
            End Try
            Return bolResult
        End Function

        ''' <summary>
        ''' Ermittelt den SHA1-Hashcode der Daten
        ''' </summary>
        ''' <returns>True wenn fehlerfrei verlaufen, ansonsten false.</returns>
        ''' <remarks></remarks>
        Public Function ComputeSHA1() As Boolean
            Dim bolResult As Boolean = True
            Try
                Dim sha1Hash As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider()
                ' SHA-1 yields 20 bytes.
                Dim bytTemp As Byte() = sha1Hash.ComputeHash(mBytData)
                '
                ReDim mBytHash(bytTemp.Length - 1)
                bytTemp.CopyTo(mBytHash, 0)
            Catch excp As System.Exception
                mExcept = excp
                mBytHash = Nothing
                bolResult = False
            End Try
            Return bolResult
        End Function

        ''' <summary>
        ''' Ermittelt den SHA256-Hashcode der Daten
        ''' </summary>
        ''' <returns>True wenn fehlerfrei verlaufen, ansonsten false.</returns>
        ''' <remarks></remarks>
        Public Function ComputeSHA256() As Boolean
            Dim bolResult As Boolean = True
            Try
                Dim sha256Hash As SHA256Managed = New SHA256Managed
                ' SHA-256 yields 32 bytes.
                Dim bytTemp As Byte() = sha256Hash.ComputeHash(mBytData)
                '
                ReDim mBytHash(bytTemp.Length - 1)
                bytTemp.CopyTo(mBytHash, 0)
            Catch excp As System.Exception
                mExcept = excp
                mBytHash = Nothing
                bolResult = False
            End Try
            Return bolResult
        End Function

        ''' <summary>
        ''' Ermittelt den SHA384-Hashcode der Daten
        ''' </summary>
        ''' <returns>True wenn fehlerfrei verlaufen, ansonsten false.</returns>
        ''' <remarks></remarks>
        Public Function ComputeSHA384() As Boolean
            Dim bolResult As Boolean = True
            Try
                Dim sha384Hash As SHA384Managed = New SHA384Managed
                ' SHA-384 yields 48 bytes.
                Dim bytTemp As Byte() = sha384Hash.ComputeHash(mBytData)
                '
                ReDim mBytHash(bytTemp.Length - 1)
                bytTemp.CopyTo(mBytHash, 0)
            Catch excp As System.Exception
                mExcept = excp
                mBytHash = Nothing
                bolResult = False
            End Try
            Return bolResult
        End Function

        ''' <summary>
        ''' Ermittelt den SHA512-Hashcode der Daten
        ''' </summary>
        ''' <returns>True wenn fehlerfrei verlaufen, ansonsten false.</returns>
        ''' <remarks></remarks>
        Public Function ComputeSHA512() As Boolean
            Dim bolResult As Boolean = True
            Try
                Dim sha512Hash As SHA512Managed = New SHA512Managed
                ' SHA-512 yields 64 bytes.
                Dim bytTemp As Byte() = sha512Hash.ComputeHash(mBytData)
                '
                ReDim mBytHash(bytTemp.Length - 1)
                bytTemp.CopyTo(mBytHash, 0)
            Catch excp As System.Exception
                mExcept = excp
                mBytHash = Nothing
                bolResult = False
            End Try
            Return bolResult
        End Function

#End Region

#Region " Error Handle "

        ''' <summary>
        ''' Letzte aufgetretene Exception
        ''' </summary>
        ''' <value></value>
        ''' <returns>Nothing, wenn keine Exception aufgetreten ist.</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LastException() As System.Exception
            Get
                ' This reflects only the most recent member that set or cleared mExcept, because
                ' most members reset it to Nothing when they start.
                Return mExcept
            End Get
        End Property

        ''' <summary>
        ''' Prüft, ob eine Exception aufgetretene ist.
        ''' </summary>
        ''' <value></value>
        ''' <returns>True, wenn mindestens eine Exception aufgetretene ist, ansonsten False.</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasException() As Boolean
            Get
                ' True only while the last recorded error has not been cleared by a later call.
                Return Not mExcept Is Nothing
            End Get
        End Property

#End Region

    End Class

End Namespace
