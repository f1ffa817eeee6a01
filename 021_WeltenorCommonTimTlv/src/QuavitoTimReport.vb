Imports System.Globalization
Imports System.IO
Imports System.Convert
Imports System.Text
''' <summary>
''' QuavitoTimData
''' Verpackt die TCP-Daten aus dem NAM und dekodiert die Bits.
''' 1.0.3.1 zweiter test Container Überschreiben nach checksum fehler im Biller
''' </summary>
''' <remarks></remarks>

Partial Public Class QuavitoTimReport

#Region "    Field declarations..."
    ''' <summary>
    ''' Der ReportRequest kommt in einer ASN.1-kodierten Struktur von der NAM-Komponente. Wir nehmen einfach
    ''' die Bits und geben alles weiter. Unverschlüsselt
    ''' </summary>
    ''' <remarks></remarks>
    Private _EncReportReq As String = String.Empty

    ''' <summary>
    ''' Der ReportResponse kommt in einer ASN.1-kodierten Struktur von der NAM-Komponente. Wir nehmen einfach
    ''' die Bits und geben alles weiter. Unverschlüsselt
    ''' </summary>
    ''' <remarks></remarks>
    Private _EncReportRsp As String = String.Empty

    Private _EncRptItmLst As String = String.Empty

    ''' <summary>
    ''' Die Reportdaten
    ''' </summary>
    ''' <remarks></remarks>
    Private _Container(9) As QuavitoTimContainer

    ''' <summary>
    ''' Steuerpflichtiger
    ''' </summary>
    ''' <remarks></remarks>
    Private _TpId As String = String.Empty

    ''' <summary>
    ''' TpIdNr als Suffix des Taxomat-NAMs
    ''' </summary>
    ''' <remarks></remarks>
    Private _TpIdNo As UInteger = 0

    ''' <summary>
    ''' Reportsequenznummer, verwaltet durch den TIM intern
    ''' </summary>
    ''' <remarks></remarks>
    Private _SeqRpt As UInteger = 0

    ''' <summary>
    ''' TransactSeqnr. des ersten Items in einem Report
    ''' </summary>
    ''' <remarks></remarks>
    Private _SeqTrnsStart As UInteger = 0

    ''' <summary>
    ''' TransactSeqnr. des letzten Items in einem Report
    ''' </summary>
    ''' <remarks></remarks>
    Private _SeqTrnsEnde As UInteger = 0

    ''' <summary>
    ''' Datum und Zeit des Reports
    ''' </summary>
    ''' <remarks></remarks>
    Private _ReportDate As DateTime

    ''' <summary>
    ''' Signatur des Reports
    ''' </summary>
    ''' <remarks></remarks>
    Private _Sig As String = String.Empty

    ''' <summary>
    ''' Wird gesetzt, wenn der sig-Wert nicht im ItemRecord enthalten ist (das ist nämlich die
    ''' aktuelle Version, welche die Taxi-Reporthilfe benutzt.
    ''' </summary>
    ''' <remarks></remarks>
    Private _OldDataFormat As Boolean = False

    ''' <summary>
    ''' Wird vom Taxomat NAM gesetzt. Ist eigentlich der Hash aus dem PEM-String.
    ''' </summary>
    ''' <remarks></remarks>
    Private _FzgID As String = String.Empty

    ''' <summary>
    ''' Fahrer-ID (Recep), oder 0 (nicht angemeldet)
    ''' </summary>
    ''' <remarks></remarks>
    Private _Driver As Integer
    Private _DriverRaw As String = String.Empty

    Private _TotKm As UInteger = 0
    Private _BesKm As UInteger = 0
    Private _Touren As Integer = 0
    Private _Zuschl As Decimal = 0.0
    Private _TotUms As Decimal = 0.0
    Private _Datum As Date

    Private _IsShiftStart As Boolean = False

    Private _IsDummy As Boolean = False

    Private _TimDecodeResult As Integer

    ''' <summary>
    ''' Der von uns selber gerechnete Hash aus Blocklänge + Signer-Algo-OID + PEM-PublickKey (ohne Bezeichner)
    ''' </summary>
    ''' <remarks></remarks>
    Private _CalcItemHash As String = String.Empty
    ''' <summary>
    ''' A fixed de-DE culture is used to write and to parse the packed text, so the result does not
    ''' depend on the machine culture. For example, 12.5 is written as "12,5", and dates use the
    ''' day.month.year short form.
    ''' </summary>
    Private _CI As CultureInfo = CultureInfo.GetCultureInfo("de-DE")

#End Region

#Region "    Contructors..."

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor überladen, um Strings mitzugeben
    ''' </summary>
    ''' <param name="Req"></param>
    ''' <param name="Rsp"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Req As String, ByVal Rsp As String)
        MyBase.New()

        ' Concatenating with "" turns a Nothing argument into an empty string, so later length
        ' checks never see Nothing.
        _EncReportReq = String.Concat("", Req)
        _EncReportRsp = String.Concat("", Rsp)
    End Sub

    ''' <summary>
    ''' Constructor überladen, um Strings für Request und Response und Itemlist mitzugeben
    ''' 04.02.09
    ''' </summary>
    ''' <param name="Req"></param>
    ''' <param name="Rsp"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Req As String, ByVal Rsp As String, ByVal ItmLst As String)
        MyBase.New()

        _EncReportReq = String.Concat("", Req)
        _EncReportRsp = String.Concat("", Rsp)
        _EncRptItmLst = String.Concat("", ItmLst)
    End Sub

#End Region

#Region "    Property declarations..."

    Public Property IsShiftStart() As Boolean
        Set(ByVal value As Boolean)
            _IsShiftStart = value
        End Set
        Get
            ' For old-format reports the setter value is ignored. A shift start is then derived as
            ' ReportDate equal to ShiftStartDate to the tick; a difference of even one second
            ' gives False.
            If _OldDataFormat Then
                Return Date.Compare(_ReportDate, _Datum) = 0
            Else
                Return _IsShiftStart
            End If
        End Get
    End Property

    Public Property VehicleID() As String
        Set(ByVal value As String)
            ' Nothing is stored as an empty string.
            _FzgID = String.Empty & value
        End Set
        Get
            Return _FzgID
        End Get
    End Property
    ''' <summary>
    ''' TotalDistance and TotKm share _TotKm. HiredDistance/BesKm, Hirings/Touren,
    ''' Supplements/Zuschl, TotalFare/TotUms and ShiftStartDate/ShiftStart also share one field
    ''' each. When both lines of a pair are read back, the later line wins.
    ''' </summary>
    Public Property TotalDistance() As UInteger
        Set(ByVal value As UInteger)
            _TotKm = value
        End Set
        Get
            Return _TotKm
        End Get
    End Property
    Public Property HiredDistance() As UInteger
        Set(ByVal value As UInteger)
            _BesKm = value
        End Set
        Get
            Return _BesKm
        End Get
    End Property
    Public Property Hirings() As Integer
        Set(ByVal value As Integer)
            _Touren = value
        End Set
        Get
            Return _Touren
        End Get
    End Property
    Public Property Supplements() As Decimal
        Set(ByVal value As Decimal)
            _Zuschl = value
        End Set
        Get
            Return _Zuschl
        End Get
    End Property
    Public Property TotalFare() As Decimal
        Set(ByVal value As Decimal)
            _TotUms = value
        End Set
        Get
            Return _TotUms
        End Get
    End Property
    Public Property ShiftStartDate() As Date
        Set(ByVal value As Date)
            _Datum = value
        End Set
        Get
            Return _Datum
        End Get
    End Property

    ''' <summary>
    ''' Ein QuavitoTimContainer per Index::..
    ''' </summary>
    ''' <param name="ContainerIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Container(ByVal ContainerIndex As Integer) As QuavitoTimContainer
        Get
            ' Valid indexes are 0 to 9. An out-of-range index returns Nothing instead of throwing,
            ' just as an unset slot does.
            Try
                Return _Container(ContainerIndex)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Datum und Zeit des Reports
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportDate() As DateTime
        Set(ByVal value As DateTime)
            _ReportDate = value
        End Set
        Get
            Return _ReportDate
        End Get
    End Property

    ''' <summary>
    ''' Signatur + graue Teile im Array des QuavitoTimReports
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Signature() As Byte()
        Get
            ' Malformed Base64 in _Sig yields an empty array instead of an exception, so callers
            ' never get Nothing.
            Try
                Return Convert.FromBase64String(_Sig)
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Get
    End Property
    Public ReadOnly Property SigBase64() As String
        Get
            Return _Sig
        End Get
    End Property

    ''' <summary>
    ''' Steuerpflichtiger
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TpId() As String
        Set(ByVal value As String)
            _TpId = value
        End Set

        Get
            Return _TpId
        End Get

    End Property


    ''' <summary>
    ''' TIM-Nummer
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TpIdNr() As UInteger
        Set(ByVal value As UInteger)
            _TpIdNo = value
        End Set
        Get
            Return _TpIdNo
        End Get
    End Property
    Public Property Driver() As Integer
        Set(ByVal value As Integer)
            _Driver = value
        End Set
        Get
            Return _Driver
        End Get
    End Property
    Public Property DriverRaw() As String
        Set(ByVal value As String)
            ' Nothing becomes an empty string and surrounding whitespace is trimmed, so a stored
            ' value never carries a line break at either end into the line-based text.
            _DriverRaw = (String.Empty & value).Trim
        End Set
        Get
            Return _DriverRaw
        End Get
    End Property

    Public Property TotKm() As UInteger
        Set(ByVal value As UInteger)
            _TotKm = value
        End Set
        Get
            Return _TotKm
        End Get
    End Property
    Public Property BesKm() As UInteger
        Set(ByVal value As UInteger)
            _BesKm = value
        End Set
        Get
            Return _BesKm
        End Get
    End Property
    Public Property Touren() As Integer
        Set(ByVal value As Integer)
            _Touren = value
        End Set
        Get
            Return _Touren
        End Get
    End Property
    Public Property Zuschl() As Decimal
        Set(ByVal value As Decimal)
            _Zuschl = value
        End Set
        Get
            Return _Zuschl
        End Get
    End Property
    Public Property TotUms() As Decimal
        Set(ByVal value As Decimal)
            _TotUms = value
        End Set
        Get
            Return _TotUms
        End Get
    End Property
    Public Property ShiftStart() As Date
        Set(ByVal value As Date)
            _Datum = value
        End Set
        Get
            Return _Datum
        End Get
    End Property

    ''' <summary>
    ''' Die Reportsequenznummer kommt vom TIM und ist stets höher als die letzte Seq.Nr..
    ''' Dies wird vom NAM kontrolliert und darf nicht negativ oder tiefer sein. Dann kommen vom
    ''' TIM nur sehr alte Reports (idr. bei Reset!)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportSeqNr() As UInteger
        Set(ByVal value As UInteger)
            _SeqRpt = value
        End Set
        Get
            Return _SeqRpt
        End Get
    End Property
    ''' <summary>
    ''' Die ItemSeqnr. kann für Startwert oder Endwert gelten, der theoretisch beliebig, spätestens
    ''' beim Zurckzählen auf den Startwert (siehe bei 99999).. Kommt vom TIM.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TransActSeqNrStart() As UInteger
        Set(ByVal value As UInteger)
            _SeqTrnsStart = value
        End Set
        Get
            Return _SeqTrnsStart
        End Get
    End Property
    Public Property TransActSeqNrEnde() As UInteger
        Set(ByVal value As UInteger)
            _SeqTrnsEnde = value
        End Set
        Get
            Return _SeqTrnsEnde
        End Get
    End Property
    Public ReadOnly Property EncItemList() As String
        Get
            Return _EncRptItmLst
        End Get
    End Property
    Public ReadOnly Property EncRequest() As String
        Get
            Return _EncReportReq
        End Get
    End Property
    Public ReadOnly Property EncResponse() As String
        Get
            Return _EncReportRsp
        End Get
    End Property

    Public ReadOnly Property TimDecodeResult() As Integer
        Get
            Return _TimDecodeResult
        End Get
    End Property

    ''' <summary>
    ''' Friend, so only code in this assembly sets it. QuavitoTimInitData.Decode sets it before
    ''' calling DecodeData.
    ''' </summary>
    Friend Property IsOldFormat() As Boolean
        Set(ByVal value As Boolean)
            _OldDataFormat = value
        End Set
        Get
            Return _OldDataFormat
        End Get
    End Property
#End Region

#Region "    Public Methods..."

    ''' <summary>
    ''' Gibt zurück oder setzt, ob diese Items ein Dummy-RaahmenItems ist
    ''' Setzen des Containerindex wirkt sich auf alle container aus.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Creation Date: 12.08.2009
    ''' updated: 14.01.2010
    ''' </remarks>
    Public Property IsDummy() As Boolean
        Set(ByVal value As Boolean)
            _IsDummy = value
            ' Setting True creates only the missing containers, each with ContainerID equal to its
            ' slot index, and keeps existing ones. Setting False removes nothing.
            If _IsDummy Then
                For i As Integer = _Container.GetLowerBound(0) To _Container.GetUpperBound(0)
                    If _Container(i) Is Nothing Then
                        _Container(i) = New Weltenor.Common.TimTlv.QuavitoTimContainer
                        _Container(i).ContainerID = i
                    End If
                Next i
            End If
        End Set
        Get
            Dim j As Boolean

            Return j
        End Get
    End Property

    ''' <summary>
    ''' Füllt den Report mit Daten aus einem String
    ''' </summary>
    ''' <param name="DataStr">QuavitoTimData-Objektstring</param>
    ''' <returns>True falls ok, False wenn nicht…</returns>
    ''' <remarks></remarks>
    Public Function FromQuavitoString(ByVal DataStr As String) As Boolean
        Dim i As Integer
        Dim dStr As String

        Try
            FromQuavitoString = True

            'Inhalt der Reportdaten..
            Dim cnt As New StringReader(New ASCIIEncoding().GetString(Convert.FromBase64String(DataStr)))

            i = 0
            dStr = Nothing

            Do
                dStr = cnt.ReadLine
                If dStr IsNot Nothing Then
                    i += 1
                    Select Case i
                        Case 1 To 10
                            ' An existing container is reused and overwritten in place rather than
                            ' replaced.
                            If _Container(i - 1) Is Nothing Then
                                _Container(i - 1) = New QuavitoTimContainer
                            End If

                            _Container(i - 1).FromQuavitoString(dStr)

                        ' Only the exact text "1" counts as True; "0" and anything else give
                        ' False.
                        Case 11 : Me.IsShiftStart = dStr.Equals("1")
                        Case 12 : Me.VehicleID = dStr
                        Case 13 : Me.TotalDistance = UInteger.Parse(dStr, _CI)
                        Case 14 : Me.HiredDistance = UInteger.Parse(dStr, _CI)
                        Case 15 : Me.Hirings = Integer.Parse(dStr, _CI)
                        Case 16 : Me.Supplements = Decimal.Parse(dStr, _CI)
                        Case 17 : Me.TotalFare = Decimal.Parse(dStr, _CI)
                        Case 18 : Me.ShiftStartDate = DateTime.Parse(dStr, _CI)
                        Case 19 : Me.ReportDate = DateTime.Parse(dStr, _CI)
                        Case 20 : _Sig = dStr
                        Case 21 : Me.TpId = dStr
                        Case 22 : Me.TpIdNr = UInteger.Parse(dStr, _CI)
                        Case 23 : Me.Driver = Integer.Parse(dStr, _CI)
                        Case 24 : Me.DriverRaw = dStr
                        Case 25 : Me.TotKm = UInteger.Parse(dStr, _CI)
                        Case 26 : Me.BesKm = UInteger.Parse(dStr, _CI)
                        Case 27 : Me.Touren = Integer.Parse(dStr, _CI)
                        Case 28 : Me.Zuschl = Decimal.Parse(dStr, _CI)
                        Case 29 : Me.TotUms = Decimal.Parse(dStr, _CI)
                        Case 30 : Me.ShiftStart = DateTime.Parse(dStr, _CI)
                        Case 31 : Me.ReportSeqNr = UInteger.Parse(dStr, _CI)
                        Case 32 : Me.TransActSeqNrStart = UInteger.Parse(dStr, _CI)
                        Case 33 : Me.TransActSeqNrEnde = UInteger.Parse(dStr, _CI)
                        Case 34 : Me.IsOldFormat = dStr.Equals("1")
                        ' Setting True through the property also creates containers for any slots
                        ' still empty.
                        Case 35 : Me.IsDummy = dStr.Equals("1")
                    End Select
                End If

            Loop While dStr IsNot Nothing

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gibt ein Textobjekt zurück, welches mit FromString() wieder ursprünglich eingescannt werden kann
    ''' 
    ''' </summary>
    ''' <param name="IsOk">Setzt die Variable IsOk auf Falsch bei einem Fehler</param>
    ''' <returns>Textobjekt des QuavitoTimData-Objekts</returns>
    ''' <remarks>
    '''  updated: 14.01.2010
    ''' </remarks>
    Public Function ToQuavitoString(ByRef IsOk As Boolean) As String
        Dim sb As StringBuilder
        Dim i As Integer

        ToQuavitoString = String.Empty
        Try
            IsOk = True
            sb = New StringBuilder

            With Me
                For i = 0 To 9
                    ' Writing modifies the object: empty slots get a new container with
                    ' ContainerID equal to its index, the same as IsDummy = True.
                    If _Container(i) Is Nothing Then
                        _Container(i) = New QuavitoTimContainer
                        _Container(i).ContainerID = i
                    End If
                    ' On reading, each container takes exactly one line, so a
                    ' container's text must be a single line with no line breaks.
                    sb.AppendLine(_Container(i).ToQuavitoString())
                Next
                ' The getter is used here, so an old-format report writes the derived date
                ' comparison rather than the stored flag.
                If .IsShiftStart Then
                    sb.AppendLine("1")
                Else
                    sb.AppendLine("0")
                End If
                sb.AppendLine(.VehicleID)
                sb.AppendLine(.TotalDistance.ToString(_CI))
                sb.AppendLine(.HiredDistance.ToString(_CI))
                sb.AppendLine(.Hirings.ToString(_CI))
                sb.AppendLine(.Supplements.ToString(_CI))
                sb.AppendLine(.TotalFare.ToString(_CI))
                sb.AppendLine(.ShiftStartDate.ToString(_CI))
                sb.AppendLine(.ReportDate.ToString(_CI))
                sb.AppendLine(.SigBase64)
                sb.AppendLine(.TpId)
                sb.AppendLine(.TpIdNr.ToString(_CI))
                sb.AppendLine(.Driver.ToString(_CI))
                sb.AppendLine(.DriverRaw)
                sb.AppendLine(.TotKm.ToString(_CI))
                sb.AppendLine(.BesKm.ToString(_CI))
                sb.AppendLine(.Touren.ToString(_CI))
                sb.AppendLine(.Zuschl.ToString(_CI))
                sb.AppendLine(.TotUms.ToString(_CI))
                sb.AppendLine(.ShiftStart.ToString(_CI))
                sb.AppendLine(.ReportSeqNr.ToString(_CI))
                sb.AppendLine(.TransActSeqNrStart.ToString(_CI))
                sb.AppendLine(.TransActSeqNrEnde.ToString(_CI))
                If .IsOldFormat Then
                    sb.AppendLine("1")
                Else
                    sb.AppendLine("0")
                End If
                If Me.IsDummy Then
                    sb.AppendLine("1")
                Else
                    sb.AppendLine("0")
                End If


                ' ASCII encoding turns every non-ASCII character into '?'. A TpId, VehicleID or
                ' DriverRaw containing umlauts therefore comes back with '?' in place of those
                ' characters after FromQuavitoString.
                Return Convert.ToBase64String(New ASCIIEncoding().GetBytes(sb.ToString))
            End With

        Catch ex As Exception
            IsOk = False
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Interface-Methode, in der die Werte von Request, Response und Artikelliste...
    ''' </summary>
    ''' <param name="Request">MsgSendReportRequest (Asn.1)</param>
    ''' <param name="Response">MsgSendReportResponse (Asn.1)</param>
    ''' <returns>Ob die Anhalysierung gelungen ist!</returns>
    ''' <remarks>04.02.09 added L</remarks>
    Public Function DecodeData(ByVal Request As String, ByVal Response As String) As Boolean
        ' Nothing arguments become empty strings before decoding.
        _EncReportReq = String.Concat("", Request)
        _EncReportRsp = String.Concat("", Response)

        'Die Reportsignatur aus dem Response berechnen...
        Return Me.DecodeData()
    End Function

    ''' <summary>
    ''' Analysierung der Reportdaten, wobei sich zwei Anhalsysen verzweigen:
    ''' die der alten Methode (indem sign noch in den Reportdata... vorhanden
    ''' die nun neuere, indem sig in den Response und R/R wandert..welches
    ''' channges and the VersionBelt, der die alte abwärtskompatibiltät auch beim online-Selber 
    ''' ermöglicht (Mail 15.01.09/9:12...
    ''' </summary>
    ''' <param name="Request">MsgSendReportRequest (Asn.1)</param>
    ''' <param name="Response">MsgSendReportResponse (Asn.1)</param>
    ''' <param name="ItmLst">Itemlist (Asn.1)</param>
    ''' <returns>Ob die Anhalysierung gelungen ist!</returns>
    ''' <remarks>04.02.09
    ''' 23.10.2012 - die Itemlist ist auf 2k verkürzt, womit einige Felder nicht mehr vorhanden sind.
    ''' </remarks>
    Public Function DecodeData(ByVal Request As String, ByVal Response As String, ByVal ItmLst As String) As Boolean
        _EncReportReq = String.Concat("", Request)
        _EncReportRsp = String.Concat("", Response)
        _EncRptItmLst = String.Concat("", ItmLst)

        'Die Reportsignatur aus dem Response berechnen...
        If DecodeItemList(Convert.FromBase64String(_EncRptItmLst)) Then

            Return True
        Else
            'Siehe DecodeData oben..
            Return False
        End If

    End Function

#End Region

End Class
