Namespace Data.Dex3

#Region " SignIn-Paket "

    ''' <summary> Unverschlüsseltes Paket an den Server zur Kennwortprüfung.
    ''' Nutzdaten: <list type="bullet">
    ''' <item>Username als UTF8-Text (/ Client > Server)</item>
    ''' <item>Prüfdaten kodiert als Base64-Text (/ Client > Server)</item>
    ''' <item>Prüfsignatur kodiert als Base64-Text (/ Client > Server)</item>
    ''' </list>
    ''' Kann immer unverschlüsselt gesendet werden.
    ''' </summary>
    Public Class KsDx3PackSignIn : Inherits KsDx3PackageBase

#Region " Private Felder "

        ''' <summary>
        ''' All three stay empty until GenerateData or SetInheritedData fills them.
        ''' </summary>
        Private _UserName As String = String.Empty      ' Anmeldename als UTF8-Text
        Private _CheckDta As String = String.Empty      ' Prüfdaten kodiert als Base64-Text. Dazu Klartext generieren, verschlüsseln, kodieren. Klartext generieren, Signatur bilden + verschlüsseln, kodieren.
        Private _ChechHsh As String = String.Empty      ' Prüfsignatur aus Klartext kodiert als Base64-Text 

        ''' <summary> Hilfsklasse zur Umwandlung von Strings in Binärdaten. </summary>
        Private ReadOnly _txtHlp As New Common20.BinData.KsBinConvertHelper

#End Region ' Private Felder

#Region " Konstruktoren "

        ''' <summary> Standard-Konstruktor ohne Hashmethode und Crypt-Klasse.
        ''' Die Klasse kann grundsätzlich sowohl für eingehende wie auch abgehende Pakete instanziert werden.
        ''' </summary>
        Public Sub New()
            Me._PackageType = KsDx3PackageTypes.SignIn
        End Sub

        ''' <summary> Neu-Konstruktor auf Basis einer übergebenen Paketinstanz derselben Klasse oder einer unspezialisierten Basisklasse.
        ''' Die Encoding- und Hash-Parameter dieser Instanz bleiben dabei jedoch unverändert, alle sonstigen Daten werden übernommen.
        ''' </summary>
        ''' <param name="SourcePackage"> Quellpaket für die Erzeugung der neuen Paketinstanz. </param>
        ''' <exception cref="KsDx3FormatException"> Falscher Pakettyp beim Basispaket. </exception>
        Public Sub New(ByVal SourcePackage As KsDx3PackageBase)
            MyBase.SetDataFromBaseClass(SourcePackage)
            ' The type comes from the source package, so it is checked after copying; only SignIn
            ' passes.
            If Not Me._PackageType = KsDx3PackageTypes.SignIn _
            Then Throw New KsDx3FormatException(32 * 17 + 16,
                                                "FORMAT-FEHLER:" & vbNewLine &
                                                "Der Pakettyp des Basispakets paßt nicht zur Paketinstanz!" & vbNewLine &
                                                "    Paketinstanz .......: " & Me.GetType.Name & vbNewLine &
                                                "    Pakettyp (Basis) ...: " & Me._PackageType.ToString)
        End Sub

        ''' <summary> Neu-Konstruktor, der gekapselt in Kopfdaten in ein Basis-Paket eingebunden werden kann. </summary>
        ''' <param name="UsrNme"> Username als Text. </param>
        Public Sub New(ByVal UsrNme As String)
            Me._PackageType = KsDx3PackageTypes.SignIn
            Me.UserName = UsrNme
        End Sub

#End Region ' Konstruktoren

#Region " Public-Eigenschaften "

        ''' <summary> Erzeugungsrichtung des Pakets - ReadOnly </summary>
        Public ReadOnly Property PackageType() As KsDx3PackageTypes
            Get
                Return MyBase._PackageType
            End Get
        End Property

        ''' <summary> Username als UTF8-Text, Client > Server </summary>
        Public Property UserName() As String
            Get
                Return Me._UserName
            End Get
            Set(ByVal value As String)
                ' Nothing becomes an empty string and outer whitespace is trimmed.
                Me._UserName = (String.Empty & value).Trim
            End Set
        End Property

#End Region ' Public-Eigenschaften

#Region " Datengenerierung und -prüfung "

        ''' <summary> Erzeugt die Prüfdaten aus Username- und Kennwort-Hash. </summary>
        ''' <param name="UsrPwdB64"> Username- und Kennwort-Hash kodiert als Base64-Text (32 Byte nach der Dekodierung). </param>
        ''' <remarks>
        ''' Prüfdaten werden gebildet aus einem 1024-byte kurzen Zufalls-Geheimschlüsselblock,
        ''' der per AES verschlüsselt wird, wobei der Username- und Kennwort-Hash als Schlüssel dient.
        ''' Daraus wird ein SHA-256-Prüfwert gebildet. Beide Daten werden in die Verwahrungsvariablen der Klasse übernommen.
        ''' </remarks>
#Disable Warning BC42105 ' Funktion gibt auf Grund von Ausführungspfadverzweigung nicht für alle Pfade einen Wert zurück.
#Disable Warning BC42106 ' Wert der Funktion wurde eventuell nicht festgelegt.
        Public Function GenerateData(ByVal UsrPwdB64 As String) As Boolean
            Try
                Me._LastExcpt = Nothing
                GenerateData = True
                UsrPwdB64 = (String.Empty & UsrPwdB64).Trim
                Dim AesKey As Byte() = Convert.FromBase64String(UsrPwdB64)
                ' The key must decode to exactly 32 bytes. Any other length returns False with
                ' _LastExcpt left Nothing, whereas malformed Base64 throws and lands in
                ' _LastExcpt.
                If AesKey.Length <> 32 Then
                    GenerateData = False
                    Exit Function
                End If

                ' Upper bound 1023 gives a 1024-byte array, filled with new random data on every
                ' call.
                Dim xData(1023) As Byte
                Dim ZufallsGenerator As New Security.Cryptography.RNGCryptoServiceProvider
                ZufallsGenerator.GetBytes(xData)

                Dim xHsh As New Security.Cryptography.SHA256Managed
                ' The hash covers the plain random bytes and the encrypted bytes go in _CheckDta.
                ' CheckData decrypts with its own key and compares hashes, so only the same
                ' 32-byte key reproduces the hash. Each call replaces both values together.
                Me._ChechHsh = Convert.ToBase64String(xHsh.ComputeHash(xData))

                Dim Kry As New Common20.Security.KsCryption
                Me._CheckDta = Convert.ToBase64String(Kry.Encrypt(xData, AesKey))
            Catch ex As Exception
                Me._LastExcpt = ex
                GenerateData = False
            End Try
        End Function

        ''' <summary> Prüft die Daten im Paket gegen die im eigenen Paket vorhandenen Prüfdaten.
        ''' Wenn vohererst die eigenen Paketdaten generiert wurden, kann damit per Referenzvergleich eine simple Loopback-Integritätsprüfung erfolgen,
        ''' ob die Daten gezeilt übertragen, extrahiert und verarbeitet sind.
        ''' </summary>
        ''' <param name="UsrPwdB64"> Username- und Kennwort-Hash kodiert als Base64-Text (32 Byte nach der Dekodierung). </param>
        Public Function CheckData(ByVal UsrPwdB64 As String) As Boolean
            Try
                Me._LastExcpt = Nothing
                CheckData = True
                UsrPwdB64 = (String.Empty & UsrPwdB64).Trim
                Dim AesKey As Byte() = Convert.FromBase64String(UsrPwdB64)
                ' Same 32-byte rule as in GenerateData: a wrong length returns False with
                ' _LastExcpt left Nothing.
                If AesKey.Length <> 32 Then
                    CheckData = False
                    Exit Function
                End If

                Dim xHsh As New Security.Cryptography.SHA256Managed
                Dim Kry As New Common20.Security.KsCryption
                Dim xCryData As Byte() = Convert.FromBase64String(Me._CheckDta)
                Dim xData As Byte() = Kry.Decrypt(xCryData, AesKey)
                Dim ChckHsh As String = Convert.ToBase64String(xHsh.ComputeHash(xData))
                ' String.Equals compares ordinally, so the Base64 hashes must match exactly. Any
                ' exception from decoding or decrypting is caught below and also gives False.
                CheckData = ChckHsh.Equals(Me._ChechHsh)
            Catch ex As Exception
                Me._LastExcpt = ex
                CheckData = False
            End Try
        End Function

#End Region ' Datengenerierung und -prüfung

#Region " Geerbte und überschriebene Methoden "

        ''' <summary> Liest die vom Paket überlieferten Informationen und gibt sie in den eigenen Member-Variablen und eigenen Eigenschaften aus. </summary>
        ''' <returns> TRUE bei Erfolg, sonderweise FALSE. </returns>
        Protected Overrides Function GetInheritedData() As Boolean
            Try
                Me._LastExcpt = Nothing
                GetInheritedData = True
                If Not Me._Data Is Nothing Then
                    Me._Data.Close()
                    Me._Data.Dispose()
                End If
                Me._Data = New IO.MemoryStream
                With New IO.BinaryWriter(Me._Data)
                    ' Three UTF8 strings in the order user name, check data, hash.
                    ' SetInheritedData reads them in the same order.
                    Me._txtHlp.WriteStringUTF8(.BaseStream, Me._UserName)
                    Me._txtHlp.WriteStringUTF8(.BaseStream, Me._CheckDta)
                    Me._txtHlp.WriteStringUTF8(.BaseStream, Me._ChechHsh)
                End With
            Catch ex As Exception
                Me._LastExcpt = ex
                GetInheritedData = False
            End Try
        End Function

        ''' <summary> Schließt aus vorliegenden Rohdaten die vom Paket überlieferten Informationen und gibt sie in den eigenen Member-Variablen und eigenen Eigenschaften aus. </summary>
        ''' <returns> TRUE bei Erfolg, sonderweise FALSE. </returns>
        Protected Overrides Function SetInheritedData() As Boolean
            Dim Pos As Long = -1
            Try
                Me._LastExcpt = Nothing
                SetInheritedData = True    ' Annahme
                ' Unlike the other packages, a missing stream fails at once. Pos is still -1 here,
                ' so Finally does not touch the Nothing stream.
                If Me._Data Is Nothing Then
                    SetInheritedData = False
                    Exit Function
                End If
                Pos = Me._Data.Position
                Me._Data.Position = 0
                With New IO.BinaryReader(Me._Data)
                    ' Fields are set directly, so a received user name keeps any surrounding
                    ' whitespace, unlike values set through UserName.
                    Me._UserName = Me._txtHlp.ReadStringUTF8(.BaseStream)
                    Me._CheckDta = Me._txtHlp.ReadStringUTF8(.BaseStream)
                    Me._ChechHsh = Me._txtHlp.ReadStringUTF8(.BaseStream)
                End With
            Catch ex As Exception
                Me._LastExcpt = ex
                SetInheritedData = False
            Finally
                If Pos > -1 Then
                    Me._Data.Position = Pos
                End If
            End Try
        End Function

#End Region ' Geerbte und überschriebene Methoden

    End Class

#End Region ' SignIn-Paket

End Namespace
