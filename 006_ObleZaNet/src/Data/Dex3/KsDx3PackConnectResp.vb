Namespace Data.Dex3

#Region " Verbindungsinitialisierungs-Antwort - Paket "

    ''' <summary> Server- wie Client-seitiges Paket zur Quittung einer Verbindungsanforderung des Classicode-Protokoll-Typs.
    ''' Nutzdaten: <list type="bullet">
    ''' <item>Flags als Int32 (Client &lt; Server)</item>
    ''' <item>Timeout (allgemein) als Int32 (Client &lt; Server)</item>
    ''' <item>Timeout (serverseitig) als Int32 (Client &lt; Server)</item>
    ''' <item>Timeout (Kommandoeingabe) als Int32 (Client &lt; Server)</item>
    ''' <item>Max. Sendpaket-Größe an den Server als Int32 (Client &lt; Server)</item>
    ''' <item>Max. Empfangspaket-Größe vom Server als Int32 (Client &lt; Server)</item>
    ''' <item>Gültigkeitsende der Verbindung als UTC-Datum in Sekunden kodiert als Int32 (Client &lt; Server)</item>
    ''' <item>Beginn der laufenden Verbindung als UTC-Datum in Sekunden kodiert als Int32 (Client &lt; Server)</item>
    ''' <item>Vom Client zu verwendende Chiffrierungs-Methode als Int32 (Client &lt; Server)</item>
    ''' <item>Vom Client zu verwendende Hashing-Methode als Int32 (Client &lt; Server)</item>
    ''' <item>Servertext als UTF8-Text (Client &lt; Server)</item>
    ''' <item>Servername als UTF8-Text (Client &lt; Server)</item>
    ''' </list>
    ''' Kann immer unverschlüsselt gesendet werden, die Definitionswerte für Verschlüsselung und Signatur-Generierung sind jedoch hierin enthalten.
    ''' </summary>
    Public Class KsDx3PackConnectResp : Inherits KsDx3PackageBase

#Region " Const - Grenzwerte "

        ''' <summary> Minimalgrenze für Paketgrößen. </summary>
        Private Const cSetMinPackSize As Integer = 20
        ''' <summary> Minimalgrenze der Gültigkeitsdauer von Kommandosequenzen (30 Sekunden). </summary>
        Private Const cSetMinTmeOutCmd As Integer = 30
        ''' <summary> Minimalgrenze für die festgelegte Verbindungstrennungsverzögerung bei Inaktivität des Servers (5 Sekunden). </summary>
        Private Const cSetMinTmeOutActn As Integer = 5
        ''' <summary> Minimum Timeout Server, Min. 15 Sekunden, da die Anzeigehäufigkeit (Asynchrone Serverantwort-Warndialoge) auf 15 Sekunden festgelegt ist. </summary>
        Private Const cSetMinTmeOutSvr As Integer = 15  ' Max. alle 15 Sekunden ein Warn- bzw. Antwortdialog beim Client (wenn deaktiviert kann der Client festlegen, dass der Server in gleicher Rate Statusabfragen, die keine Serverpakete sind, liefert)

#End Region ' Const - Grenzwerte

#Region " Flags / Bitmaskenfeld "

        '---- Flag-Bitmaske ----
        ''' <summary> Bitmaske zum Feld Flags: Einloggen des Users erforderlich </summary>
        Private Const cFlgSignIn As Integer = 2 ^ 0                 ' Bit0
        ''' <summary> Bitmaske zum Feld Flags: Rollierendes Verbindungstrennungs-Timeout verwenden </summary>
        Private Const cFlgSlideTO As Integer = 2 ^ 1                ' Bit1
        ''' <summary> Bitmaske zum Feld Flags: Client kann mehrfache Prozesse anstoßen und Paketdaten unterschiedlicher Prozesse empfangen </summary>
        Private Const cFlgMultiProcess As Integer = 2 ^ 2           ' Bit2
        ''' <summary> Bitmaske zum Feld Flags: Der Server bestätigt die Aktionsereignisse, Eingangstextbox-Daten, Mehrzeilentext-Etikett-Updates und Prozess-Ladebalken-Daten </summary>
        Private Const cFlgConfDataInp As Integer = 2 ^ 3            ' Bit3
        ''' <summary> Bitmaske zum Feld Flags: Der Client bestätigt die Ausgangstextbox-Daten. </summary>
        Private Const cFlgConfDataOut As Integer = 2 ^ 4            ' Bit4
        ''' <summary> Bitmaske zum Feld Flags: Server bestätigt die Erledigung von Prozessen. </summary>
        Private Const cFlgWithProcEnd As Integer = 2 ^ 5           ' Bit5

#End Region ' Flags / Bitmaskenfeld

#Region " Private Felder "

        ''' <summary>
        ''' The bit masks are sign-in 1, sliding timeout 2, multi-process 4, server confirms input
        ''' 8, client confirms output 16 and process end 32. Example: sign-in plus server
        ''' confirmation is 1 + 8 = 9. Bits above 5 are kept as received, since the field is read
        ''' raw.
        ''' </summary>
        Private _Flags As Integer                   ' Bit0 = Benutzer muss sich einloggen (wenn TRUE, wird SignIn verlangt)
        Private _ConnUpTo As Date                   ' Gültigkeitsende der Verbindung als UTC-Datum
        Private _ConnStart As Date                  ' Beginn der laufenden Verbindung als UTC-Datum
        Private _TimeOutAction As Integer           ' Trennung der Verbindung zum Hostserver bei Inaktivität in Sekunden
        Private _TimeOutServer As Integer           ' Timeout für die Initialisierung durch den Server in Sekunden.
        Private _TimeOutCommand As Integer          ' Timeout zwischen zwei Kommandos in Sekunden (Verlässt den Verbindungszustand)
        Private _CryptNeed As KsDx3PackageCryptType ' Client muss die gewünschte Chiffrierungsmethode einhalten
        Private _HashNeed As KsDx3PackageHashType   ' Client muss die gewünschte Hashmethode einhalten
        Private _PackSizeFromSvr As Integer         ' Maximale Größe eines Paketes, welches der Server an den Client senden kann
        Private _PackSizeToSvr As Integer           ' Maximale Größe eines Paketes, welches der Client an den Server senden kann
        Private _Server As String                   ' Servertext als Name, Version, ... kodiert als normaler Text (UTF8) – Maximal 256 Zeichen
        Private _ServerName As String               ' Servername als normaler Text (UTF8) – Maximal 256 Zeichen

        ''' <summary> Hilfsinstanz zur direkten Zuweisung der Flag-Eigenschaftswerte in das Feld der definierenden Einzelbytes. </summary>
        Private ReadOnly _FlgHdlr As Common20.KsStdInstHelper
        ''' <summary> Hilfsklasse zur Umwandlung von Strings in Binärdaten. </summary>
        Private ReadOnly _txtHlp As Common20.BinData.KsBinConvertHelper

#End Region ' Private Felder

#Region " Konstruktoren "

        ''' <summary> Standard-Konstruktor ohne Hashmethode und Crypt-Klasse.
        ''' Die Klasse kann grundsätzlich sowohl für eingehende wie auch abgehende Pakete instanziert werden.
        ''' </summary>
        Public Sub New()
            ' The helpers are created here because the fields are ReadOnly without an initialiser.
            ' Any further constructor must create them as well.
            Me._PackageType = KsDx3PackageTypes.ConnectResp    ' Das Paket sendet der Server.
            Me._FlgHdlr = New Common20.KsStdInstHelper
            Me._txtHlp = New Common20.BinData.KsBinConvertHelper
        End Sub

        ''' <summary>
        ''' Builds the connect response from a received base package.
        ''' </summary>
        Public Sub New(ByVal SourcePackage As KsDx3PackageBase)
            Me.New()
            MyBase.SetDataFromBaseClass(SourcePackage)
        End Sub

#End Region ' Konstruktoren

#Region " Public-Eigenschaften "

        ''' <summary> Erzeugungsrichtung des Pakets - ReadOnly </summary>
        Public ReadOnly Property PackageType() As KsDx3PackageTypes
            Get
                Return MyBase._PackageType
            End Get
        End Property

        ''' <summary> TRUE = Benutzer muss sich anmelden, sonst bleibt der löst die Verbindung, sobald er nicht erfolgreich angemeldet ist, der Verbindung fern. </summary>
        Public Property NeedSignIn() As Boolean
            Get
                Return Me._FlgHdlr.FlgState(Me._Flags, cFlgSignIn)
            End Get
            Set(ByVal value As Boolean)
                Me._FlgHdlr.FlgHandle(Me._Flags, cFlgSignIn, value)
            End Set
        End Property

        ''' <summary> TRUE = Serverseitig befindliche Timeout-Zeitzählungen werden immer auf die Voreinstellungswerte zurückgestellt, wenn ein Paket empfangen wird,
        ''' sonst muss der Client zwecks Erhaltens der Verbindung serverseitig lokalisierte Pakete im Voreinstellungs-Intervall senden. </summary>
        Public Property SlidingDuration() As Boolean
            Get
                Return Me._FlgHdlr.FlgState(Me._Flags, cFlgSlideTO)
            End Get
            Set(ByVal value As Boolean)
                Me._FlgHdlr.FlgHandle(Me._Flags, cFlgSlideTO, value)
            End Set
        End Property

        ''' <summary> Client kann mehrfache Prozesse anstoßen und Paketdaten unterschiedlicher Prozesse empfangen. </summary>
        Public Property AllowMixedProcessData() As Boolean
            Get
                Return Me._FlgHdlr.FlgState(Me._Flags, cFlgMultiProcess)
            End Get
            Set(ByVal value As Boolean)
                Me._FlgHdlr.FlgHandle(Me._Flags, cFlgMultiProcess, value)
            End Set
        End Property

        ''' <summary> Vorgesehene Paketverschlüsselungsmethode </summary>
        Public Property NeedPackageCrypt() As KsDx3PackageCryptType
            Get
                Return Me._CryptNeed
            End Get
            Set(ByVal value As KsDx3PackageCryptType)
                Me._CryptNeed = value
            End Set
        End Property

        ''' <summary> Vorgesehene Datensignatur-Generierungsmethode </summary>
        Public Property NeedPackageHash() As KsDx3PackageHashType
            Get
                Return Me._HashNeed
            End Get
            Set(ByVal value As KsDx3PackageHashType)
                Me._HashNeed = value
            End Set
        End Property

        ''' <summary> TRUE = Der Server bestätigt die Datenübermittlung, die Aktionsereignisse, Eingangstextbox-Daten, Mehrzeilentext-Etikett-Updates und derartiges. 
        ''' Flags(Bit3) </summary>
        Public Property ServerConfirmsInput() As Boolean
            Get
                Return Me._FlgHdlr.FlgState(Me._Flags, cFlgConfDataInp)
            End Get
            Set(ByVal value As Boolean)
                Me._FlgHdlr.FlgHandle(Me._Flags, cFlgConfDataInp, value)
            End Set
        End Property

        ''' <summary> TRUE = Die Clients bestätigen die Verarbeitung der Ausgabedaten mittels Quittungspaket.
        ''' Flags(Bit4) </summary>
        Public Property ConfirmServerOutput() As Boolean
            Get
                Return Me._FlgHdlr.FlgState(Me._Flags, cFlgConfDataOut)
            End Get
            Set(ByVal value As Boolean)
                Me._FlgHdlr.FlgHandle(Me._Flags, cFlgConfDataOut, value)
            End Set
        End Property

        ''' <summary> TRUE = Serverseitig angestoßene Prozesse werden mit einem Prozess-Vollendungs-Paket (leer) abgeschlossen.
        ''' Flags(Bit5) </summary>
        Public Property WithProcessEnd() As Boolean
            Get
                Return Me._FlgHdlr.FlgState(Me._Flags, cFlgWithProcEnd)
            End Get
            Set(ByVal value As Boolean)
                Me._FlgHdlr.FlgHandle(Me._Flags, cFlgWithProcEnd, value)
            End Set
        End Property

        ''' <summary> Timeout für die Initialisierung durch den Server in Sekunden.
        ''' Minimum 15 Sekunden, da die Anzeigehäufigkeit (Asynchrone Serverantwort-Warndialoge) auf 15 Sekunden festgelegt ist. </summary>
        Public Property TimeOutServerResponse() As Integer
            Get
                Return Me._TimeOutServer
            End Get
            Set(ByVal value As Integer)
                ' Raised to at least 15 seconds; larger values pass unchanged, with no upper
                ' limit.
                If value < cSetMinTmeOutSvr Then value = cSetMinTmeOutSvr
                Me._TimeOutServer = value
            End Set
        End Property

        ''' <summary> Gültigkeitsende der Verbindung als lokale Zeit, die intern in UTC umgewandelt wird. </summary>
        Public Property ConnectionValidUpTo() As DateTime
            Get
                Return Me._ConnUpTo
            End Get
            Set(ByVal value As DateTime)
                ' Local times are converted to UTC. Unspecified times are only relabelled as UTC
                ' with the same ticks, so they are taken as UTC already. This matters because
                ' Subtract ignores Kind when the seconds are computed for the wire.
                Select Case value.Kind
                    Case DateTimeKind.Local
                        value = value.ToUniversalTime
                    Case DateTimeKind.Unspecified
                        value = New Date(value.Ticks, DateTimeKind.Utc)
                End Select
                Me._ConnUpTo = value
            End Set
        End Property

        ''' <summary> Beginn der laufenden Verbindung als lokale Zeit, die intern in UTC umgewandelt wird. </summary>
        Public Property ConnectionStart() As DateTime
            Get
                Return Me._ConnStart
            End Get
            Set(ByVal value As DateTime)
                ' Same conversion as in ConnectionValidUpTo, so both dates share one time base.
                Select Case value.Kind
                    Case DateTimeKind.Local
                        value = value.ToUniversalTime
                    Case DateTimeKind.Unspecified
                        value = New Date(value.Ticks, DateTimeKind.Utc)
                End Select
                Me._ConnStart = value
            End Set
        End Property

        ''' <summary> Trennung der Verbindung zum Hostserver bei Inaktivität in Sekunden. </summary>
        Public Property TimeoutAction() As Integer
            Get
                Return Me._TimeOutAction
            End Get
            Set(ByVal value As Integer)
                ' Raised to at least 5 seconds; there is no upper limit.
                If value < cSetMinTmeOutActn Then value = cSetMinTmeOutActn
                Me._TimeOutAction = value
            End Set
        End Property

        ''' <summary> Timeout zwischen zwei Kommandos in Sekunden (Verlässt den Verbindungszustand) 
        ''' Min. 30 Sekunden, da eine Eingabedauer selten kürzer als 30 Sekunden ist (es werden Tastatureingaben, Textauswahl aus Maus etc. unterschieden!). </summary>
        Public Property TimeoutCommand() As Integer
            Get
                Return Me._TimeOutCommand
            End Get
            Set(ByVal value As Integer)
                ' Raised to at least 30 seconds; there is no upper limit.
                If value < cSetMinTmeOutCmd Then value = cSetMinTmeOutCmd
                Me._TimeOutCommand = value
            End Set
        End Property

        ''' <summary> Servertext als Name, Version, ... kodiert als normaler Text (UTF8) – Maximal 256 Zeichen. </summary>
        Public Property Server() As String
            Get
                Return Me._Server
            End Get
            Set(ByVal value As String)
                ' Nothing becomes an empty string and outer whitespace is trimmed.
                Me._Server = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary> Servernamen als normaler Text (UTF8) – Maximal 256 Zeichen. </summary>
        Public Property ServerName() As String
            Get
                Return Me._ServerName
            End Get
            Set(ByVal value As String)
                Me._ServerName = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary> Eine Größenangabe in Bytes für die maximale Größe eines Paketes, welches der Client an den Server senden kann. </summary>
        Public Property MaxPackSizeToServer() As Integer
            Get
                Return Me._PackSizeToSvr
            End Get
            Set(ByVal value As Integer)
                ' Raised to at least 20 bytes; there is no upper limit.
                If value < cSetMinPackSize Then value = cSetMinPackSize
                Me._PackSizeToSvr = value
            End Set
        End Property

        ''' <summary> Maximale Größe in Bytes eines Paketes, welches der Server an den Client senden kann. </summary>
        Public Property MaxPackSizeFromServer() As Integer
            Get
                Return Me._PackSizeFromSvr
            End Get
            Set(ByVal value As Integer)
                ' Raised to at least 20 bytes, the same minimum as for packets to the server.
                If value < cSetMinPackSize Then value = cSetMinPackSize
                Me._PackSizeFromSvr = value
            End Set
        End Property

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
                ' This is the base date for both second counts. SetInheritedData must use the same
                ' one, or every received date shifts.
                Dim dtFrstBase As New Date(2010, 1, 1, 0, 0, 0, DateTimeKind.Utc)
                With New IO.BinaryWriter(Me._Data)
                    .Write(Me._Flags)
                    .Write(Me._TimeOutAction)
                    .Write(Me._TimeOutServer)
                    .Write(Me._TimeOutCommand)
                    .Write(Me._PackSizeToSvr)
                    .Write(Me._PackSizeFromSvr)
                    ' Seconds since the base date are converted with CType, which rounds to the
                    ' nearest whole second and throws OverflowException outside the Int32 range.
                    ' That exception is caught below and makes the method return False. Example:
                    ' one hour after the base gives 3600. Int32 covers about 68 years either side
                    ' of the base, so a date left at its default value cannot be written.
                    .Write(CType(Me._ConnUpTo.Subtract(dtFrstBase).TotalSeconds, Integer))
                    .Write(CType(Me._ConnStart.Subtract(dtFrstBase).TotalSeconds, Integer))
                    ' The crypt and hash methods travel as Int32, giving ten Int32 values (40
                    ' bytes) before the two strings.
                    .Write(CType(Me._CryptNeed, Integer))
                    .Write(CType(Me._HashNeed, Integer))
                    ' The server text and server name come last, in this order, matching
                    ' SetInheritedData.
                    Me._txtHlp.WriteStringUTF8(.BaseStream, Me._Server)
                    Me._txtHlp.WriteStringUTF8(.BaseStream, Me._ServerName)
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
                If Me._Data Is Nothing Then Me._Data = New IO.MemoryStream
                Pos = Me._Data.Position
                Me._Data.Position = 0
                Dim dtFrstBase As New Date(2010, 1, 1, 0, 0, 0, DateTimeKind.Utc)
                With New IO.BinaryReader(Me._Data)
                    ' Reads must follow the write order in GetInheritedData exactly. Flags and the
                    ' crypt and hash methods are stored raw; CType to an enum accepts any Int32,
                    ' whether or not it is a defined member.
                    Me._Flags = .ReadInt32
                    ' Timeouts and sizes go through their setters, so received values below the
                    ' minimums are raised to them. The fields start at 0 and GetInheritedData
                    ' writes the fields directly, so an unset timeout is sent as 0 and becomes the
                    ' minimum only on the receiving side.
                    Me.TimeoutAction = .ReadInt32
                    Me.TimeOutServerResponse = .ReadInt32
                    Me.TimeoutCommand = .ReadInt32
                    Me.MaxPackSizeToServer = .ReadInt32
                    Me.MaxPackSizeFromServer = .ReadInt32
                    ' AddSeconds keeps the UTC kind of the base date, so the setter stores the
                    ' value unchanged.
                    Me.ConnectionValidUpTo = dtFrstBase.AddSeconds(.ReadInt32)
                    Me.ConnectionStart = dtFrstBase.AddSeconds(.ReadInt32)
                    Me._CryptNeed = CType(.ReadInt32, KsDx3PackageCryptType)
                    Me._HashNeed = CType(.ReadInt32, KsDx3PackageHashType)
                    Me._Server = Me._txtHlp.ReadStringUTF8(.BaseStream)
                    Me._ServerName = Me._txtHlp.ReadStringUTF8(.BaseStream)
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

#End Region ' Verbindungsinitialisierungs-Antwort - Paket

End Namespace
