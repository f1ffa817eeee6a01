' Turns a TIM payload string into a decoded report plus the certificate that came with it. Decode
' passes the trimmed text to quavitoXmlAnalyst and accepts only valid report data whose profile is
' "taxi" or empty and that carries a certificate. It then loads the certificate and requires a
' request and a response. It builds a QuavitoTimReport from the request, response and item list,
' lets the report decode itself, and copies its totals into private fields. ShowCertData and
' ShowReportData give text dumps of that state, so they show real values only after Decode has
' run.
Option Strict On
Option Explicit On
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

''' <summary>
''' QuavitoTimInitData
''' dekodiert die verschlüsselten Reportdaten, die vom TIM in einer PaymentTLV
''' abgelegt wurden
''' </summary>
''' <remarks></remarks>
Public Class QuavitoTimInitData


#Region "    Field declarations..."
    ''' <summary>
    ''' Der TCP-Datenstrom
    ''' </summary>
    ''' <remarks></remarks>
    Private _RawData As String = String.Empty

    ''' <summary>
    ''' Class, die die Reportdaten beinhaltet
    ''' </summary>
    ''' <remarks></remarks>
    Private _Rpt As New QuavitoTimReport

    ''' <summary>
    ''' Class, die das Zertifikat und somit die Keys beinhaltet
    ''' </summary>
    ''' <remarks></remarks>
    Private _X509 As X509Certificate2

    ''' <summary>
    ''' Decodier-Resultat.
    ''' </summary>
    ''' <remarks></remarks>
    Private _TimDecodeResult As Integer

#End Region

#Region "    Contructors..."

    ''' <summary>
    ''' Leaves every field at its default: Report is an empty QuavitoTimReport and Certificate is
    ''' Nothing, so ShowCertData answers "No certificate data" until Decode succeeds.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor überlädt, damit der RawData-String beim Instanzieren direkt mitgegeben werden kann
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Data As String)
        MyBase.New()

        ' The Boolean from Decode is discarded, so after this constructor the instance holds
        ' whatever state Decode reached before it stopped.
        Decode(Data)
    End Sub

#End Region

#Region "    Property declarations..."

    ''' <summary>
    ''' TIM-Version
    ''' </summary>
    ''' <remarks></remarks>
    Private _TimVers As String = String.Empty
    Public ReadOnly Property TimVers() As String
        Get
            Return _TimVers
        End Get
    End Property


    ''' <summary>
    ''' Steuerpflichtiger
    ''' </summary>
    ''' <remarks></remarks>
    Private _TpId As String = String.Empty
    Public ReadOnly Property TpId() As String
        Get
            Return _TpId
        End Get
    End Property

    ''' <summary>
    ''' Stays -1 until a value is read; GetBinDataOfString also resets it to -1 when the tag text is
    ''' not an integer.
    ''' </summary>
    Private _TpIdNr As Integer = -1
    Public ReadOnly Property TpIdNr() As Integer
        Get
            Return _TpIdNr
        End Get
    End Property

    ''' <summary>
    ''' Profil des Items, hier sicher Taxo (1)
    ''' </summary>
    ''' <remarks></remarks>
    Private _Profil As Integer = -1
    ''' <summary>
    ''' Decode sets this to 1 for every accepted report, whether the profile text was "taxi" or
    ''' empty; it is -1 otherwise.
    ''' </summary>
    Public ReadOnly Property Profile() As Integer
        Get
            Return _Profil
        End Get
    End Property

    ''' <summary>
    ''' Profil des Items, hier sicher Taxo (1)
    ''' </summary>
    ''' <remarks></remarks>
    Private _ProfilStr As String = String.Empty
    ''' <summary>
    ''' Holds the profile text exactly as received, so it is empty for files that had no profile.
    ''' </summary>
    Public ReadOnly Property ProfileStr() As String
        Get
            Return _ProfilStr
        End Get
    End Property

    ''' <summary>
    ''' X509Certificate2
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Certificate() As X509Certificate2
        Get
            ' Nothing until Decode has loaded a certificate, and set back to Nothing when loading
            ' the certificate or decoding the report throws.
            Return _X509
        End Get
    End Property


    ''' <summary>
    ''' ReportRequest enthält die in der Struktur BSxAsnMsgSendReportRequest übermittelte ASN.1-Struktur
    ''' (nicht auswertbar in V1.0). - Base64-kodiert
    ''' </summary>
    ''' <remarks></remarks>
    Private _CertData As String = String.Empty
    ''' <summary>
    ''' Decode fills these encoded strings as soon as the data is known to be a report, before the
    ''' certificate check, so they stay readable even when Decode later returns False.
    ''' </summary>
    Private _EncReportReq As String = String.Empty
    Public ReadOnly Property EncReportReq() As String
        Get
            Return _EncReportReq
        End Get
    End Property
    ''' <summary>
    ''' ReportResponse enthält die in der Struktur BSxAsnMsgSendReportAnswer empfangene ASN.1-Struktur
    ''' (nicht auswertbar in V1.0) - Base64-kodiert
    ''' </summary>
    ''' <remarks></remarks>
    Private _EncReportRsp As String = String.Empty
    Public ReadOnly Property EncReportRsp() As String
        Get
            Return _EncReportRsp
        End Get
    End Property

    ''' <summary>
    ''' Base64 item list passed unchanged to the report; it may be empty.
    ''' </summary>
    Private _EncRptItmLst As String = String.Empty
    Public ReadOnly Property EncReportItmLst() As String
        Get
            Return _EncRptItmLst
        End Get
    End Property

    ''' <summary>
    ''' Replaced by a new report on each decode and set to Nothing when the request or response is
    ''' missing, so callers must test for Nothing.
    ''' </summary>
    Public ReadOnly Property Report() As QuavitoTimReport
        Get
            Return _Rpt
        End Get
    End Property

    ''' <summary>
    ''' Start und Ende einer Schicht
    ''' </summary>
    ''' <remarks></remarks>
    Private _Start As Date
    ''' <summary>
    ''' Decode fills _Ende from the report date; no separate shift-end value is read.
    ''' </summary>
    Private _Ende As Date

    ''' <summary>
    ''' totale Kilometer
    ''' </summary>
    ''' <remarks></remarks>
    Private _Dist As UInteger = 0

    ''' <summary>
    ''' gefahrene Personen-Kilometer
    ''' </summary>
    ''' <remarks></remarks>
    Private _HiredDist As UInteger = 0

    ''' <summary>
    ''' Anzahl Personen-Beförderungsvorgänge
    ''' </summary>
    ''' <remarks></remarks>
    Private _HiringsNo As Integer = 0

    ''' <summary>
    ''' Totaler Taxameter-Umsatz
    ''' </summary>
    ''' <remarks></remarks>
    Private _TotFare As Decimal = 0

    ''' <summary>
    ''' Totale Zuschläge (nicht im Taxameter enthalten)
    ''' </summary>
    ''' <remarks></remarks>
    Private _TotSupplements As Decimal = 0

    ''' <summary>
    ''' Totaler Preis, gesamthaft
    ''' </summary>
    ''' <remarks></remarks>
    Private _Price As Decimal
    Private _Vat As Decimal
    Private _VatRate As Decimal
    Private _VatIdx As Integer

    ''' <summary>
    ''' Fahrzeug-MAC, hier TIM-ID
    ''' </summary>
    ''' <remarks></remarks>
    Private _Vehicle As String = String.Empty

    ''' <summary>
    ''' Fahrer-ID (Recep), oder 0 (nicht angemeldet)
    ''' </summary>
    ''' <remarks></remarks>
    Private _Driver As Integer = 0
    ''' <summary>
    ''' Copied from the report's DriverRaw, whose setter has already trimmed it.
    ''' </summary>
    Private _DriverRaw As String = String.Empty

    ''' <summary>
    ''' Nummer des Items, wird als Index in einer Loop verwendet. Also 0 bis ...
    ''' </summary>
    ''' <remarks></remarks>
    Private _Seqnr As UInteger

    ''' <summary>
    ''' Ist ein dummy-Item, wird vom Server nicht interpretiert, füllt nur die 2kByte auf
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsDummyItem As Boolean

#End Region

#Region "    Public Methods..."

    ''' <summary>
    ''' The function name serves as the result variable, and each line is appended to it in turn;
    ''' any exception replaces the whole text with "ERROR".
    ''' </summary>
    Public Function ShowCertData() As String

        Try
            If _X509 Is Nothing Then
                ShowCertData = "No certificate data"
            Else
                With _X509
                    ShowCertData = String.Empty
                    ShowCertData &= "Hash-String.................... " & .GetCertHashString() & vbCrLf
                    ShowCertData &= "EffectiveDateString............ " & .GetEffectiveDateString() & vbCrLf
                    ShowCertData &= "ExpirationDateString........... " & .GetExpirationDateString() & vbCrLf
                    ShowCertData &= "Format......................... " & .GetFormat() & vbCrLf
                    ' This is the object's hash code, not the certificate thumbprint printed in
                    ' the first line.
                    ShowCertData &= "HashCode....................... " & .GetHashCode().ToString() & vbCrLf
                    ShowCertData &= "KeyAlgorithm................... " & .GetKeyAlgorithm() & vbCrLf
                    ' Byte arrays are shown as space-separated hex, e.g. bytes 0x0A and 0xFF
                    ' become "0A FF".
                    ShowCertData &= "KeyAlgorithmParameters......... " & Bytes2String(.GetKeyAlgorithmParameters()) & vbCrLf
                    ShowCertData &= "KeyAlgorithmParametersString... " & .GetKeyAlgorithmParametersString() & vbCrLf
                    ShowCertData &= "PublicKey...................... " & Bytes2String(.GetPublicKey()) & vbCrLf
                    ShowCertData &= "PublicKeyString................ " & .GetPublicKeyString() & vbCrLf

                    ShowCertData &= "RawCertDataString.............. " & .GetRawCertDataString() & vbCrLf
                    ShowCertData &= "SerialNumber................... " & Bytes2String(.GetSerialNumber()) & vbCrLf
                    ShowCertData &= "SerialNumberString............. " & .GetSerialNumberString() & vbCrLf
                    ShowCertData &= "Issuer......................... " & .Issuer & vbCrLf
                    ShowCertData &= "Subject........................ " & .Subject & vbCrLf

                End With

            End If

        Catch ex As Exception
            ShowCertData = "ERROR"
        End Try


    End Function

    ''' <summary>
    ''' Gibt einen String zurück mit den Reportdaten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Nur als Hilfsmittel in der Testphase!</remarks>
    Public Function ShowReportData() As String
        Try

            Dim sb As New System.Text.StringBuilder
            ' After a decode that set the report to Nothing, the first member access below throws,
            ' and the catch returns "ERROR".
            Dim rd As QuavitoTimReport = _Rpt

            With sb

                .AppendLine(vbCrLf & vbCrLf & vbCrLf & "Reportdaten")
                .AppendLine("===========" & vbCrLf)

                .AppendLine("Reportdatum...: " & rd.ReportDate.ToString("dd/MM/yyyy HH:mm:ss"))
                .AppendLine("Report-SeqNr..: " & rd.ReportSeqNr.ToString)
                .AppendLine("Steuerpfl.....: " & rd.TpId)
                .AppendLine("TIM-Nr........: " & rd.TpIdNr.ToString)
                .AppendLine("Start Seq.Nr..: " & rd.TransActSeqNrStart.ToString)
                .AppendLine("Ende Seq.Nr...: " & rd.TransActSeqNrEnde.ToString)

                Dim c As Weltenor.Common.TimTlv.QuavitoTimContainer
                ' The report holds ten container slots (indices 0 to 9); empty slots are Nothing
                ' and are skipped.
                For i As Integer = 0 To 9
                    If rd.Container(i) IsNot Nothing Then
                        c = rd.Container(i)

                        With c
                            ' The decimal ID is appended after "0xE", e.g. container ID 3 prints
                            ' as "Container 0xE3".
                            sb.AppendLine(vbCrLf & vbCrLf & "    Container 0xE" & rd.Container(i).ContainerID.ToString & vbCrLf & "    ==============")
                            sb.AppendLine("    Container-ID..: " & c.ContainerID.ToString)
                            sb.AppendLine("    Buchungszähler: " & c.TurnoverCounter.ToString("#,##0"))
                            sb.AppendLine("    Umsatz........: " & c.TurnOver.ToString("#,##0.00"))
                            sb.AppendLine("    Negativ Umsatz: " & c.NegTurnOver.ToString("#,##0.00"))
                            sb.AppendLine("    Umsatzsteuer..: " & c.VAT.ToString("#,##0.00"))
                            sb.AppendLine("    USt-Satz......: " & c.VatRate.ToString("#0.00"))
                            sb.AppendLine("    USt-Wechsel...: " & c.VatHasChanged.ToString)
                            sb.AppendLine("    Überlauf......: " & c.Overflow.ToString)
                        End With
                        c = Nothing
                    End If
                Next

            End With

            Return sb.ToString

        Catch ex As Exception
            Return "ERROR"
        End Try
    End Function

    ''' <summary>
    ''' Decodiert den Data-String, welcher die Drei Einzelstrings request, response und certificat.pem
    ''' verknüpft.
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Decode(ByVal Data As String) As Boolean

        ' Concatenating with String.Empty turns a Nothing argument into "", so Trim cannot throw;
        ' e.g. Nothing or "   " gives length 0 and Decode returns False.
        _RawData = (String.Empty & Data).Trim

        If _RawData.Length = 0 Then Return False

        ' The analyst is created outside the Try, so an exception from its constructor reaches the
        ' caller instead of producing False.
        Dim xml As New quavitoXmlAnalyst(_RawData)
        Dim IsOldBiwakFile As Boolean = False

        Try

            With xml
                If .DataIsValid Then

                    ' The profile is compared in lower case, so "Taxi" and "TAXI" pass; an empty
                    ' profile passes as well, and any other profile returns False.
                    If .Profile.ToLower = "taxi" Or String.IsNullOrEmpty(.Profile) Then
                        If .IsReport Then

                            ' An empty profile marks the old file format, which is handed to the
                            ' report below.
                            IsOldBiwakFile = String.IsNullOrEmpty(.Profile)

                            _EncReportReq = .Request
                            _EncReportRsp = .Response
                            _EncRptItmLst = .ItemList

                            ' Without certificate text Decode returns False, leaving only the
                            ' encoded strings set.
                            If .CertificateB64.Length > 0 Then

                                _TimVers = .TimVersion
                                _TpId = .TpID
                                _TpIdNr = .TpIdNr
                                _Profil = 1
                                _ProfilStr = .Profile
                                _EncReportReq = .Request
                                _EncReportRsp = .Response
                                _EncRptItmLst = .ItemList

                                'Das Zertifikat in einem X509-Zertifikat lesen und bereitstellen
                                _CertData = .CertificateB64.Replace(vbCrLf, "")
                                Try
                                    ' The Base64 text, with line breaks removed, is decoded to
                                    ' bytes and loaded as a certificate; malformed Base64 or
                                    ' certificate bytes throw, and the inner catch clears the
                                    ' certificate and returns False.
                                    _X509 = New X509Certificate2(System.Convert.FromBase64String(_CertData))
                                    If .IsReport Then
                                        _EncReportReq = .Request

                                        ' An empty request sets decode result 1305 and removes the
                                        ' report, so Report returns Nothing afterwards.
                                        If _EncReportReq.Length = 0 Then
                                            '1305 = No report request in DB!
                                            _TimDecodeResult = 1305
                                            _Rpt = Nothing
                                            Return False
                                        End If

                                        _EncReportRsp = .Response

                                        ' An empty response does the same with code 1306.
                                        If _EncReportRsp.Length = 0 Then
                                            _Rpt = Nothing
                                            '1306 = No report response in DB!
                                            _TimDecodeResult = 1306
                                            Return False
                                        End If

                                        _Rpt = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
                                        ' In the old format the report's IsShiftStart getter
                                        ' compares ReportDate with ShiftStartDate instead of
                                        ' returning the stored flag.
                                        _Rpt.IsOldFormat = IsOldBiwakFile

                                        ' On failure the partly decoded report stays in _Rpt, and
                                        ' the fields below keep their earlier values.
                                        If Not _Rpt.DecodeData() Then
                                            Return False
                                        End If

                                        ' Both _Price and _TotFare take TotalFare, and _TpId is
                                        ' overwritten by the report's value, replacing the header
                                        ' value set above.
                                        With _Rpt
                                            _Dist = .TotalDistance
                                            _Driver = .Driver
                                            _DriverRaw = .DriverRaw
                                            _Ende = .ReportDate
                                            _HiredDist = .HiredDistance
                                            _HiringsNo = .Hirings
                                            _Price = .TotalFare
                                            _Seqnr = .ReportSeqNr
                                            _Start = .ShiftStartDate
                                            _TotFare = .TotalFare
                                            _TotSupplements = .Supplements
                                            _TpId = .TpId
                                            _Vehicle = .VehicleID
                                        End With

                                    Else
                                        Decode = False
                                    End If
                                Catch ex As Exception
                                    ' The report may already have been replaced at this point, so
                                    ' Report can be non-empty while Certificate is Nothing.
                                    _X509 = Nothing
                                    Return False
                                End Try
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If

            End With
            ' True is reached only after the certificate loaded and the report decoded; every
            ' rejected branch returns False first.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the text between the opening and closing tags chosen by DataType (0 = TimVersion
    ''' through 6 = ReportResponse). It searches case-insensitively, optionally stores the text in
    ''' the matching field, and returns it as bytes.
    ''' </summary>
    Private Function GetBinDataOfString(ByVal DataStr As String, ByVal DataType As Integer, _
                                        ByVal SetMember As Boolean) As Byte()
        Dim StartPos, EndPos As Integer
        Dim [cStr] As String

        'Enthält die Start- und die Endekennungen
        Dim StartD As String() = _
            {"<TimVersion>", "<TpId>", "<TpIdNo>", "<ItemProfile>", "<Certificate>", _
             "<ReportRequest>", "<ReportResponse>"}
        Dim EndD As String() = _
            {"</TimVersion>", "</TpId>", "</TpIdNo>", "</ItemProfile>", "</Certificate>", _
             "</ReportRequest>", "</ReportResponse>"}

        GetBinDataOfString = Nothing

        'Eigentlich reich die Anzahl von StartD..
        [cStr] = String.Empty

        ' Only the first occurrence of each tag counts. Example "<TpId>AB12</TpId>": the opening
        ' tag starts at 0, plus length 6 gives StartPos 6; the closing tag at 10, minus 1 gives
        ' EndPos 9; so Substring(6, 4) yields "AB12".
        StartPos = DataStr.ToLower.IndexOf(StartD(DataType).ToLower) + StartD(DataType).Length
        EndPos = DataStr.ToLower.IndexOf(EndD(DataType).ToLower) - 1
        'Ūmverschlüsselung...
        Try
            ' A closing tag that is missing or comes before the opening tag gives a negative or
            ' out-of-range length; Substring throws, and the text becomes empty.
            [cStr] = DataStr.Substring(StartPos, (EndPos - StartPos) + 1)
        Catch ex As Exception
            [cStr] = String.Empty
        End Try

        ' Numeric tags are parsed with TryParse, and a failed parse stores -1 instead of throwing.
        If SetMember Then
            With Me
                Select Case DataType
                    Case 0 : ._TimVers = [cStr]
                    Case 1 : ._TpId = [cStr]
                    Case 2 : If Not (Integer.TryParse([cStr], ._TpIdNr)) Then ._TpIdNr = -1
                    Case 3 : If Not (Integer.TryParse([cStr], ._Profil)) Then ._Profil = -1
                    Case 4 : ._CertData = [cStr]
                    Case 5 : ._EncReportReq = [cStr]
                    Case 6 : ._EncReportRsp = [cStr]
                    Case 7 : ._EncRptItmLst = String.Empty
                End Select
            End With
        End If

        ' Certificate, request and response text is Base64 and is returned decoded; the other
        ' tags, and any empty text, are returned as Windows-1252 bytes of the raw string.
        If [cStr].Length > 0 And DataType >= 4 Then
            Return Convert.FromBase64String([cStr])
        Else
            'StatusStr auch als string darstellen.. :-D
            Return System.Text.Encoding.GetEncoding(1252).GetBytes([cStr])
        End If


    End Function
    ''' <summary>
    ''' Writes each byte as two uppercase hex digits followed by a space and trims the last space; a
    ''' Nothing array makes For Each throw, which returns the fixed error text.
    ''' </summary>
    Private Function Bytes2String(ByVal Data() As Byte) As String
        Dim s As String

        Try
            s = String.Empty

            For Each b As Byte In Data
                s &= b.ToString("X2") & " "
            Next

            Return s.Trim
        Catch ex As Exception
            Return "FEHELER oder LEER"
        End Try
    End Function

#End Region

End Class
