' Holds the data of one special booking and converts it to and from a single text line. The typed
' properties normalise input as it arrives: strings are trimmed, negative amounts become zero, and
' money and length values are kept as scaled integers. ToDataLine writes each property as a
' "Name:value" line, encodes the text as UTF-16 and then Base64, and can put the type prefix in
' front. FromDataLine finds that prefix, reverses the encoding and passes each value back through
' the properties. Line breaks inside values are swapped for a token in both directions, so each
' value stays on one line.
Namespace ShiftTripMovement
''' -----------------------------------------------------------------------------
''' Project	 : TmxGlobalDTC
''' Class	 : DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' dies ist das Kerndatenbehälterobjekt für Sonderbuchungen.
''' </summary>
''' <remarks>
''' es enthält alle Daten einer einzelnen Sonderbuchung.
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class TmxSpecialBookData

#Region " ReadOnly Attributes "

    ''' <summary>
    ''' Marks a serialized booking. FromDataLine looks for it case-insensitively at the start of a
    ''' trimmed line, and TypePrefix exposes it to callers.
    ''' </summary>
    Private Const cPREFIX As String = "BkDtaSpecial_v01:"
    ''' <summary>
    ''' Written in place of CrLf inside values, so each field takes exactly one line of the encoded
    ''' text; FromDataLine turns it back into CrLf.
    ''' </summary>
    Private Const cNLTGGN As String = "<$CrLF$>"

#End Region


#Region " Instanzattribute "
    Private _ArtIDx As Int32 = 0

    Private _CtrlTyp As String = String.Empty
    Private _FahrtBeginn As String = String.Empty
    Private _FahrtZiel As String = String.Empty

    Private _Kostenstelle As String = String.Empty
    Private _BRFNr As String = String.Empty

    Private _FGName As String = String.Empty
    Private _WarteZeit As Int32 = 0

    Private _Kartennummer As String = String.Empty
    Private _KartenAbl As String = String.Empty
    Private _ZahlArt As String = String.Empty
    Private _ZahlArtID As Int32 = 0

    ''' <summary>
    ''' Self-paid amount held in hundredths, e.g. 12.34 is kept as 1234. KFSelbst converts in both
    ''' directions, and ToDataLine writes this raw integer.
    ''' </summary>
    Private _KFSelbst As Int32 = 0
    Private _KFSelbstBez As Boolean = False
    Private _KfBefrAusw As String = String.Empty
    Private _ReEmpf As String = String.Empty
    Private _ReEmpfID As Int32

    Private _Gegenkonto As String = String.Empty
    Private _GegenKtoID As Int32 = 0

    ''' <summary>
    ''' Trip length held in thousandths, e.g. 1.5 is kept as 1500; FhtLength does the scaling.
    ''' </summary>
    Private _FhtLen As Int32 = 0

    ''' <summary>
    ''' Tip amount in hundredths, scaled the same way as _KFSelbst.
    ''' </summary>
    Private _TipAmnt As Int32 = 0
    Private _TipGkto As String = String.Empty
    ''' <summary>
    ''' Starts at -1, while the other ID fields start at 0; FromDataLine sets it to 0 when its text
    ''' does not parse.
    ''' </summary>
    Private _TipGktoID As Int32 = -1
    Private _TipVatRate As Decimal = 0.0
    ''' <summary>
    ''' Kept as the text "1" or "0" and written unchanged by ToDataLine; the default "1" makes
    ''' TipIsDriver true for a new instance.
    ''' </summary>
    Private _TipDrvr As String = "1"

    Private _BuchText As String = String.Empty
#End Region

#Region " Instanzkonstruktor "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Parses Data at once and drops the Boolean result of FromDataLine. A failed parse therefore
    ''' leaves the fields set before the failure, with defaults for the rest.
    ''' </summary>
    Public Sub New(ByVal Data As String)
        Me.FromDataLine(Data)
    End Sub

#End Region

#Region " Instance Properties "

    Public Property ArtIDx() As Int32
        Get
            Return _ArtIDx
        End Get
        Set(ByVal value As Int32)
            _ArtIDx = value
        End Set
    End Property

    Public Property CtrlTyp() As String
        Get
            Return _CtrlTyp
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string, so Trim never
            ' sees Nothing; the other string setters use the same pattern.
            _CtrlTyp = (String.Empty & value).Trim
        End Set
    End Property

    Public Property FahrtBeginn() As String
        Get
            Return _FahrtBeginn
        End Get
        Set(ByVal value As String)
            _FahrtBeginn = (String.Empty & value).Trim
        End Set
    End Property

    Public Property FahrtZiel() As String
        Get
            Return _FahrtZiel
        End Get
        Set(ByVal value As String)
            _FahrtZiel = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Kostenstelle() As String
        Get
            Return _Kostenstelle
        End Get
        Set(ByVal value As String)
            _Kostenstelle = (String.Empty & value).Trim
        End Set
    End Property

    Public Property BRFNr() As String
        Get
            Return _BRFNr
        End Get
        Set(ByVal value As String)
            _BRFNr = (String.Empty & value).Trim
        End Set
    End Property

    Public Property NameFahrGast() As String
        Get
            Return _FGName
        End Get
        Set(ByVal value As String)
            _FGName = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Wartezeit() As Int32
        Get
            Return _WarteZeit
        End Get
        Set(ByVal value As Int32)
            ' Negative waiting times are stored as 0. This also applies when FromDataLine parses a
            ' negative number, because the parsed value reaches the field through this setter.
            If value < 0 Then value = 0
            _WarteZeit = value
        End Set
    End Property

    Public Property Kartennummer() As String
        Get
            Return _Kartennummer
        End Get
        Set(ByVal value As String)
            _Kartennummer = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Kartenablauf() As String
        Get
            Return _KartenAbl
        End Get
        Set(ByVal value As String)
            _KartenAbl = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Zahlart() As String
        Get
            Return _ZahlArt
        End Get
        Set(ByVal value As String)
            _ZahlArt = (String.Empty & value).Trim
        End Set
    End Property

    Public Property ZahlartID() As Int32
        Get
            Return _ZahlArtID
        End Get
        Set(ByVal value As Int32)
            _ZahlArtID = value
        End Set
    End Property

    Public Property KFSelbst() As Decimal
        Get
            ' Divides the stored hundredths to give the amount, e.g. 1234 returns 12.34.
            Return _KFSelbst / 100
        End Get
        Set(ByVal value As Decimal)
            If value < 0 Then value = 0
            ' Convert.ToInt32 rounds to the nearest integer and sends halves to even, so 12.345
            ' becomes 1234.5 and then 1234, which drops the third decimal.
            _KFSelbst = System.Convert.ToInt32(value * 100)
        End Set
    End Property

    Public Property KFSelbstBez() As Boolean
        Get
            Return _KFSelbstBez
        End Get
        Set(ByVal value As Boolean)
            _KFSelbstBez = value
        End Set
    End Property

    Public Property KfBefrAusweis() As String
        Get
            Return _KfBefrAusw
        End Get
        Set(ByVal value As String)
            _KfBefrAusw = (String.Empty & value).Trim
        End Set
    End Property

    Public Property RechnungsEmpf() As String
        Get
            Return _ReEmpf
        End Get
        Set(ByVal value As String)
            _ReEmpf = (String.Empty & value).Trim
        End Set
    End Property

    Public Property RechnungsEmpfID() As Int32
        Get
            Return _ReEmpfID
        End Get
        Set(ByVal value As Int32)
            _ReEmpfID = value
        End Set
    End Property

    Public Property GegenKonto() As String
        Get
            Return _Gegenkonto
        End Get
        Set(ByVal value As String)
            _Gegenkonto = (String.Empty & value).Trim
        End Set
    End Property

    Public Property GegenkontoID() As Int32
        Get
            Return _GegenKtoID
        End Get
        Set(ByVal value As Int32)
            _GegenKtoID = value
        End Set
    End Property

    Public Property FhtLength() As Decimal
        Get
            Return _FhtLen / 1000
        End Get
        Set(ByVal value As Decimal)
            If value < 0 Then value = 0
            ' Keeps three decimals: 2.0004 becomes 2000.4 and then 2000. A value above about 2.1
            ' million overflows Int32 and throws.
            _FhtLen = System.Convert.ToInt32(value * 1000)
        End Set
    End Property

    Public Property TipAmnt() As Decimal
        Get
            Return _TipAmnt / 100
        End Get
        Set(ByVal value As Decimal)
            If value < 0 Then value = 0
            _TipAmnt = System.Convert.ToInt32(value * 100)
        End Set
    End Property

    Public Property TipGkto() As String
        Get
            Return _TipGkto
        End Get
        Set(ByVal value As String)
            _TipGkto = (String.Empty & value).Trim
        End Set
    End Property

    Public Property TipGktoID() As Int32
        Get
            Return _TipGktoID
        End Get
        Set(ByVal value As Int32)
            _TipGktoID = value
        End Set
    End Property

    Public Property TipVatRate() As Decimal
        Get
            Return _TipVatRate
        End Get
        Set(ByVal value As Decimal)
            _TipVatRate = value
        End Set
    End Property

    Public Property TipIsDriver() As Boolean
        Get
            ' Only the exact text "1" counts as true.
            Return _TipDrvr.Equals("1")
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _TipDrvr = "1"
            Else
                _TipDrvr = "0"
            End If
        End Set
    End Property

    Public Property BuchText() As String
        Get
            Return _BuchText
        End Get
        Set(ByVal value As String)
            _BuchText = (String.Empty & value).Trim
        End Set
    End Property

#End Region

#Region " Instance Methods "

    ''' <summary>
    ''' Returns True unless an exception occurs. Values are applied one property at a time, so after
    ''' a failure the fields already read keep their new values. Keys missing from the data leave
    ''' the current values untouched.
    ''' </summary>
    Public Function FromDataLine(ByVal Data As String) As Boolean

        Try
            FromDataLine = True
            Data = (String.Empty & Data).Trim
            Dim sr As New System.IO.StringReader(Data)
            Dim dat As String = Nothing
            ' Scans for the first line that carries the type prefix, so the booking may sit among
            ' other lines of text; when no line matches, the loop ends with dat set to Nothing.
            Do
                dat = sr.ReadLine()
                If Not String.IsNullOrEmpty(dat) AndAlso dat.Trim.ToLower.StartsWith(cPREFIX.ToLower) Then
                    Exit Do
                End If
            Loop While Not dat Is Nothing

            ' Without a prefixed line, Data stays the whole trimmed input, so a bare Base64 string
            ' as produced by ToDataLine(False) is decoded directly.
            If Not String.IsNullOrEmpty(dat) Then
                Data = dat.Trim

                ' Drops the prefix and keeps only the Base64 payload; the length is exact because
                ' the match was made on the trimmed line.
                Data = Data.Substring(cPREFIX.Length, Data.Length - cPREFIX.Length)
            End If

            ' Reverses ToDataLine: Base64 becomes bytes, the UTF-16 bytes become text, and the
            ' text is read back line by line.
            sr = New System.IO.StringReader(System.Text.UnicodeEncoding.Unicode.GetString(System.Convert.FromBase64String(Data)))
            dat = Nothing
            Dim a() As String
            Dim Name As String
            Dim intVal As Int32

            Do
                dat = sr.ReadLine
                ' Skips blank lines; lines without a colon fail the length check below and are
                ' ignored as well.
                If (String.Empty & dat).Trim().Length > 0 Then
                    ' Splitting into at most two parts keeps any further colons inside the value,
                    ' e.g. "BuchText:a:b" gives the key "BuchText" and the value "a:b".
                    a = dat.Split(":".ToCharArray, 2)
                    If a.Length > 1 Then
                        a(1) = a(1).Replace(cNLTGGN, vbCrLf)
                        ' Keys are compared in lower case, so "ArtIDx" written by ToDataLine
                        ' matches the "ArtIdx" branch; unknown keys fall through every branch and
                        ' are ignored.
                        Name = a(0).ToLower
                        If Name = "CtrlTyp".ToLower Then
                            CtrlTyp = a(1)
                        ElseIf Name = "FahrtBeginn".ToLower Then
                            FahrtBeginn = a(1)
                        ElseIf Name = "FahrtZiel".ToLower Then
                            FahrtZiel = a(1)

                        ElseIf Name = "Kostenstelle".ToLower Then
                            Kostenstelle = a(1)
                        ElseIf Name = "BRFNr".ToLower Then
                            BRFNr = a(1)

                        ElseIf Name = "NameFahrGast".ToLower Then
                            NameFahrGast = a(1)
                        ElseIf Name = "Wartezeit".ToLower Then
                            ' Visual Basic writes a property passed ByRef back through its setter,
                            ' so the setter's normalisation still applies; on a failed parse the
                            ' fallback value is set instead. The ID branches below follow the same
                            ' pattern with their own fallbacks.
                            If Not Int32.TryParse(a(1), Wartezeit) Then
                                Wartezeit = 0
                            End If

                        ElseIf Name = "Kartennummer".ToLower Then
                            Kartennummer = a(1)
                        ElseIf Name = "Kartenablauf".ToLower Then
                            Kartenablauf = a(1)
                        ElseIf Name = "Zahlart".ToLower Then
                            Zahlart = a(1)
                        ElseIf Name = "ZahlartID".ToLower Then
                            If Not Int32.TryParse(a(1), ZahlartID) Then
                                ZahlartID = -1
                            End If

                        ElseIf Name = "KFSelbst".ToLower Then
                            ' The text holds the raw hundredths written by ToDataLine, e.g. "1234"
                            ' becomes 12.34 through the setter; an unparseable value leaves the
                            ' amount unchanged.
                            If Int32.TryParse(a(1), intVal) Then
                                KFSelbst = intVal / 100
                            End If
                        ElseIf Name = "KFSelbstBez".ToLower Then
                            ' Writes the field directly; only the exact text "1" counts as true.
                            _KFSelbstBez = a(1).Equals("1")
                        ElseIf Name = "KfBefrAusweis".ToLower Then
                            KfBefrAusweis = a(1)
                        ElseIf Name = "RechnungsEmpf".ToLower Then
                            RechnungsEmpf = a(1)
                        ElseIf Name = "RechnungsEmpfID".ToLower Then
                            If Not Int32.TryParse(a(1), RechnungsEmpfID) Then
                                RechnungsEmpfID = -1
                            End If
                        ElseIf Name = "GegenKonto".ToLower Then
                            ' Assigns the field directly, so unlike the other strings this value
                            ' is not trimmed.
                            _Gegenkonto = a(1)
                        ElseIf Name = "GegenkontoID".ToLower Then
                            If Not Int32.TryParse(a(1), GegenkontoID) Then
                                GegenkontoID = 0
                            End If
                        ElseIf Name = "ArtIdx".ToLower Then
                            If Not Int32.TryParse(a(1), ArtIDx) Then
                                ArtIDx = -1
                            End If
                        ElseIf Name = "FhtLen".ToLower Then
                            If Int32.TryParse(a(1), intVal) Then
                                ' Holds raw thousandths, e.g. "1500" becomes 1.5; an unparseable
                                ' value leaves the length unchanged.
                                FhtLength = intVal / 1000
                            End If
                        ElseIf Name = "TipAmnt".ToLower Then
                            If Int32.TryParse(a(1), intVal) Then
                                TipAmnt = intVal / 100
                            End If
                        ElseIf Name = "TipGkto".ToLower Then
                            TipGkto = a(1)
                        ElseIf Name = "TipGktoID".ToLower Then
                            If Not Int32.TryParse(a(1), TipGktoID) Then
                                TipGktoID = 0
                            End If
                        ElseIf Name = "TipVatRate".ToLower Then
                            ' Parses with the current culture, like the ToString used in
                            ' ToDataLine, so the rate round-trips when both run under the same
                            ' culture.
                            If Not Decimal.TryParse(a(1), TipVatRate) Then
                                TipVatRate = 0.0
                            End If
                        ElseIf Name = "TipIsDriver".ToLower Then
                            TipIsDriver = a(1).Equals("1")
                        ElseIf Name = "BuchText".ToLower Then
                            BuchText = a(1)
                        End If
                    End If
                End If
            Loop While Not dat Is Nothing

        Catch ex As Exception
            ' Any exception, including invalid Base64, ends the parse with False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one "Name:value" line per property in a fixed order, then encodes the whole text as
    ''' UTF-16 and Base64. WithPrefix puts the type prefix in front so FromDataLine can find it
    ''' among other lines. Returns an empty string if anything throws.
    ''' </summary>
    Public Function ToDataLine(ByVal WithPrefix As Boolean) As String

        Try
            Dim sb As New System.Text.StringBuilder
            ' Swaps CrLf inside string values for the token so it cannot split the line.
            sb.AppendLine("CtrlTyp:" & CtrlTyp.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("FahrtBeginn:" & FahrtBeginn.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("FahrtZiel:" & FahrtZiel.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("Kostenstelle:" & Kostenstelle.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("BRFNr:" & BRFNr.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("NameFahrGast:" & NameFahrGast.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("Wartezeit:" & Wartezeit.ToString)
            sb.AppendLine("Kartennummer:" & Kartennummer.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("Kartenablauf:" & Kartenablauf.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("Zahlart:" & Zahlart.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("ZahlartID:" & ZahlartID.ToString)
            ' Writes scaled fields as their raw integers, which FromDataLine divides back:
            ' KFSelbst and TipAmnt by 100, FhtLen by 1000.
            sb.AppendLine("KFSelbst:" & _KFSelbst.ToString)
            If _KFSelbstBez Then
                sb.AppendLine("KFSelbstBez:1")
            Else
                sb.AppendLine("KFSelbstBez:0")
            End If
            sb.AppendLine("KfBefrAusweis:" & KfBefrAusweis.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("RechnungsEmpf:" & RechnungsEmpf.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("RechnungsEmpfID:" & RechnungsEmpfID.ToString)
            sb.AppendLine("GegenKonto:" & GegenKonto.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("GegenkontoID:" & GegenkontoID.ToString)
            sb.AppendLine("ArtIDx:" & ArtIDx.ToString)
            sb.AppendLine("FhtLen:" & _FhtLen.ToString)
            sb.AppendLine("TipAmnt:" & _TipAmnt.ToString)
            sb.AppendLine("TipGktoID:" & _TipGktoID.ToString)
            sb.AppendLine("TipGkto:" & _TipGkto.Replace(vbCrLf, cNLTGGN))
            sb.AppendLine("TipVatRate:" & _TipVatRate.ToString)
            sb.AppendLine("TipIsDriver:" & _TipDrvr)
            sb.AppendLine("BuchText:" & BuchText.Replace(vbCrLf, cNLTGGN))

            If WithPrefix Then
                Return cPREFIX & System.Convert.ToBase64String(System.Text.UnicodeEncoding.Unicode.GetBytes(sb.ToString))
            Else
                Return System.Convert.ToBase64String(System.Text.UnicodeEncoding.Unicode.GetBytes(sb.ToString))
            End If

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region

#Region " Static Methods, Properties "

    ''' <summary>
    ''' Lets callers recognise or build a prefixed line without an instance.
    ''' </summary>
    Public Shared ReadOnly Property TypePrefix() As String
        Get
            Return cPREFIX
        End Get
    End Property

    ''' <summary>
    ''' Exposes the token that stands for line breaks inside values, so callers can recognise it in
    ''' decoded text.
    ''' </summary>
    Public Shared ReadOnly Property CrLfSurrogat() As String
        Get
            Return cNLTGGN
        End Get
    End Property

#End Region

End Class
End Namespace
