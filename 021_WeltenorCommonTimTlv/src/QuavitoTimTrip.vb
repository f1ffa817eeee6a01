Imports System.Text
Imports System.Convert

''' <summary>
''' Klasse zur Repräsentation von TIM-Daten, die für den Transfer zur Integration in eine Fahrt geeignet sind.
''' Damit eine Repräsentation zustande kommen kann, müssen mindestens die xml-Blöcke 'ItemListEncoded' und
''' 'TransactionRequest' vorliegen. Die unverschlüsselten Daten können dann der Klasse übergeben werden,
''' die die Dekodierung vornimmt und somit ein Objekt erzeugt, das direkt zu Verwendung geeignet ist.
''' </summary>
''' <remarks></remarks>
Partial Public Class QuavitoTimTrip

    'Eigenschaften dieses TIM-Datensatzes
    'Daten aus der ItemListData
    Private _EncItemList As String = String.Empty, _EncTransReq As String = String.Empty, _EncTransRsp As String = String.Empty
    Private _RawData As String = String.Empty, _Start As Date, _Ende As Date, _Dist As Integer = 0, _Price As Decimal, _Vat As Decimal, _VatRate As Decimal, _VatIdx As Integer
    'Daten aus der Tokenresponse
    Private _Vehicle As String = String.Empty, _HiredDist As Integer = 0, _Driver As Integer = 0
    Private _DriverRaw As String = String.Empty, _TpID As String = String.Empty
    Private _TpIdNr As UInteger, _Seqnr As UInteger
    Private _TimDecodeResult As Integer
    'Sonstiges
    Private _CalcItemHash As String = String.Empty


#Region "Properties"
    ''' <summary>
    ''' Beginn der betrachteten Fahrt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StartDate() As Date
        Get
            Return _Start
        End Get
        Set(ByVal value As Date)
            _Start = value
        End Set
    End Property

    ''' <summary>
    ''' Ende der betrachteten Fahrt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EndDate() As Date
        Get
            Return _Ende
        End Get
        Set(ByVal value As Date)
            _Ende = value
        End Set
    End Property

    ''' <summary>
    ''' Distanz der betrachteten Fahrt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Distance() As Integer
        Get
            Return _Dist
        End Get
        Set(ByVal value As Integer)
            _Dist = value
        End Set
    End Property

    ''' <summary>
    ''' Preis der betrachteten Fahrt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Price() As Decimal
        Get
            Return _Price
        End Get
        Set(ByVal value As Decimal)
            _Price = value
        End Set
    End Property

    ''' <summary>
    ''' MWSt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VAT() As Decimal
        Get
            Return _Vat
        End Get
        Set(ByVal value As Decimal)
            _Vat = value
        End Set
    End Property

    ''' <summary>
    ''' MWSt-Satz
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VatRate() As Decimal
        Get
            Return _VatRate
        End Get
        Set(ByVal value As Decimal)
            _VatRate = value
        End Set
    End Property

    ''' <summary>
    ''' Index in QuavitoTimContainer.Container
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VatIdx() As Integer
        Get
            Return _VatIdx
        End Get
        Set(ByVal value As Integer)
            _VatIdx = value
        End Set
    End Property

    ''' <summary>
    ''' kennzeichen des verwendeten Fahrzeugs
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Vehicle() As String
        Get
            Return _Vehicle
        End Get
        Set(ByVal value As String)
            ' Prefixing "" stores Nothing as an empty string.
            _Vehicle = "" & value
        End Set
    End Property

    ''' <summary>
    ''' Fahrer-ID am Schicht-Fahrzeug
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Driver() As Integer
        Get
            Return _Driver
        End Get
        Set(ByVal value As Integer)
            _Driver = value
        End Set
    End Property

    ''' <summary>
    ''' Fahrer-ID am Haupt-Fahrzeug
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DriverRaw() As String
        Get
            Return _DriverRaw
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string, and surrounding blanks are removed.
            _DriverRaw = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' angemietete Distanz
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HiredDistance() As Integer
        Get
            Return _HiredDist
        End Get
        Set(ByVal value As Integer)
            _HiredDist = value
        End Set
    End Property

    ''' <summary>
    ''' Steuerpflichtigen-ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TaxPayerID() As String
        Get
            Return _TpID
        End Get
        Set(ByVal value As String)
            _TpID = String.Empty & value
        End Set
    End Property

    ''' <summary>
    ''' TaxPayerTimNr
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TaxPayerTimNr() As UInteger
        Get
            Return _TpIdNr
        End Get
        Set(ByVal value As UInteger)
            _TpIdNr = value
        End Set
    End Property

    ''' <summary>
    ''' Zählerstand der Fahrt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SeqNr() As UInteger
        Get
            Return _Seqnr
        End Get
        Set(ByVal value As UInteger)
            _Seqnr = value
        End Set
    End Property

    ''' <summary>
    ''' signierte Repraesentation von TaxPayerTimNr
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TaxPayerTimNrI32() As Int32
        Get
            ' Bitwise reinterpretation, not conversion: 4294967295 reads as -1, and the setter
            ' maps -1 back to 4294967295.
            Return BitConverter.ToInt32(BitConverter.GetBytes(_TpIdNr), 0)
        End Get
        Set(ByVal value As Int32)
            _TpIdNr = BitConverter.ToUInt32(BitConverter.GetBytes(value), 0)
        End Set
    End Property

    ''' <summary>
    ''' signierte Repraesentation von SeqNr
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SeqNrI32() As Int32
        Get
            ' Same bit mapping as TaxPayerTimNrI32: 2147483648 reads as Int32.MinValue.
            Return BitConverter.ToInt32(BitConverter.GetBytes(_Seqnr), 0)
        End Get
        Set(ByVal value As Int32)
            _Seqnr = BitConverter.ToUInt32(BitConverter.GetBytes(value), 0)
        End Set
    End Property

    ''' <summary>
    ''' vollständiger Rohdatensatz der TIM-Sicherung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RawData() As String
        Get
            Return _RawData
        End Get
    End Property

    ''' <summary>
    ''' B64-codierte ItemListData
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EncItemListData() As String
        Get
            Return _EncItemList
        End Get
    End Property

    ''' <summary>
    ''' B64-codierte TransactionRequest
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EncTransRequest() As String
        Get
            Return _EncTransReq
        End Get
    End Property

    ''' <summary>
    ''' B64-codierte TransactionResponse
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EncTransResponse() As String
        Get
            Return _EncTransRsp
        End Get
    End Property

    ''' <summary>
    ''' Debug-Hilfe
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TimDecodeResult() As Integer
        Get
            Return _TimDecodeResult
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Dekodierung der Daten aus dem Response-Tag 'TransactionResponse'
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DecodeTransRsp(ByVal Data() As Byte) As Boolean

        ' The Base64 copy is stored before decoding, so EncTransResponse is set even when
        ' decoding fails. Tags &HC4, &HC5 and &HCB must all be present. Other tags are
        ' skipped, and a repeated tag replaces the earlier one.
        Dim IsOk As Boolean = True

        ' Die Rohdaten als Base64 merken
        _EncTransRsp = System.Convert.ToBase64String(Data)

        ' nur die Dekodierung
        Dim Tlv As IxlaLinAscii = Nothing, Tln As IxlaLinInteger = Nothing, Tls As IxlaLinInteger = Nothing
        Dim Tll As IxlaLinBinary = Nothing
        Dim Pos As Integer, Ul As Integer, Cl As Integer
        Dim CurTlv() As Byte

        Try
            'Rückgabe der Tokens
            ' * T: Steuerpflichtigen-ID
            ' * L: TIM-Nummer
            ' * S: Seqnr
            Pos = 0
            Ul = Data.GetUpperBound(0)
            Cl = 0
            CurTlv = Nothing
            ' Runs only while a tag and a length byte remain. Array.Copy throws when a length
            ' runs past the end; the outer handler catches that and sets &H2BC.
            While Pos < Ul
                'Länge zu dem nächsten Tag holen und danach das TLV extrahieren
                Cl = Data(Pos + 1)
                ReDim CurTlv(Cl + 1)
                Array.Copy(Data, Pos, CurTlv, 0, Cl + 2)

                'Tag bestimmen und unterscheiden und Werte eintragen
                Try
                    ' A failure inside FromTLV leaves through Exit Function with IsOk False.
                    ' After each tag handled without error, _TimDecodeResult is reset to 0.
                    Select Case Data(Pos)
                        Case &HC4
                            'T-Block
                            Tlv = New IxlaLinAscii
                            Tlv.FromTLV(CurTlv)
                            _TimDecodeResult = &H547
                        Case &HC5
                            'L-Block
                            Tln = New IxlaLinInteger
                            Tln.FromTLV(CurTlv)
                            _TimDecodeResult = &H548
                        Case &HCB
                            'S-Block
                            Tls = New IxlaLinInteger
                            Tls.FromTLV(CurTlv)
                            _TimDecodeResult = &H549
                        Case &H9E
                            'Binärdaten
                            Tll = New IxlaLinBinary
                            Tll.FromTLV(CurTlv)
                            _TimDecodeResult = &H54A
                        Case Else
                            ' kein reserviertes Token -> ignorieren
                    End Select
                    _TimDecodeResult = &H0
                Catch ex As Exception
                    'Fehler aufgetreten -> abbrechen
                    IsOk = False
                    Exit Function
                End Try

                'an den Anfang das nächsten TLVs positionieren
                Pos += (Cl + 2)
            End While

            'Daten erfolgreich gelesen?
            Try
                'Umsetzen in die Member
                _TpID = Tlv.AsciiVal
                ' A missing tag leaves its object Nothing, so the access throws and yields
                ' &H54B and False. Values assigned before the failing one stay set.
                _TpIdNr = Tln.IntValue
                _Seqnr = Tls.IntValue
            Catch ex As Exception
                'Fehler aufgetreten - mindestens ein TLV fehlt
                _TimDecodeResult = &H54B
                Return False
            End Try

        Catch ex As Exception
            'Fehler aufgetreten - Kodierung muss geprüft werden. 
            _TimDecodeResult = &H2BC
            Return False
        End Try

        Return IsOk

    End Function

    ''' <summary>
    ''' Speichert die angegebenen Daten in das Objekt, wenn dabei alle erforderlichen Strings im XML geladen sind, ist die 
    ''' Voraussetzung für den Abgleich der Daten untereinander gegeben. Die zurückgegebenen Daten gelten erst dann als 
    ''' geprüft, wenn das Ergebnis abgerufen und übernommen wurde.
    ''' </summary>
    ''' <param name="DataStr"></param>
    ''' <param name="IsXml"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DecodeData(ByVal DataStr As String, ByVal IsXml As Boolean) As Boolean

        'Properties zuweisen...
        Dim IsOk As Boolean = True
        ' _RawData keeps the input even when decoding fails. The parts are decoded in the
        ' order item list, request, response, each only if the one before succeeded, so a
        ' failure leaves the later parts as they were.
        _RawData = "" & DataStr
        If IsXml Then
            'Zerlegung der Request in die Einzel-Items
            Dim XA As quavitoXmlAnalyst = New quavitoXmlAnalyst(_RawData)
            With XA
                If .DataIsValid Then
                    ' Only the profile "taxi", in any letter case, or an empty profile is
                    ' taken. Any other profile returns False without storing the encoded
                    ' strings.
                    If .IsTransaction Then
                        'Daten übertragen, wenn Taxi-Profil oder kein Profil
                        If .Profile.ToLower = "taxi" Or String.IsNullOrEmpty(.Profile) Then
                            'Daten sind relevant
                            _EncItemList = .ItemList
                            _EncTransReq = .Request
                            _EncTransRsp = .Response

                            'Dekodierung der Base64-Daten
                            IsOk = DecodeItemList(Convert.FromBase64String(.ItemList))
                            If IsOk Then
                                ' TransactionRequest
                                IsOk = DecodeTransReq(Convert.FromBase64String(.Request))
                                If IsOk Then
                                    ' TransactionResponse
                                    IsOk = DecodeTransRsp(Convert.FromBase64String(.Response))
                                End If
                            End If
                        Else
                            ' es ist keine Taxifahrt, also nichts eintragen...
                            Return False
                        End If
                    Else
                        'keine Transaktion
                        IsOk = False
                    End If
                Else
                    'keine Daten einspielbar
                    IsOk = False
                End If
            End With

        Else
            'Rohformat ohne XML
            IsOk = DecodeItemList(GetBinDataOfString(DataStr, IsXml, 0, True))
            ' In the raw format, GetBinDataOfString stores each Base64 string in its member as
            ' soon as it is found, even if the decode that follows fails.
            If IsOk Then
                ' TransactionRequest
                IsOk = DecodeTransReq(GetBinDataOfString(DataStr, IsXml, 1, True))
                If IsOk Then
                    ' TransactionResponse
                    IsOk = DecodeTransRsp(GetBinDataOfString(DataStr, IsXml, 2, True))
                End If
            End If
        End If

        Return IsOk

    End Function

    ''' <summary>
    ''' versucht, die TLV-Tags Preis, Vat und VatRate eines Mehrwertsteuer-Containers zu deuten.
    ''' Fehlt Vat bei einem Betrag unter einem halben Cent oder bei 0% MWSt, wird Vat mit 0 belegt.
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <param name="Price"></param>
    ''' <param name="Vat"></param>
    ''' <param name="VatRate"></param>
    ''' <param name="Index"></param>
    ''' <returns>
    ''' True, wenn mindestens VatRate erfolgreich decodiert wurde
    ''' </returns>
    ''' <remarks></remarks>
    Private Function DecodeVatContainer(ByVal Data() As Byte, ByRef Price As IxlaLinBcdSigned, ByRef Vat As IxlaLinBcdSigned, ByRef VatRate As IxlaLinBcdUnsigned, ByRef Index As Integer) As Boolean

        'Annahme: die zugrundeliegenden Array-Daten sind immer gleich aufgebaut.

        Dim IsOK As Boolean = True, Cl As Integer, Pos As Integer, Ul As Integer
        Dim CurTlv() As Byte
        Try
            ' Index is the first byte minus &HE, so &H10 gives 2. Parsing starts at position 2
            ' to skip both header bytes.
            Index = Data(0) - &HE
            Pos = 2
            Ul = Data.GetUpperBound(0)
            Cl = 0
            CurTlv = Nothing
            ' Unknown tags are skipped, and a repeated tag replaces the earlier one. ByRef
            ' arguments are replaced as soon as their tag is read, so they keep the new
            ' objects even when a later step throws and False is returned.
            While Pos < Ul
                'Länge zu dem nächsten Tag holen und danach das TLV extrahieren
                Cl = Data(Pos + 1)
                ReDim CurTlv(Cl + 1)
                Array.Copy(Data, Pos, CurTlv, 0, Cl + 2)

                'Tag bestimmen und unterscheiden und Werte eintragen
                Select Case Data(Pos)
                    Case &HD8
                        'Preis
                        Price = New IxlaLinBcdSigned
                        Price.FromTLV(CurTlv)
                    Case &HDA
                        'Vat
                        Vat = New IxlaLinBcdSigned
                        Vat.FromTLV(CurTlv)
                    Case &HDB
                        'VatRate
                        VatRate = New IxlaLinBcdUnsigned
                        VatRate.FromTLV(CurTlv)
                End Select

                'an den Anfang das nächsten TLVs positionieren
                Pos += (Cl + 2)
            End While

            ' Fallback only when Price and VatRate exist but Vat does not. VatRate / 10000
            ' turns 1900 into r = 0.19; a Price of 0.02 then gives c = 0.0038, below 0.005, so
            ' Vat becomes 0. Otherwise Vat stays Nothing.
            If Vat Is Nothing And Not Price Is Nothing And Not VatRate Is Nothing Then
                ' Alternativrechnung fürs Vat:
                Dim r = VatRate.DecValue / 10000
                Dim c = Price.DecValue * r
                If c < 0.005 Then
                    Vat = New IxlaLinBcdSigned
                    Vat.DecValue = 0
                End If
            End If

            ' Plausibiliätsechecks
            If VatRate Is Nothing And Vat Is Nothing And Price Is Nothing Then
                ' All three False branches come down to a missing VatRate. With VatRate
                ' present the result is True even if Price or Vat is still Nothing, so callers
                ' must check both.
                Return False
            ElseIf VatRate Is Nothing And Vat Is Nothing Then
                Return False
            ElseIf VatRate Is Nothing Then
                Return False
            ElseIf VatRate.DecValue = 0 Then
                ' 0% MWSt
                If Vat Is Nothing Then
                    ' Vat nicht decodiert
                    Vat = New IxlaLinBcdSigned
                    ' At a rate of 0, a missing Vat tag is taken as a Vat of 0.
                    Vat.DecValue = 0
                End If
            End If
        Catch ex As Exception
            ' nix decodiert..
            Return False
        End Try

        Return IsOK

    End Function

    ''' <summary>
    ''' holt einen der Strings request, response oder itemlist aus dem angegebenen Code und dekodiert ihn zu
    ''' einem byte-Array
    ''' </summary>
    ''' <param name="DataStr"></param>
    ''' <param name="IsXml">gibt an, ob DataStr im XML-Format vorliegt</param>
    ''' <param name="DataType">Typ-Selektor; kann Werte 0..2 annehmen</param>
    ''' <param name="SetMember">überträgt den gefundenen String in das zugehörige Member</param>
    ''' <returns>
    ''' Array im Erfolgsfall,
    ''' Empty-Array bei Fehler
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetBinDataOfString(ByVal DataStr As String, ByVal IsXml As Boolean, ByVal DataType As Integer, ByVal SetMember As Boolean) As Byte()
        ' DataType 0, 1 and 2 select item list, request and response in all three arrays, so
        ' the arrays must keep the same order.
        Dim DT() As String = New String() {"ItemListEncoded", "TransactionRequest", "TransactionResponse"} _
            , STR() As String = New String() {"<ItemListEncoded>", "<TransactionRequest>", "<TransactionResponse>"} _
            , END_TAG() As String = New String() {"</ItemListEncoded>", "</TransactionRequest>", "</TransactionResponse>"}
        Dim Result() As Byte = Nothing, ResultB64 As String = String.Empty, Pos1 As Integer, Pos2 As Integer
        If IsXml Then
            'Extraktion der relevanten Daten
            Pos1 = DataStr.ToLower.IndexOf(STR(DataType).ToLower) + STR(DataType).Length
            Pos2 = DataStr.ToLower.IndexOf(END_TAG(DataType).ToLower) - 1
            Try
                ' An end tag before the start tag gives a negative length; Substring then
                ' throws and the result is empty.
                ResultB64 = DataStr.Substring(Pos1, Pos2 - Pos1 + 1)
            Catch ex As Exception
                ResultB64 = String.Empty
            End Try
        Else
            'Rohformat: Zeilen der Form "Name: Wert"
            Pos1 = DataStr.IndexOf(":")
            ' Any colon in the text selects the line format. Without one, the whole text is
            ' taken as Base64 for every DataType, so all three parts decode from the same
            ' data.
            If Pos1 > -1 Then
                'Aufteilung als Liste...
                DataStr = DataStr.Replace(vbCr, "")
                Dim RawStrList() As String = DataStr.Split(vbLf.ToCharArray)
                Dim Ll As Integer = RawStrList.GetLowerBound(0), Ul As Integer = RawStrList.GetUpperBound(0), I As Integer
                For I = Ll To Ul
                    ' The first line whose trimmed text starts with the name, in any letter
                    ' case, wins. The value is everything after its first colon, trimmed, so
                    ' "TransactionRequest: AAAA" gives "AAAA".
                    If RawStrList(I).Trim.ToLower.StartsWith(DT(DataType).ToLower) Then
                        'Das ist die Zeile.....
                        ResultB64 = RawStrList(I).Trim
                        Pos1 = ResultB64.IndexOf(":")
                        ResultB64 = ResultB64.Substring(Pos1 + 1, ResultB64.Length - (Pos1 + 1)).Trim
                        Exit For
                    End If
                Next I
            Else
                ' direkte Zuordnung, nur reine Base64-Daten
                ResultB64 = DataStr
            End If
        End If

        'Zuweisung zu den Membern, sobald gefunden:
        If SetMember Then
            ' The member is overwritten even with an empty string when nothing was found.
            ' Nothing found returns an empty array, while text that is not valid Base64 throws
            ' FormatException.
            Select Case DataType
                Case 0
                    _EncItemList = ResultB64
                Case 1
                    _EncTransReq = ResultB64
                Case 2
                    _EncTransRsp = ResultB64
            End Select
        End If

        'Nur wenn alles passt, eine Übergabe anbieten....
        If ResultB64.Length > 0 Then Return Convert.FromBase64String(ResultB64) Else Return New Byte() {}

    End Function

End Class
