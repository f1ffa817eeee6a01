Namespace Data.Dex3

#Region " Progress-Paket "

    ''' <summary> Server- wie Client-seitiges Paket zur Übermittelung von Prozess-Fortschrittdaten.
    ''' Nutzdaten: <list type="bullet">
    ''' <item>Aktuelle Indexnummer als Int32 ( / Client und Server)</item>
    ''' <item>Min. (Start-) Wert als Int64 ( / Client und Server)</item>
    ''' <item>Max. (Ziel-) Wert als Int64 ( / Client und Server)</item>
    ''' <item>Aktueller Wert zwischen Min. und Max. als Int64 ( / Client und Server)</item>
    ''' <item>Statustext zur Prozessdarstellung (/ Client und Server)</item>
    ''' </list>
    ''' Kann unverschlüsselt wie verschlüsselt gesendet werden.
    ''' </summary>
    Public Class KsDx3PackProgress : Inherits KsDx3PackageBase

#Region " Private Felder "

        Private _MinVal As Long = 0
        Private _MaxVal As Long = 0
        Private _CrntVal As Long = 0
        Private _Text As String = String.Empty
        Private _Index As Integer = 0

        ''' <summary> Hilfsklasse zur Umwandlung von Strings in Binärdaten. </summary>
        Private ReadOnly _txtHlp As New Common20.BinData.KsBinConvertHelper

#End Region ' Private Felder

#Region " Konstruktoren "

        ''' <summary> Dieses Paket an Server oder Client senden? </summary>
        Public Sub New(ByVal IsServer As Boolean)
            ' Server or client direction is set only through the package type; the payload layout
            ' is the same for both.
            If IsServer Then
                Me._PackageType = KsDx3PackageTypes.ProgressSvr
            Else
                Me._PackageType = KsDx3PackageTypes.ProgressClt
            End If
        End Sub

        ''' <summary> Neu-Konstruktor auf Basis einer übergebenen Paketinstanz derselben Klasse oder einer unspezialisierten Basisklasse.
        ''' Die Encoding- und Hash-Parameter dieser Instanz bleiben dabei jedoch unverändert, alle sonstigen Daten werden übernommen.
        ''' </summary>
        ''' <param name="SourcePackage"> Quellpaket für die Erzeugung der neuen Paketinstanz. </param>
        ''' <exception cref="KsDx3FormatException"> Spezialisierte Paketinstanz passt nicht zum Basispaket. </exception>
        Public Sub New(ByVal SourcePackage As KsDx3PackageBase)
            MyBase.SetDataFromBaseClass(SourcePackage)
            ' SetDataFromBaseClass takes the package type from the source, so the check can only
            ' run after it. Only ProgressClt and ProgressSvr pass; anything else throws with code
            ' 32 * 17 + 16 = 560, the same code the sign-in package uses.
            If Not (Me._PackageType = KsDx3PackageTypes.ProgressClt _
            Or Me._PackageType = KsDx3PackageTypes.ProgressSvr) Then _
            Throw New KsDx3FormatException(32 * 17 + 16, "FORMAT-FEHLER:" & vbNewLine & "Der Pakettyp des Basispakets paßt nicht zur Paketinstanz!" & vbNewLine &
                                           "    Paketinstanz .......: " & Me.GetType.Name & vbNewLine &
                                           "    Pakettyp (Basis) ...: " & Me._PackageType.ToString)
        End Sub

        ''' <summary> Neu-Konstruktor mit Angabe des Server-, Client- und Zieltyps, des Paketverschlüsselungs-Passworts als Base64-Text, um verschlüsselte Pakete erzeugen zu können,
        ''' dabei wird als Verschlüsselungs- und Hash-Methode Datenmischung + AES bzw. SHA-256 festgelegt. </summary>
        ''' <param name="IsServer"> TRUE = Für Server, FALSE = Für Client bzw. allgemein. </param>
        ''' <param name="KeyBase64"> Schlüsselworte für die Verschlüsselung als Base64-String. </param>
        Public Sub New(ByVal IsServer As Boolean, ByVal KeyBase64 As String)
            MyBase.New(KeyBase64)
            If IsServer Then
                Me._PackageType = KsDx3PackageTypes.ProgressSvr
            Else
                Me._PackageType = KsDx3PackageTypes.ProgressClt
            End If
        End Sub

        ''' <summary> Neu-Konstruktor mit Angabe des Server-, Client- und Zieltyps sowie der Verschlüsselungsmeethode, um verschlüsselte Pakete erzeugen zu können. </summary>
        ''' <param name="IsServer"> TRUE = Für Server, FALSE = Für Client bzw. allgemein. </param>
        ''' <param name="KeyBase64"> Schlüsselworte für die Verschlüsselung als Base64-String. </param>
        ''' <param name="CryptDlgt"> Delegate-Sub zur Datenverschlüsselung. </param>
        ''' <param name="HashDlgt"> Delegate-Sub zur Datensignatur-Generierung. </param>
        Public Sub New(ByVal IsServer As Boolean, ByVal KeyBase64 As String, ByVal CryptDlgt As KsDx3CryptDelegate, ByVal HashDlgt As KsDx3HashDelegate)
            MyBase.New(KeyBase64, CryptDlgt, HashDlgt)
            If IsServer Then
                Me._PackageType = KsDx3PackageTypes.ProgressSvr
            Else
                Me._PackageType = KsDx3PackageTypes.ProgressClt
            End If
        End Sub

#End Region ' Konstruktoren

#Region " Public-Eigenschaften "

        ''' <summary> Erzeugungsrichtung des Pakets - ReadOnly. </summary>
        Public ReadOnly Property PackageType() As KsDx3PackageTypes
            Get
                Return MyBase._PackageType
            End Get
        End Property

        ''' <summary> Optionaler Statustext zum Prozess. </summary>
        Public Property Text() As String
            Get
                Return Me._Text
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string, so Text is
                ' never Nothing and carries no outer whitespace.
                Me._Text = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary> Indexnummer (zur internen Zuordnung des messbaren Prozesses).
        ''' Es werden ausschließlich positive Zahlen gespeichert, bei der Übergabe negativer Werte
        ''' wird NULL (Zero) gespeichert. </summary>
        Public Property Index() As Integer
            Get
                Return Me._Index
            End Get
            Set(ByVal value As Integer)
                ' Negative indexes are stored as 0, so 0 is both a valid index and the result of
                ' any negative input.
                If value < 0 Then value = 0
                Me._Index = value
            End Set
        End Property

        ''' <summary> Minimum-Zielwert für den messbaren Prozess. </summary>
        Public Property ValueMin() As Long
            Get
                Return Me._MinVal
            End Get
            Set(ByVal value As Long)
                Me._MinVal = value
            End Set
        End Property

        ''' <summary> Maximum-Zielwert für den messbaren Prozess. </summary>
        Public Property ValueMax() As Long
            Get
                Return Me._MaxVal
            End Get
            Set(ByVal value As Long)
                Me._MaxVal = value
            End Set
        End Property

        ''' <summary> Aktueller Wert des messbaren Prozesses. </summary>
        Public Property Value() As Long
            Get
                Return Me._CrntVal
            End Get
            Set(ByVal value As Long)
                Me._CrntVal = value
            End Set
        End Property

        ''' <summary> Minimum-Wert für den messbaren Prozess als 32 Bit-Zahl. </summary>
        Public Property ValueMinI32() As Integer
            Get
                ' Values outside the Int32 range saturate instead of overflowing: 5,000,000,000
                ' reads as 2,147,483,647 and -5,000,000,000 as -2,147,483,648. The setter widens
                ' without loss.
                Select Case Me._MinVal
                    Case Is < Int32.MinValue
                        Return Int32.MinValue
                    Case Is > Int32.MaxValue
                        Return Int32.MaxValue
                    Case Else
                        Return CType(Me._MinVal, Integer)
                End Select
            End Get
            Set(ByVal value As Integer)
                Me._MinVal = value
            End Set
        End Property

        ''' <summary> Maximum-Wert für den messbaren Prozess als 32 Bit-Zahl. </summary>
        Public Property ValueMaxI32() As Integer
            Get
                Select Case Me._MaxVal
                    Case Is < Int32.MinValue
                        Return Int32.MinValue
                    Case Is > Int32.MaxValue
                        Return Int32.MaxValue
                    Case Else
                        Return CType(Me._MaxVal, Integer)
                End Select
            End Get
            Set(ByVal value As Integer)
                Me._MaxVal = value
            End Set
        End Property

        ''' <summary> Aktueller Wert des messbaren Prozesses als 32 Bit-Zahl. </summary>
        Public Property ValueI32() As Integer
            Get
                Select Case Me._CrntVal
                    Case Is < Int32.MinValue
                        Return Int32.MinValue
                    Case Is > Int32.MaxValue
                        Return Int32.MaxValue
                    Case Else
                        Return CType(Me._CrntVal, Integer)
                End Select
            End Get
            Set(ByVal value As Integer)
                Me._CrntVal = value
            End Set
        End Property

        ''' <summary> Schreibt die übergebenen Werte in die Eigenschaften (Minimum = 0). </summary>
        Public Sub SetData(ByVal Crnt As Integer, ByVal Max As Integer)
            ' The overloads without Min always reset ValueMin to 0. Crnt is not checked against
            ' Max here, only later in CheckData.
            Me.ValueMin = 0
            Me.ValueMax = Max
            Me.Value = Crnt
        End Sub

        ''' <summary> Schreibt die übergebenen Werte in die Eigenschaften (Minimum = 0). </summary>
        Public Sub SetData(ByVal Crnt As Long, ByVal Max As Long)
            Me.ValueMin = 0
            Me.ValueMax = Max
            Me.Value = Crnt
        End Sub

        ''' <summary> Schreibt die übergebenen Werte in die Eigenschaften (Minimum = 0). </summary>
        Public Sub SetData(ByVal Crnt As Long, ByVal Max As Long, ByVal xText As String)
            Me.ValueMin = 0
            Me.ValueMax = Max
            Me.Value = Crnt
            Me.Text = xText
        End Sub

        ''' <summary> Schreibt die übergebenen Werte in die Eigenschaften (Minimum = 0). </summary>
        Public Sub SetData(ByVal Crnt As Long, ByVal Max As Long, ByVal xText As String, ByVal xIndex As Integer)
            Me.ValueMin = 0
            Me.ValueMax = Max
            Me.Value = Crnt
            Me.Text = xText
            Me.Index = xIndex
        End Sub

        ''' <summary> Schreibt die übergebenen Werte in die Eigenschaften. </summary>
        Public Sub SetData(ByVal Min As Long, ByVal Crnt As Long, ByVal Max As Long, ByVal xText As String, ByVal xIndex As Integer)
            ' Only this overload sets a minimum other than 0. The argument order is Min, Crnt,
            ' Max, unlike the wire order min, max, current.
            Me.ValueMin = Min
            Me.ValueMax = Max
            Me.Value = Crnt
            Me.Text = xText
            Me.Index = xIndex
        End Sub

        ''' <summary> Erzeugt eine Event-Argument-Instanz mit den Daten des Pakets. Validiert die Daten dabei. </summary>
        Public Function GetEventArg() As KsDx3ProgressEventArgs
            ' CheckData normalises the fields of this instance, so reading the event argument also
            ' changes ValueMin, ValueMax and Value. Example: Min 10, Max 0, Value 20 becomes Min
            ' 0, Max 10, Value 10.
            Me.CheckData()
            Return New KsDx3ProgressEventArgs(Me._MinVal, Me._CrntVal, Me._MaxVal, Me._Text, Me._Index)
        End Function

#End Region ' Public-Eigenschaften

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
                ' Normalising before writing guarantees ValueMin <= Value <= ValueMax on the wire.
                Me.CheckData()
                ' The writer is not disposed, since disposing a BinaryWriter also closes the
                ' stream it wraps, which is _Data.
                With New IO.BinaryWriter(Me._Data)
                    ' Wire layout is the Int32 index, then Int64 min, max and current value in
                    ' that order (28 bytes), then the text. SetInheritedData reads the same order,
                    ' so both must change together.
                    .Write(Me._Index)
                    .Write(Me._MinVal)
                    .Write(Me._MaxVal)
                    .Write(Me._CrntVal)
                    Me._txtHlp.WriteStringUTF8(.BaseStream, Me._Text)
                End With
            Catch ex As Exception
                Me._LastExcpt = ex
                GetInheritedData = False
            End Try
        End Function

        ''' <summary> Schließt aus vorliegenden Rohdaten die vom Paket überlieferten Informationen und gibt sie in den eigenen Member-Variablen und eigenen Eigenschaften aus. </summary>
        ''' <returns> TRUE bei Erfolg, sonderweise FALSE. </returns>
        Protected Overrides Function SetInheritedData() As Boolean
            ' -1 marks that the position was never read. The Finally block restores it only
            ' otherwise, on success and on failure alike.
            Dim Pos As Long = -1
            Try
                Me._LastExcpt = Nothing
                SetInheritedData = True    ' Annahme
                ' A missing stream becomes an empty one, so the first read throws at end of stream
                ' and the method returns False with the exception in _LastExcpt.
                If Me._Data Is Nothing Then Me._Data = New IO.MemoryStream
                Pos = Me._Data.Position
                Me._Data.Position = 0
                With New IO.BinaryReader(Me._Data)
                    ' Index goes through its setter, so a negative received value becomes 0. The
                    ' other fields are taken raw and normalised by CheckData below.
                    Me.Index = .ReadInt32
                    Me._MinVal = .ReadInt64
                    Me._MaxVal = .ReadInt64
                    Me._CrntVal = .ReadInt64
                    Me._Text = Me._txtHlp.ReadStringUTF8(.BaseStream)
                End With
                Me.CheckData()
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

#Region " Hilfsfunktionen "

        ''' <summary> Validiert die Daten aus der Struktur. </summary>
        Private Sub CheckData()
            Dim x As Long
            Try
                ' Min greater than Max is treated as swapped bounds, not as an error. Afterwards
                ' the current value is clamped into the range. Example: Min 0, Max 100, Value 150
                ' becomes Value 100.
                If Me._MinVal > Me._MaxVal Then
                    x = Me._MinVal
                    Me._MinVal = Me._MaxVal
                    Me._MaxVal = x
                End If
                If Me._CrntVal < Me._MinVal Then Me._CrntVal = Me._MinVal
                If Me._CrntVal > Me._MaxVal Then Me._CrntVal = Me._MaxVal
            Catch
            End Try
        End Sub

#End Region ' Hilfsfunktionen

    End Class

#End Region ' Progress-Paket

End Namespace
