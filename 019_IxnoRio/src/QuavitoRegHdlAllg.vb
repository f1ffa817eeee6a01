''' <summary>
''' Two classes keep settings in the registry through an ObleZa KsRegEdit instance. Each constructor
''' builds a key path once from the base segment, a Wow6432Node segment when that key exists, and a
''' class-specific subkey. Every property then reads or writes one named value under that path on
''' each access, with no caching in between. QuavitoRegHdlKasse.SetzeParameter copies its account
''' numbers, export mode and booking text into a parameter collection.
''' QuavitoRegHdlAllg.ZeigeWarnung compares a stored date with the current month to decide whether a
''' warning is due.
''' </summary>
Friend Class QuavitoRegHdlKasse
  'Class handles registry access concerning Accounting export feature
  'Kasse einnehmen
  'Version 0.1

  'constants
  Private Const cRegBaseKey As String = "SOFTWARE"
  Private Const cRegWowKey As String = "\\Wow6432Node"
  Private Const cRegQuavitoQuavariaKey As String = "\\Weltenor\\Client1.x\\Export\\Kasse"


  Private Const cRegWertBuchtxt As String = "BText"
  Private Const cRegWertKopfzeile As String = "Kopfzeile"
  Private Const cRegWertKtoSKasse As String = "S-KtoKasse"
  Private Const cRegWertKtoHVoll As String = "H-KtoEinnVoll"
  Private Const cRegWertKtoHErm As String = "H-KtoEinnErm"
  Private Const cRegWertKtoHohne As String = "H-KtoEinnOhne"
  Private Const cRegWertMitKorr As String = "Mit_Korrekturen"
  Private Const cRegWertExptMode As String = "Exportmodus"
  Private Const cRegWertExpDatei As String = "Exportdatei"
  Private Const cRegWertVorhUeber As String = "Vorh_Expdat_ueberschr"

  Private Const cQuavariaKtoKasse As Integer = 1600
  Private Const cQuavariaKtoVoll As Integer = 4400
  Private Const cQuavariaKtoErm As Integer = 4300
  Private Const cQuavariaKtoOhne As Integer = 4000

  'fields
  Private _UseWow As Boolean = False
  ''' <summary>
  ''' Passed as the first argument of every KsRegEdit call in this class and never changed, so all
  ''' reads and writes pass True.
  ''' </summary>
  Private _IsUser As Boolean = True
  Private _QuavariaKey As String = String.Empty
  ''' <summary>
  ''' Used by every property; each property access goes straight through this instance to the
  ''' registry.
  ''' </summary>
  Private regHdl As New ObleZa.Common20.RegEdit.KsRegEdit

  'constructor
  Friend Sub New()
    Me.InitMe()
  End Sub 'New

  'methods
  Private Sub InitMe()
    Try
      ' If KeyExists throws, the exception is swallowed and _UseWow stays False, so the path is
      ' built without the Wow segment.
      Me._UseWow = regHdl.KeyExists(Me._IsUser, cRegBaseKey & cRegWowKey)
    Catch ex As Exception
      'nothing
    End Try
    ' The order is base, optional Wow segment, then subkey; the constructor runs this before any
    ' property can be used, so every property sees a finished path.
    Me._QuavariaKey = cRegBaseKey
    If (Me._UseWow = True) Then Me._QuavariaKey &= cRegWowKey
    Me._QuavariaKey &= cRegQuavitoQuavariaKey
  End Sub 'InitMe

  'fields
  Friend Property KontoKasse As Integer
    Get
      ' The default constant is passed to ReadKey as the value to use when the entry is missing.
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoSKasse, cQuavariaKtoKasse)
    End Get
    Set(value As Integer)
      ' Numbers below 1000 are replaced by the default, so setting 500 stores 1600; the other
      ' three account setters apply the same rule with their own defaults.
      If value < 1000 Then value = cQuavariaKtoKasse
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoSKasse, value)
    End Set
  End Property

  Friend Property KontoEinnOhne As Integer
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoHohne, cQuavariaKtoOhne)
    End Get
    Set(value As Integer)
      If value < 1000 Then value = cQuavariaKtoOhne
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoHohne, value)
    End Set
  End Property

  Friend Property KontoEinnErm As Integer
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoHErm, cQuavariaKtoErm)
    End Get
    Set(value As Integer)
      If value < 1000 Then value = cQuavariaKtoErm
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoHErm, value)
    End Set
  End Property

  Friend Property KontoEinnVoll As Integer
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoHVoll, cQuavariaKtoVoll)
    End Get
    Set(value As Integer)
      If value < 1000 Then value = cQuavariaKtoVoll
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertKtoHVoll, value)
    End Set
  End Property

  Friend Property ExportDatei As String
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertExpDatei, "")
    End Get
    Set(value As String)
      ' Prefixing String.Empty turns Nothing into an empty string before Trim, so assigning
      ' Nothing stores an empty string instead of throwing.
      value = (String.Empty & value).Trim
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertExpDatei, value)
    End Set
  End Property

  Friend Property BuchText As String
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertBuchtxt, "")
    End Get
    Set(value As String)
      value = (String.Empty & value).Trim
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertBuchtxt, value)
    End Set
  End Property

  Friend Property KopfZeilen As Boolean
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertKopfzeile, True)
    End Get
    Set(value As Boolean)
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertKopfzeile, value)
    End Set
  End Property

  Friend Property ExpDatUeberschr As Boolean
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertVorhUeber, False)
    End Get
    Set(value As Boolean)
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertVorhUeber, value)
    End Set
  End Property

  Friend Property ExportModus As Integer
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertExptMode, 1)
    End Get
    Set(value As Integer)
      value = 0
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertExptMode, 1)
    End Set
  End Property

  ''' <summary>
  ''' Fills Params with ExpMode, Konto0 to Konto6 and BuchText, adding each missing key and
  ''' overwriting an existing one, so repeated calls leave the same values. Each property is read
  ''' from the registry once here. Returns True unless an exception occurs; keys written before the
  ''' failure keep their new values.
  ''' </summary>
  Friend Function SetzeParameter(Params As Weltenor.Common.FktHdl.TmxParameters) As Boolean
    Try
      'default
      SetzeParameter = True

      'null prüfen
      If Params Is Nothing Then Params = New Weltenor.Common.FktHdl.TmxParameters

      'Params setzen
      If Not Params.ContainsKey("ExpMode") Then
        Params.Add("ExpMode", New Weltenor.Common.FktHdl.QuavitoParamItem("ExpMode", Me.ExportModus, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("ExpMode").Int32 = Me.ExportModus
      End If

      If Not Params.ContainsKey("Konto0") Then
        Params.Add("Konto0", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto0", Me.KontoKasse, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto0").Int32 = Me.KontoKasse
      End If
      If Not Params.ContainsKey("Konto1") Then
        Params.Add("Konto1", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto1", Me.KontoEinnVoll, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto1").Int32 = Me.KontoEinnVoll
      End If
      If Not Params.ContainsKey("Konto2") Then
        Params.Add("Konto2", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto2", Me.KontoEinnErm, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto2").Int32 = Me.KontoEinnErm
      End If
      ' Konto3, Konto5 and Konto6 are always set to 0 rather than read from the registry, while
      ' Konto4 carries KontoEinnOhne.
      If Not Params.ContainsKey("Konto3") Then
        Params.Add("Konto3", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto3", 0, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto3").Int32 = 0
      End If
      If Not Params.ContainsKey("Konto4") Then
        Params.Add("Konto4", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto4", Me.KontoEinnOhne, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto4").Int32 = Me.KontoEinnOhne
      End If
      If Not Params.ContainsKey("Konto5") Then
        Params.Add("Konto5", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto5", 0, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto5").Int32 = 0
      End If
      If Not Params.ContainsKey("Konto6") Then
        Params.Add("Konto6", New Weltenor.Common.FktHdl.QuavitoParamItem("Konto6", 0, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
      Else
        Params("Konto6").Int32 = 0
      End If
      If Not Params.ContainsKey("BuchText") Then
        ' The only entry stored as StringUTF7; every other entry is Int32.
        Params.Add("BuchText", New Weltenor.Common.FktHdl.QuavitoParamItem("BuchText", Me.BuchText, Weltenor.Common.FktHdl.QuavitoParamDataTypes.StringUTF7))
      Else
        Params("BuchText").StringUTF7 = Me.BuchText
      End If
    Catch ex As Exception
      SetzeParameter = False
    End Try
  End Function

  Friend Property MitKorrekturen As Boolean
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._QuavariaKey, cRegWertMitKorr, False)
    End Get
    Set(value As Boolean)
      regHdl.WriteKey(Me._IsUser, Me._QuavariaKey, cRegWertMitKorr, value)
    End Set
  End Property

End Class 'QuavitoRegHdlKasse



''' <summary>
''' Keeps three dates under the Allgemein subkey and decides from them whether a warning should be
''' shown.
''' </summary>
Friend Class QuavitoRegHdlAllg
  'Class handles registry access concerning Accounting export feature
  'Allgemein
  '
  'Version 0.1

  'constants

  'enums
  Friend Enum QuavitoEnumWarnAusw
    ''' <summary>
    ''' NichtFestgelegt makes ZeigeWarnung return False without reading the registry. The other
    ''' three members select BestAZN, BestLHNstd or BestLHN.
    ''' </summary>
    NichtFestgelegt = 0
    ArbeitszeitNW
    Lohnstammdaten
    Lohndaten
  End Enum
  ''' <summary>
  ''' The month gap at which ZeigeWarnung starts returning True.
  ''' </summary>
  Private Const cWarnMonate As Integer = 1
  Private Const cWarnTage As Integer = 7

  Private Const cRegBaseKey As String = "SOFTWARE"
  Private Const cRegWowKey As String = "\\Wow6432Node"
  Private Const cRegQuavitoQuavariaKey As String = "\\Weltenor\\Client1.x\\Allgemein"

  Private Const cRegWertBestDatAZN As String = "BestDat_AZN"
  Private Const cRegWertBestDatLHN As String = "BestDat_LHN"
  Private Const cRegWertBestDatLHNstd As String = "BestDat_LHNstd"

  'fields
  Private _UseWow As Boolean = False
  Private _IsUser As Boolean = True
  Private _RegKey As String = String.Empty
  Private regHdl As New ObleZa.Common20.RegEdit.KsRegEdit

  'constructor
  Friend Sub New()
    Me.InitMe()
  End Sub

  'methods
  Private Sub InitMe()
    Try
      ' Path construction matches QuavitoRegHdlKasse.InitMe but ends in the Allgemein subkey; a
      ' failing KeyExists leaves out the Wow segment.
      Me._UseWow = regHdl.KeyExists(Me._IsUser, cRegBaseKey & cRegWowKey)
    Catch ex As Exception
      'nothing
    End Try
    Me._RegKey = cRegBaseKey
    If (Me._UseWow = True) Then Me._RegKey &= cRegWowKey
    Me._RegKey &= cRegQuavitoQuavariaKey
  End Sub

  'fields
  Friend Property BestAZN As Date
    Get
      ' A missing value reads as the year-2000 default, which lies in a past year and so makes
      ' ZeigeWarnung return True.
      Return regHdl.ReadKey(Me._IsUser, Me._RegKey, cRegWertBestDatAZN, New Date(2000, 1, 1))
    End Get
    Set(value As Date)
      regHdl.WriteKey(Me._IsUser, Me._RegKey, cRegWertBestDatAZN, value)
    End Set
  End Property

  Friend Property BestLHN As Date
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._RegKey, cRegWertBestDatLHN, New Date(2000, 1, 1))
    End Get
    Set(value As Date)
      regHdl.WriteKey(Me._IsUser, Me._RegKey, cRegWertBestDatLHN, value)
    End Set
  End Property

  Friend Property BestLHNstd As Date
    Get
      Return regHdl.ReadKey(Me._IsUser, Me._RegKey, cRegWertBestDatLHNstd, New Date(2000, 1, 1))
    End Get
    Set(value As Date)
      regHdl.WriteKey(Me._IsUser, Me._RegKey, cRegWertBestDatLHNstd, value)
    End Set
  End Property
  ''' <summary>
  ''' Returns True when the stored date for the chosen kind lies at least cWarnMonate calendar
  ''' months before the current month. It also returns True on any exception.
  ''' </summary>
  Friend Function ZeigeWarnung(PruefeLohn As QuavitoEnumWarnAusw) As Boolean
    Try
      Dim letztesDatum As DateTime

      ' An enum value outside the four cases leaves letztesDatum at its default of year 1. That
      ' year falls into the earlier-year branch and yields True.
      Select Case PruefeLohn
        Case QuavitoEnumWarnAusw.ArbeitszeitNW
          letztesDatum = Me.BestAZN
        Case QuavitoEnumWarnAusw.NichtFestgelegt
          Return False
        Case QuavitoEnumWarnAusw.Lohndaten
          letztesDatum = Me.BestLHN
        Case QuavitoEnumWarnAusw.Lohnstammdaten
          letztesDatum = Me.BestLHNstd
      End Select

      ' Only year and month count; the day is reset to 1.
      letztesDatum = New Date(letztesDatum.Year, letztesDatum.Month, 1)
      Select Case letztesDatum.Year
        Case Is < Now.Year
          ' With cWarnMonate = 1, a date two or more years back warns at once. For exactly one
          ' year back, the next line computes 12 + Now.Month - month, which is at least 1. For
          ' example, stored December and now January gives 12 + 1 - 12 = 1, so True.
          If (Now.Year - letztesDatum.Year) > cWarnMonate Then Return True 'nach 1 Monat nichts gemacht
          Return ((12 + Now.Month - letztesDatum.Month) >= cWarnMonate)
        Case Is = Now.Year
          ' With a stored March and the current month April, the difference is 1, so True. If the
          ' stored and current months are equal, the difference is 0, so False.
          Return ((Now.Month - letztesDatum.Month) >= cWarnMonate)
        Case Is > Now.Year
          ' A date in a future year never warns.
          Return False
        Case Else
          Return False
      End Select
    Catch ex As Exception
      ' Any failure, such as a registry read error, is treated as a reason to warn.
      Return True
    End Try
  End Function

End Class 'QuavitoRegHdlAllg
