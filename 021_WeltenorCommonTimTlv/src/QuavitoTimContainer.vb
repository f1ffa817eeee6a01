Imports System.Globalization
Imports System.Text

Public Class QuavitoTimContainer

    'Daten des Containers
    Private _DataB64 As String = String.Empty
    ''' <summary>
    ''' _ContID starts at -1, meaning unknown. DecodeData treats any value below 1 as
    ''' main-container data, where the first byte carries the ID.
    ''' </summary>
    Private _ContID As Integer = -1, _Umsatz As Decimal, _NegUms As Decimal, _VAT As Decimal, _VATrate As Decimal
    Private _Counter As UInteger, _Overflow As Boolean = False, _VatChnge As Boolean = False
    Private _HttpDecodeResult As Integer

    ''' <summary>
    ''' All saving and parsing uses de-DE, so decimals are written with a comma: 12.5 becomes
    ''' "12,5". FromQuavitoString and ToQuavitoString must keep the same culture, or stored
    ''' strings no longer parse.
    ''' </summary>
    Private _CI As CultureInfo


    ''' <summary>
    ''' Initializes a new instance of the QuavitoTimContainer class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'Initialisierung ohne Hinweis
        _CI = CultureInfo.GetCultureInfo("de-DE")
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the QuavitoTimContainer class.
    ''' </summary>
    ''' <param name="Data">The data.</param>
    ''' <param name="Index">The index.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Data As String, ByVal Index As Integer)
        'Initialisierung, Index weicht ab
        _CI = CultureInfo.GetCultureInfo("de-DE")
        ' The index must be set before DecodeData runs. An Index of 1 or more means Data holds
        ' no ID byte; an Index below 1 makes DecodeData take the ID from the first byte.
        ' Prefixing "" turns Nothing into an empty string. The result of DecodeData is not
        ' kept, so a failed decode only shows as default values.
        _DataB64 = "" & Data
        'Index übernehmen
        _ContID = Index
        'Daten auswerten
        DecodeData()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the QuavitoTimContainer class.
    ''' </summary>
    ''' <param name="Data">The data.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Data As String)
        'Initialisierung
        _CI = CultureInfo.GetCultureInfo("de-DE")
        ' _ContID is still -1 here, so DecodeData expects the ID byte at the start of Data.
        _DataB64 = "" & Data
        ' Daten dekodieren....
        DecodeData()
    End Sub

    ''' <summary>
    ''' Index des Containers in der TIM
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ContainerID() As Integer
        Get
            Return _ContID
        End Get
        Set(ByVal value As Integer)
            _ContID = value
        End Set
    End Property

    ''' <summary>
    ''' Gesamtumsatz in Cent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TurnOver() As Decimal
        Get
            Return _Umsatz
        End Get
        Set(ByVal value As Decimal)
            _Umsatz = value
        End Set
    End Property

    ''' <summary>
    ''' Negativer Umsatz in Cent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NegTurnOver() As Decimal
        Get
            Return _NegUms
        End Get
        Set(ByVal value As Decimal)
            _NegUms = value
        End Set
    End Property

    ''' <summary>
    ''' MWSt in Cent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VAT() As Decimal
        Get
            Return _VAT
        End Get
        Set(ByVal value As Decimal)
            _VAT = value
        End Set
    End Property

    ''' <summary>
    ''' Mehrwertsteuersatz in %
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VatRate() As Decimal
        Get
            Return _VATrate
        End Get
        Set(ByVal value As Decimal)
            _VATrate = value
        End Set
    End Property

    ''' <summary>
    ''' Counter als uint
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TurnoverCounter() As UInteger
        Get
            Return _Counter
        End Get
        Set(ByVal value As UInteger)
            _Counter = value
        End Set
    End Property

    ''' <summary>
    ''' Counter als Int32 (bitweise übernommen)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CounterTOInt32() As Int32
        Get
            ' Reinterprets the same 32 bits rather than converting the value: 4294967295 reads
            ' as -1 and 2147483648 as Int32.MinValue. The setter maps back, so -1 becomes
            ' 4294967295.
            Return BitConverter.ToInt32(BitConverter.GetBytes(_Counter), 0)
        End Get
        Set(ByVal value As Int32)
            _Counter = BitConverter.ToUInt32(BitConverter.GetBytes(value), 0)
        End Set
    End Property

    ''' <summary>
    ''' Container-Overflow
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Overflow() As Boolean
        Get
            Return _Overflow
        End Get
        Set(ByVal value As Boolean)
            _Overflow = value
        End Set
    End Property

    ''' <summary>
    ''' MWSt-Wechsel während der Schicht
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VatHasChanged() As Boolean
        Get
            Return _VatChnge
        End Get
        Set(ByVal value As Boolean)
            _VatChnge = value
        End Set
    End Property

    ''' <summary>
    ''' Debug-Hilfe
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HttpDecodeResult() As Integer
        Get
            Return _HttpDecodeResult
        End Get
    End Property

    ''' <summary>
    ''' Aufbaufunktion des Containers, wenn alle Werte als String gegeben sind
    ''' </summary>
    ''' <param name="DataStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FromQuavitoString(ByVal DataStr As String) As Boolean

        ' Expects Base64 of ASCII text with one value per line, in the order written by
        ' ToQuavitoString. A parse error returns False, but fields read before it are already
        ' overwritten. Missing trailing lines leave their fields unchanged, and lines after
        ' the eighth are ignored.
        Dim IsOk As Boolean = True, ItemCount As Integer, Buf As String
        Dim Rd As IO.StringReader

        Try

            'Daten holen
            Rd = New IO.StringReader(New ASCIIEncoding().GetString(Convert.FromBase64String(DataStr)))

            'Daten in die Object-Members schreiben
            'Reihenfolge: ID, Umsatz, negativer Umsatz, Mehrwertsteuer, Mehrwersteuersatz, Zähler, Overflow-Flag, VatChange-Flag
            ItemCount = 0

            ' Buf starts as Nothing, so the first pass only reads the first line; the test
            ' sits at the end of the loop. Empty lines are skipped without counting, so a
            ' blank line does not shift later fields.
            Buf = Nothing
            Do
                If Not String.IsNullOrEmpty(Buf) Then
                    'Ziel festlegen und Wert übertragen
                    ItemCount += 1   'ab hier als Nummer der erwarteten Daten verwenden
                    ' ItemCount was just raised, so ItemCount - 1 is the zero-based field
                    ' index.
                    Select Case ItemCount - 1
                        'Reihenfolge: ID, Umsatz, negativer Umsatz, Mehrwertsteuer, Mehrwersteuersatz, Zähler, Overflow-Flag, VatChange-Flag
                        Case 0 : _ContID = Int32.Parse(Buf, _CI)
                        Case 1 : _Umsatz = Decimal.Parse(Buf, _CI)
                        Case 2 : _NegUms = Decimal.Parse(Buf, _CI)
                        Case 3 : _VAT = Decimal.Parse(Buf, _CI)
                        Case 4 : _VATrate = Decimal.Parse(Buf, _CI)
                        ' Negative text or a value above 4294967295 throws and makes the
                        ' result False.
                        Case 5 : _Counter = UInt32.Parse(Buf, _CI)
                        ' Only the exact text "1" sets a flag. "true", " 1" or any other text
                        ' clears it.
                        Case 6 : _Overflow = Buf.Equals("1")
                        Case 7 : _VatChnge = Buf.Equals("1")
                    End Select
                End If
                'weiterlesen
                Buf = Rd.ReadLine()
            Loop While Not Buf Is Nothing

        Catch ex As Exception
            'okay, etwas ist schief gegangen, Daten wurden nicht sauber verarbeitet
            IsOk = False
        End Try

        'zurück an den Aufrufer
        Return IsOk

    End Function

    ''' <summary>
    ''' Rückgabe des Containers als gültiger String in Quavito-Konvention
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToQuavitoString() As String
        ' The literal False is passed through a temporary, so the success flag is dropped. An
        ' empty string is the only sign of failure.
        Return ToQuavitoString(False)
    End Function

    ''' <summary>
    ''' Rückgabe des Containers als gültiger String in Quavito-Konvention
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToQuavitoString(ByRef IsOk As Boolean) As String

        Dim Buf As StringBuilder

        Try

            IsOk = True

            'Ausgabestring zusammenbauen und als B64 zurückgeben
            'Reihenfolge: ID, Umsatz, negativer Umsatz, Mehrwertsteuer, Mehrwersteuersatz, Zähler, Overflow-Flag, VatChange-Flag
            Buf = New StringBuilder
            ' Writes eight lines, each ended by a line break, in the fixed order
            ' FromQuavitoString reads them. Adding or reordering a line breaks reading of
            ' strings saved earlier.
            Buf.AppendLine(_ContID.ToString(_CI))
            Buf.AppendLine(_Umsatz.ToString(_CI))
            Buf.AppendLine(_NegUms.ToString(_CI))
            Buf.AppendLine(_VAT.ToString(_CI))
            Buf.AppendLine(_VATrate.ToString(_CI))
            Buf.AppendLine(_Counter.ToString(_CI))
            ' Flags are written as "1" or "0" because FromQuavitoString treats only "1" as
            ' set.
            If _Overflow Then
                Buf.AppendLine("1")
            Else
                Buf.AppendLine("0")
            End If
            If _VatChnge Then
                Buf.AppendLine("1")
            Else
                Buf.AppendLine("0")
            End If

            'Rückgabe als B64-String
            Return Convert.ToBase64String(New ASCIIEncoding().GetBytes(Buf.ToString()))

        Catch ex As Exception
            'Ups, da ist wohl etwas schief gegangen, also Rückgabe eines Leerstrings mit Fehler
            IsOk = False
            Return String.Empty
        End Try

    End Function

#Region "Implementation"
    ''' <summary>
    ''' Implementierung der Dekodierung
    ''' kann zwei Annahmen treffen: 
    ''' 1. das TLV stammt vom Abruf des Hauptcontainers
    ''' - die ID steht im ersten Byte
    ''' - die Summanden können in beliebiger Reihenfolge vorliegen
    ''' 2. das TLV stammt von einem Abruf mit bekanntem Containerindex
    ''' - also ist die ID nicht enthalten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DecodeData() As Boolean

        ' Every exception is caught here and turned into False.
        Dim IsOk As Boolean = True
        Dim BinData() As Byte = Nothing
        Dim Cl As Integer, Pos As Integer, Ul As Integer
        Dim TimTrnsUmsCent As IxlaLinBcdSigned = Nothing _
            , TimTrnsNeUCent As IxlaLinBcdSigned = Nothing _
            , TimTrnsVatCent As IxlaLinBcdSigned = Nothing _
            , TimTrnsVatRat As IxlaLinBcdUnsigned = Nothing _
            , TimTrnsNumber As IxlaLinBcdUnsigned = Nothing
        Dim CurTlv() As Byte
        Try
            'Selbst alle Daten in Bytes auflösen
            If _ContID < 1 Then
                'Annahme 1: Abruf des Hauptcontainers
                Dim RawData() As Byte = Convert.FromBase64String(_DataB64)
                ' The ID is the first byte minus &HE0, so &HE3 gives 3. A first byte below
                ' &HE1 gives zero or a negative ID.
                _ContID = RawData(0) - &HE0
                'Daten an dieser Stelle aufteilen und den Container extrahieren
                ReDim BinData(RawData.Length - 3)
                Array.ConstrainedCopy(RawData, 2, BinData, 0, BinData.Length)
            Else
                'Annahme 2: Abruf eines bestimmten Containers
                BinData = Convert.FromBase64String(_DataB64)
            End If

            ' Payload in einzelne TLVs an den Kopfbytes aufteilen und verarbeiten
            Pos = 0
            ' The loop needs a tag and a length byte, so it runs only while at least two bytes
            ' remain. A single trailing byte is ignored; an empty payload gives -1 and skips
            ' the loop.
            Ul = BinData.GetUpperBound(0)
            Cl = 0
            CurTlv = Nothing
            ' Totals are written only after this loop, so a malformed TLV leaves them
            ' unchanged; only the ID and the two flags may already be set. A tag that is
            ' absent keeps the earlier value of its field.
            While Pos < Ul
                'Länge zu dem nächsten Tag holen und danach das TLV extrahieren
                Cl = BinData(Pos + 1)
                ReDim CurTlv(Cl + 1)
                Array.Copy(BinData, Pos, CurTlv, 0, Cl + 2)

                'Tag bestimmen und unterscheiden und Werte eintragen
                Select Case BinData(Pos)
                    Case &HD8
                        'Gesamtumsatz
                        TimTrnsUmsCent = New IxlaLinBcdSigned
                        TimTrnsUmsCent.FromTLV(CurTlv)
                    Case &HD9
                        'negativer Gesamtumsatz
                        TimTrnsNeUCent = New IxlaLinBcdSigned
                        TimTrnsNeUCent.FromTLV(CurTlv)
                    Case &HDA
                        'MWSt
                        TimTrnsVatCent = New IxlaLinBcdSigned
                        TimTrnsVatCent.FromTLV(CurTlv)
                    Case &HDB
                        'MWSt-Satz
                        TimTrnsVatRat = New IxlaLinBcdUnsigned
                        TimTrnsVatRat.FromTLV(CurTlv)
                    Case &HDC
                        'Zähler
                        TimTrnsNumber = New IxlaLinBcdUnsigned
                        TimTrnsNumber.FromTLV(CurTlv)
                    Case &HDD
                        _Overflow = True
                    Case &HDE
                        _VatChnge = True
                End Select

                'an den Anfang das nächsten TLVs positionieren
                Pos += (Cl + 2)
            End While
            ' alle Summanden übertragen, aber immer unter der Annahme, dass
            ' ein Summand fehlen kann
            If Not TimTrnsUmsCent Is Nothing Then _Umsatz = TimTrnsUmsCent.DecValue
            If Not TimTrnsNeUCent Is Nothing Then _NegUms = TimTrnsNeUCent.DecValue
            If Not TimTrnsVatCent Is Nothing Then _VAT = TimTrnsVatCent.DecValue
            ' The raw rate is divided by 100, so 1900 becomes 19.
            If Not TimTrnsVatRat Is Nothing Then _VATrate = TimTrnsVatRat.DecValue / 100
            ' Decimal.ToUInt32 drops fractions and throws for negative values or values above
            ' 4294967295. The fields assigned just before stay set while the result turns
            ' False.
            If Not TimTrnsNumber Is Nothing Then _Counter = Decimal.ToUInt32(TimTrnsNumber.DecValue)

        Catch ex As Exception
            'Ups, wohl nicht alles okay
            IsOk = False
        End Try

        'fertig, zurück an den Aufrufer
        Return IsOk

    End Function
#End Region

End Class
