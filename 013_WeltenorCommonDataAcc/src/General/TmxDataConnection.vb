Imports System.Threading
Imports Weltenor.Common.Tools
Imports Weltenor.Common.Tools.TmxLogSys
Imports Weltenor.Common.Tools.Security

Namespace General


    ''' <summary>
    ''' Aufnahme der Verbindungsinformationen aus oder für
    ''' die Datenbank
    ''' </summary>
    <Serializable()> _
<TmxCodeInfo("Max Beispiel", "2009-12-06", "0.11.7", LastChangeDesc:="Fehler auf Null-Verweise beseitigt")> _
    Public Class TmxDataConnection

    Private _ConnMainName As String = String.Empty
    Private _ConnMainDesc As String = String.Empty
    ''' <summary>
    ''' User des Anmelders
    ''' </summary>
    Private _StrUsername As String = String.Empty
    ''' <summary>
    ''' Datenbankkennwort
    ''' </summary>
    <NonSerialized()> Private _StrPassWord As String = String.Empty
    ''' <summary>
    ''' Firma, dir angemeldet ist
    ''' </summary>
    Private _StrCompany As String = String.Empty
    ''' <summary>
    ''' ID der Firma, für die angemeldet ist
    ''' </summary>
    Private _IntCompanyID As Integer = 0
    ''' <summary>
    ''' Name des Client-Computers
    ''' </summary>
    Private _StrComp As String = My.Computer.Name
    ''' <summary>
    ''' Name der Client-Anwendung
    ''' </summary>
    <NonSerialized()> Private _StrProg As String = My.Application.Info.AssemblyName
    ''' <summary>
    ''' Status als Admin
    ''' </summary>
    Private _BooIsTmxAdmin As Boolean
    ''' <summary>
    ''' Jahr der Datenbank
    ''' </summary>
    Private _IntDbYear As Integer = 2000
    ''' <summary>
    ''' Intervall, in dem Verbindungen erneuert werden
    ''' </summary>
    Private _IntLiveSign As Integer = 300
    ''' <summary>
    ''' Lock-Objekt
    ''' </summary>
    Private _lckObj As New Object
    ''' <summary>
    ''' ID der aktuellen Session
    ''' </summary>
    Private _SessionID As String = String.Empty

    ''' <summary>
    ''' Alle bekannten Verbindungen der Datenbank
    ''' </summary>
    <NonSerialized()> Private _TmxConns As New TmxConnectionDict

    ''' <summary>
    ''' Keeps the field defaults: local computer name, assembly name, year 2000 and a 300-second
    ''' live-sign interval.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Instanzieren
    ''' </summary>
    ''' <param name="Username">Username der Datanbank</param>
    ''' <param name="Password">Passwort für die Datenbank</param>
    Public Sub New(ByVal Username As String, ByVal Password As String)
      ' Goes through the property setters so the same normalisation applies here as for later
      ' assignments.
      Me.UserName = Username
      Me.PassWord = Password
    End Sub

    ''' <summary>
    ''' Instanzieren
    ''' </summary>
    ''' <param name="Username">Username der Datanbank</param>
    ''' <param name="Password">Passwort für die Datenbank</param>
    Public Sub New(ByVal Username As String, _
                   ByVal Password As String, _
                   ByVal ProgID As String)
      Me.UserName = Username
      Me.PassWord = Password
      Me.ProgIdInstance = ProgID
    End Sub

    ''' <summary>
    ''' Instanzieren
    ''' </summary>
    ''' <param name="Username">Username der Datanbank</param>
    ''' <param name="Password">Passwort für die Datenbank</param>
    Public Sub New(ByVal Username As String, _
                   ByVal Password As String, _
                   ByVal CompanyID As Integer, _
                   ByVal ProgID As String)
      Me.UserName = Username
      Me.PassWord = Password
      Me.CompanyID = CompanyID
      Me.ProgIdInstance = ProgID
    End Sub

    ''' <summary>
    ''' Instanzieren
    ''' </summary>
    ''' <param name="Username">Username der Datanbank</param>
    ''' <param name="Password">Passwort für die Datenbank</param>
    Public Sub New(ByVal Username As String, _
                   ByVal Password As String, _
                   ByVal Company As String, _
                   ByVal ProgID As String)
      Me.UserName = Username
      Me.PassWord = Password
      Me.Company = Company
      Me.ProgIdInstance = ProgID
    End Sub

    ''' <summary>
    ''' Instanzieren
    ''' </summary>
    ''' <param name="Username">Username der Datanbank</param>
    ''' <param name="Password">Passwort für die Datenbank</param>
    Public Sub New(ByVal Username As String, _
                   ByVal Password As String, _
                   ByVal CompanyID As Integer, _
                   ByVal Company As String, _
                   ByVal ProgID As String)
      Me.UserName = Username
      Me.PassWord = Password
      Me.CompanyID = CompanyID
      Me.Company = Company
      Me.ProgIdInstance = ProgID
    End Sub

    ''' <summary>
    ''' Instanzieren
    ''' </summary>
    ''' <param name="Username">Username der Datanbank</param>
    ''' <param name="Password">Passwort für die Datenbank</param>
    Public Sub New(ByVal Username As String, _
                   ByVal Password As String, _
                   ByVal CompanyID As Integer, _
                   ByVal Company As String, _
                   ByVal CurrentComputer As String, _
                   ByVal ProgID As String)
      Me.UserName = Username
      Me.PassWord = Password
      Me.CompanyID = CompanyID
      Me.Company = Company
      Me.CurrentComputer = CurrentComputer
      Me.ProgIdInstance = ProgID
    End Sub

    ''' <summary>
    ''' Connection Name
    ''' </summary>
    Public ReadOnly Property MainConnName() As String
      Get
        ' Concatenating with String.Empty turns a Nothing name into an empty string, so callers
        ' never get Nothing.
        If _TmxConns Is Nothing Then Return String.Empty
        Return String.Empty & _TmxConns.Name
      End Get
    End Property

    ''' <summary>
    ''' Connection Description
    ''' </summary>
    Public ReadOnly Property MainConnDesc() As String
      Get
        If _TmxConns Is Nothing Then Return String.Empty
        Return String.Empty & _TmxConns.Description
      End Get
    End Property

    ''' <summary>
    ''' Username der Verbindung
    ''' </summary>
    Public Property UserName() As String
      Get
        SyncLock _lckObj
          Return _StrUsername
        End SyncLock
      End Get
      Set(ByVal value As String)
        SyncLock _lckObj
          ' Nothing becomes an empty string. The connection dictionary gets the same value so both
          ' always hold the same main user.
          _StrUsername = String.Empty & value
          If _TmxConns Is Nothing Then
            _TmxConns = New TmxConnectionDict
          End If
          _TmxConns.MainUserName = _StrUsername
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Passwort für die Datenbank
    ''' </summary>
    Public Property PassWord() As String
      Get
        SyncLock _lckObj
          Return _StrPassWord
        End SyncLock
      End Get
      Set(ByVal value As String)
        SyncLock _lckObj
          _StrPassWord = String.Empty & value
          ' _TmxConns is not serialized, so after deserialization it is Nothing. It is recreated
          ' before the password is handed on.
          If _TmxConns Is Nothing Then
            _TmxConns = New TmxConnectionDict
          End If
          _TmxConns.MainPwd = _StrPassWord
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Firma, für die eingeloggt ist
    ''' </summary>
    Public Property Company() As String
      Get
        SyncLock _lckObj
          Return _StrCompany
        End SyncLock
      End Get
      Set(ByVal value As String)
        SyncLock _lckObj
          ' Nothing is stored as an empty string, as for the other string properties.
          _StrCompany = String.Empty & value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' ID der Firma, für die eingeloggt ist
    ''' </summary>
    Public Property CompanyID() As Integer
      Get
        SyncLock _lckObj
          Return _IntCompanyID
        End SyncLock
      End Get
      Set(ByVal value As Integer)
        SyncLock _lckObj
          _IntCompanyID = value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Name des PCs, an dem eingeloggt ist
    ''' </summary>
    Public Property CurrentComputer() As String
      Get
        SyncLock _lckObj
          Return _StrComp
        End SyncLock
      End Get
      Set(ByVal value As String)
        SyncLock _lckObj
          _StrComp = String.Empty & value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Prog-Id der Instanz
    ''' </summary>
    Public Property ProgIdInstance() As String
      Get
        SyncLock _lckObj
          Return _StrProg
        End SyncLock
      End Get
      Set(ByVal value As String)
        SyncLock _lckObj
          _StrProg = String.Empty & value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Kennung, ob der Nutzer ein Admin ist (false=nicht Admin)
    ''' </summary>
    Public Property IsTmxAdmin() As Boolean
      Get
        SyncLock _lckObj
          Return _BooIsTmxAdmin
        End SyncLock
      End Get
      Set(ByVal value As Boolean)
        SyncLock _lckObj
          _BooIsTmxAdmin = value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Datenbankereignisjahr
    ''' </summary>
    Public Property DbYear() As Integer
      Get
        SyncLock _lckObj
          Return _IntDbYear
        End SyncLock
      End Get
      Set(ByVal value As Integer)
        SyncLock _lckObj
          ' Clamped to 2000..2049, for example 1995 becomes 2000 and 2060 becomes 2049.
          If value < 2000 Then
            _IntDbYear = 2000
          ElseIf value > 2049 Then
            _IntDbYear = 2049
          Else
            _IntDbYear = value
          End If
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Intervall, in dem Verbindungen akualisiert werden [in Sekunden; 0 = keine Aktalisierung]
    ''' </summary>
    Public Property LiveSignIntervall() As Integer
      Get
        SyncLock _lckObj
          Return _IntLiveSign
        End SyncLock
      End Get
      Set(ByVal value As Integer)
        SyncLock _lckObj
          ' Zero turns refreshing off. Any other value below 10, negatives included, becomes 10,
          ' and anything above 3600 becomes 3600. For example, -5 gives 10 and 7200 gives 3600.
          If value < 10 Then
            If value <> 0 Then
              value = 10
            Else
              value = 0
            End If
          ElseIf value > 3600 Then
            value = 3600
          End If
          _IntLiveSign = value
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Alle bekannten Verbindungen der Datenbank
    ''' </summary>
    Public Property Connections() As TmxConnectionDict
      Get
        SyncLock _lckObj
          Return _TmxConns
        End SyncLock
      End Get
      Set(ByVal value As TmxConnectionDict)
        SyncLock _lckObj
          ' Nothing is replaced by an empty dictionary, so this setter never leaves the field
          ' unset.
          If value Is Nothing Then
            _TmxConns = New TmxConnectionDict
          Else
            _TmxConns = value
          End If
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Session-ID der Verbindung
    ''' </summary>
    Public Property SessionID() As String
      Get
        SyncLock _lckObj
          Return _SessionID
        End SyncLock
      End Get
      Set(ByVal value As String)
        SyncLock _lckObj
          ' Trimmed because the session ID feeds the check value, and surrounding blanks would
          ' change the hash.
          _SessionID = (String.Empty & value).Trim
        End SyncLock
      End Set
    End Property

    ''' <summary>
    ''' Prüfsumme erstellen
    ''' </summary>
    ''' <param name="FromUserName">False = Prüfsumme aus Username und Sessionid, true = Prüfsumme nur aus Usernamen</param>
    ''' <returns>Base64-kodierte Prüfsumme</returns>
    Public Function GetCheckVal(ByVal FromUserName As Boolean) As String
      ' The whole computation holds the lock, so password, user name and session ID come from one
      ' consistent state. The key comes from the password via TmxCrytography.MakeKeyQuavito, so
      ' changing the password changes every check value.
      SyncLock _lckObj
        Dim objHashCode As New TmxHashCodes
        Dim bteCryptoKey As Byte()
        Dim byteUser As Byte() = Nothing
        Dim byteSessid As Byte() = Nothing
        Dim strB64Key As String
        Dim byteHash As Byte()
        Dim intTemp As Integer

        'Kryto-Key korrekt konvertieren
        bteCryptoKey = TmxCrytography.MakeKeyQuavito(_StrPassWord)

        'Kryto-Key als String korrekt konvertieren
        strB64Key = Convert.ToBase64String(bteCryptoKey)

        'User hashen
        With objHashCode
          ' First SHA-1 over the user name. If hashing fails, byteUser stays Nothing.
          .DataToHashUCString = _StrUsername
          .ComputeSHA1()
          If Not .HasException Then
            byteUser = .HashAsByteA
          End If
          ' User-name-only mode ignores the session ID, so the value stays the same across
          ' sessions for one user and password.
          If FromUserName Then
            Return Convert.ToBase64String(TmxCrytography.EncryptData( _
                                          byteUser, bteCryptoKey))
          End If

          'SessionID hashen
          .DataToHashUCString = _SessionID
          ' Second SHA-1, this time over the session ID.
          .ComputeSHA1()
          If Not .HasException Then
            byteSessid = .HashAsByteA
          End If

          'Byte-Array mit beiden Werten erstellen
          intTemp = byteUser.Length()
          ' intTemp keeps the user-hash length before resizing, so the session hash is appended
          ' right after it. For example, 20 + 20 bytes gives a 40-byte buffer with the session
          ' hash at offset 20.
          Array.Resize(byteUser, intTemp + byteSessid.Length)
          Array.ConstrainedCopy(byteSessid, 0, byteUser, _
                                intTemp, byteSessid.Length)

          'Neu hashen
          .DataToHashByteA = byteUser
          ' Hashing the combined buffer yields one 20-byte digest tied to both user and session.
          ' It is then encrypted with the password key and Base64-encoded.
          .ComputeSHA1()

          'Ergebnis abholen
          byteHash = .HashAsByteA

          'Rückgabe
          Return Convert.ToBase64String(TmxCrytography.EncryptData( _
                                        byteHash, bteCryptoKey))
        End With
      End SyncLock
    End Function

    End Class
End Namespace
