Imports ObleZa.Util.Basic
Imports ObleZa.Util.Konvert


Namespace My

''' <summary>
''' HideModuleName lets members be reached as My.GetDex3ErrMsg without naming the module.
''' </summary>
<HideModuleName()> _
Friend Module ModMyErw

#Region " Erweiterungsmethoden der Dienstebene sind ausgegliedert in die Datei >>KsErw.vb<<. "


#Region " GetDx3ErrMsg() "


    ' /// <remarks>
    ' /// Ein von 2 Threads maßgeblich angesprochenes Attribut - haupsächlich gelesen wird - 
    ' /// daher sollte es nur einmal verwendet werden, auch wenn die Programmierung so etwas 
    ' /// für 0x entarten möge!
    ' /// Eine Gessionvariable wäre auch eine Lösung, aber dort hindert die Threatübergreifende
    ' /// Verwendung in den Arbeitsthreads entgegen.
    ' /// Somit wird die Dictionary hier als Shared eingerichtet!
    ' /// </remarks>
    Private _Dex3Msg As Dictionary(Of Integer, String)


    Private Sub InitDx3Msg()
        ' Messageliste ist bereits Angelegt, daher direkt zurückspringen, es muß hier 
        '   nichts mehr erledigt werden.
        If _Dex3Msg IsNot Nothing Then
            Return
        End If
        ' A code added twice makes Add throw. The empty Catch then leaves the table filled only up
        ' to that entry, and the Nothing check above keeps it from being rebuilt.
        Dim tmpMsg As New Dictionary(Of Integer, String)
        Try
            ' Mitteilungsliste erstellen
            With tmpMsg
                .Add(403, "Verboten oder Zugriff nicht zulässig")

                .Add(500, "Allg. Verarbeitunsfehler")
                .Add(501, "./.")
                .Add(502, "./.")
                .Add(503, "Dienst nicht verfügbar")
                .Add(506, "Der Arbeiter unterstützt nicht die angeforderte Verarbeitung!")
                .Add(507, "Keine Prozeßverarbeitung verfügbar!")

                .Add(510, "Protokollvehler allgemein")
                .Add(511, "GUID (Verbindung) ist nicht identisch")
                .Add(512, "GUID (Prozeß) ist nicht identisch")
                .Add(513, "Der Übertragungszähler ist nicht fortlaufend")
                .Add(514, "Unerwarteter Pakettyp")
                .Add(515, "Unerwarteter Pakettyp - die Verbindung wird geschlossen!")
                .Add(520, "Anmeldung erforderlich (Protokollebene)")
                .Add(521, "Anmeldeinformationen stimmen nicht, Andmeldung nicht möglich!")
                .Add(522, "Anmeldedaten der Übertragung passen nicht zu den Anmeldedaten der aktuellen Verbindung")
                .Add(523, "Benutzeranmeldung wird nicht unterstützt")

                .Add(530, "Zeitablauf bei Basisbefehlen")

                .Add(550, "Falsche Protokollversion oder falsches Protokoll")
                .Add(551, "Paket überschritet die max. Größe (1 MB)")
                .Add(552, "Hashangabenpassen nicht zueinander" & vbNewLine & _
                    "Länge = 0 bei gesetztem Hashtyp oder" & vbNewLine & _
                    "Hashtyp gesetzt aber keine Längenangabe für den Hashwert")
                .Add(553, "Hashcodes zu lang (max. 8 kB)")
                .Add(554, "Es wurde eine Verschlüsselung gesetzt aber kein Hashwert")
                .Add(555, "Längenangaben in den Kopffeldern passen nicht zueinander")
                .Add(556, "Hashcode stimmt nicht mit den Daten überein!")
                .Add(557, "Die Daten konnten nicht ver- oder entschlüsselt werden!")
                .Add(558, "Der angegebene Pakettyp unterstützt keine Nutzdaten.")
                .Add(559, "Dieser Pakettyp darf nicht verschlüsselt werden.")
                .Add(560, "Der Pakettyp darf keine Verschlüsselung aufweisen," & vbNewLine & _
                    "der Paktetyp darf keinen Hashwert aufweisen!")

                .Add(561, "Nicht näher definierter Formatfehler")

                .Add(570, "Unerlaubtes Mischen von Prozeßübertragungen!" & vbNewLine & _
                    "Das gemischte Übertragen von verschiedenen Proßesdaten muß " & vbNewLine & _
                    "explizit freigegeben werden.")
                .Add(571, "Datenübertragung in einem Prozeß nachdem bereit ein Übertraungsende erkannt wurde!")
                .Add(572, "Unzulässiges Mischen von Request und Response derselben Datenrichtung!" & vbNewLine & _
                    "Innerhalb eines Prozesses dürfen in eine Datenrichtung entweder nur" & vbNewLine & _
                    "Anfragen oder nur Antworten übertragen werden.")

                .Add(600, "Fehler mit anschließendem Verbindugnsabbau!")
                .Add(601, "Keine Verarbeitungsinstanz vorhanden!")
                .Add(602, "Verarbeitungsinstanz hat einen falschen Objekttyp!")
            End With
        Catch ex As Exception

        Finally
            _Dex3Msg = tmpMsg
        End Try

    End Sub


    ''' <summary>
    ''' Für einen Fehlercode, welcher in die Bereiche 5xx und 6xx fällt, wird die Fehlermeldung 
    '''   zurückgegeben.
    ''' </summary>
    ''' <param name="ErrNbr">Fehlercode</param>
    ''' <returns>Fehlermeldung</returns>
    ''' <remarks>Aus den Erweiterungsmethoden der Dienstebene ausgegliedert.</remarks>
    Friend Function GetDex3ErrMsg(ByVal ErrNbr As Integer) As String
        ' Allg. "GET" wird abgeleitet.
        Return GetDex3ErrMsg(ErrNbr, 0)
    End Function
    ''' <summary>
    ''' Für einen Fehlercode, welcher in die Bereiche 5xx und 6xx fällt, wird die Fehlermeldung 
    '''   zurückgegeben.
    ''' </summary>
    ''' <returns>Fehlermeldung</returns>
    ''' <remarks>Aus den Erweiterungsmethoden der Dienstebene ausgegliedert.</remarks>
    Friend Function GetDex3ErrMsg(ByVal ErrNbr As Integer, ByVal Language As Integer) As String
        Dim tmpRet As String

        Try
            ' Rückgabewert vorinitialisieren.
            tmpRet = String.Empty

            ' Msgdic einrichten (lazyInit).
            Call InitDx3Msg()

            ' In der Mitteilungstabelle einen Eintrag auflösen und zurückgeben.
            If Not _Dex3Msg.ContainsKey(ErrNbr) Then
                ' Achtung - Implizite Codeänderung!!!
                ' Bei dieser Mitteilung wird kein Fehler -1 ausgelöst, weil diese Prozedur selbst
                '   nicht in einem Fehlerfall zweimal aufgerufen werden sollte. Wird nichts
                '   gefunden, löst dieser Fall selbst einen Fehler aus, der wiederum aufgelöst wird.
                '   Somit entsteht eine endlose Schleife!!!
                tmpRet = "Die Fehlernummer >>" & ErrNbr.ToString & "<< ist nicht definiert!"
            Else
                tmpRet = _Dex3Msg.Item(ErrNbr)
            End If

            ' An entry registered with an empty text is returned as "./.", the same placeholder
            ' used for 501 and 502, so callers never get an empty message.
            If String.IsNullOrEmpty(tmpRet) Then
                tmpRet = "./."
            End If

            Return tmpRet

        Catch ex As Exception
            ' Any failure ends in this fixed text, so the function never throws to its caller.
            Return "$$FEHLER$$ - Programmverarbeitung!!!"
        End Try
    End Function


#End Region

#End Region

End Module

End Namespace


Namespace Data.Dex3

#Region " KsDex3Objekt "


#Region " KsDx3FormatException "


    ''' <summary>
    ''' Die Exception wird ausgelöst, wenn eine Pakotvereinbarung verletzt wurde bzw. eine 
    '''   Protokollvereinabrung nicht eingehalten wurde.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class KsDx3FormatException
        Inherits ApplicationException

        ''' <summary>
        ''' Stays 0 for the parameterless and serialization constructors.
        ''' </summary>
        Private _Number As Integer = 0

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, _
                ByVal Context As System.Runtime.Serialization.StreamingContext)
            ' ErrorNumber is not read from Info here, so an instance built through this
            ' constructor reports 0.
            MyBase.New(Info, Context)
        End Sub

        Public Sub New(ByVal Number As Integer, ByVal Message As String)
            MyBase.New(Message)
            _Number = Number
        End Sub

        Public Sub New(ByVal Number As Integer, ByVal Message As String, ByVal Inner As Exception)
            MyBase.New(Message, Inner)
            _Number = Number
        End Sub

        Public ReadOnly Property ErrorNumber() As Integer
            Get
                Return _Number
            End Get
        End Property

    End Class


#End Region

#Region " KsDx3ProtocollException "


    ''' <summary>
    ''' Die Exception wird ausgelöst, wenn eine Pakotvereinbarung verletzt wurde bzw. eine 
    '''   Protokollvereinabrung nicht eingehalten wurde.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class KsDx3ProtocollException
        Inherits ApplicationException

        ''' <summary>
        ''' Stays 0 for the parameterless and serialization constructors.
        ''' </summary>
        Private _Number As Integer = 0

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, _
                ByVal Context As System.Runtime.Serialization.StreamingContext)
            ' ErrorNumber is not read from Info here, so an instance built through this
            ' constructor reports 0.
            MyBase.New(Info, Context)
        End Sub

        Public Sub New(ByVal Number As Integer, ByVal Message As String)
            MyBase.New(Message)
            _Number = Number
        End Sub

        Public Sub New(ByVal Number As Integer, ByVal Message As String, ByVal Inner As Exception)
            MyBase.New(Message, Inner)
            _Number = Number
        End Sub

        Public ReadOnly Property ErrorNumber() As Integer
            Get
                Return _Number
            End Get
        End Property

    End Class


#End Region

#Region " KsDx3ProgressEventArgs "

    
    ''' <summary>
    ''' Progress data for a range Min..Max with a current value, optional text and index. Every
    ''' constructor and CloneFromInstance end in CheckData, so Min &lt;= Value &lt;= Max holds after
    ''' each of them.
    ''' </summary>
    Public Class KsDx3ProgressEventArgs
        Inherits EventArgs


#Region " Felder "

        Private _MinVal As Long = 0L
        Private _MaxVal As Long = 0L
        Private _CrntVal As Long = 0L

        Private _Text As String = String.Empty
        Private _Index As Integer = 0

        Private _Abort As Boolean = False

        ''' <summary>
        ''' Set to UTC at construction and refreshed only when CloneFromInstance sees a changed
        ''' field.
        ''' </summary>
        Private _LastDataDate As DateTime = DateTime.UtcNow

#End Region

#Region " New() "

        ''' <summary>
        ''' Integer arguments widen to Long; the bounds are then normalized exactly as in the Long
        ''' overload.
        ''' </summary>
        Public Sub New(ByVal Crnt As Integer, ByVal Max As Integer)
            MyBase.New()

            ' Grundwerte einstellen
            _MinVal = 0L
            _MaxVal = Max
            _CrntVal = Crnt

            ' Testen, ob alles korrekt eingestellt wurd und ggf. die Inhalte berichtigen. 
            Call CheckData()
        End Sub

        Public Sub New(ByVal Crnt As Long, ByVal Max As Long)
            MyBase.New()

            ' Grundwerte einstellen
            _MinVal = 0L
            _MaxVal = Max
            _CrntVal = Crnt

            ' Testen, ob alles korrekt eingestellt wurd und ggf. die Inhalte berichtigen. 
            Call CheckData()
        End Sub

        Public Sub New(ByVal Crnt As Long, ByVal Max As Long, ByVal xText As String)
            MyBase.New()

            ' Grundwerte einstellen
            _MaxVal = Max
            _CrntVal = Crnt

            ' Concatenating with String.Empty turns a Nothing argument into an empty string before
            ' Trim.
            _Text = (String.Empty & xText).Trim

            ' Testen, ob alles korrekt eingestellt wurd und ggf. die Inhalte berichtigen. 
            Call CheckData()
        End Sub

        Public Sub New(ByVal Crnt As Long, ByVal Max As Long, ByVal xText As String, _
                ByVal xIndex As Integer)

            MyBase.New()

            ' Grundwerte einstellen
            _MaxVal = Max
            _CrntVal = Crnt

            _Text = (String.Empty & xText).Trim
            ' Negative indexes are stored as 0.
            If xIndex < 0 Then
                _Index = 0
            Else
                _Index = xIndex
            End If

            ' Testen, ob alles korrekt eingestellt wurd und ggf. die Inhalte berichtigen. 
            Call CheckData()
        End Sub

        Public Sub New(ByVal Min As Long, _
                ByVal Crnt As Long, _
                ByVal Max As Long, _
                ByVal xText As String, ByVal xIndex As Integer)

            MyBase.New()

            ' Grundwerte einstellen
            _MinVal = Min
            _MaxVal = Max
            _CrntVal = Crnt

            _Text = (String.Empty & xText).Trim
            If xIndex < 0 Then
                _Index = 0
            Else
                _Index = xIndex
            End If

            ' Testen, ob alles korrekt eingestellt wurd und ggf. die Inhalte berichtigen. 
            Call CheckData()
        End Sub

#End Region


#Region " Eigenschaften "


        ''' <summary>
        ''' The only member a receiver can set; all other values change only through the
        ''' constructors and CloneFromInstance.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Return _Abort
            End Get
            Set(ByVal value As Boolean)
                _Abort = value
            End Set
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return _Text
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return _Index
            End Get
        End Property

        Public ReadOnly Property ValueMin() As Long
            Get
                Return _MinVal
            End Get
        End Property

        Public ReadOnly Property ValueMax() As Long
            Get
                Return _MaxVal
            End Get
        End Property

        Public ReadOnly Property Value() As Long
            Get
                Return _CrntVal
            End Get
        End Property

        Public ReadOnly Property ValueMinI32() As Integer
            Get
                ' Saturates instead of overflowing in CInt. Example: a Long of 5,000,000,000 reads
                ' as 2147483647.
                Select Case True
                    Case _MinVal < Integer.MinValue
                        Return Integer.MinValue
                    Case _MinVal > Integer.MaxValue
                        Return Integer.MaxValue
                    Case Else
                        Return CInt(_MinVal)
                End Select
            End Get
        End Property

        Public ReadOnly Property ValueMaxI32() As Integer
            Get
                Select Case True
                    Case _MaxVal < Integer.MinValue
                        Return Integer.MinValue
                    Case _MaxVal > Integer.MaxValue
                        Return Integer.MaxValue
                    Case Else
                        Return CInt(_MaxVal)
                End Select
            End Get
        End Property

        Public ReadOnly Property ValueI32() As Integer
            Get
                Select Case True
                    Case _CrntVal < Integer.MinValue
                        Return Integer.MinValue
                    Case _CrntVal > Integer.MaxValue
                        Return Integer.MaxValue
                    Case Else
                        Return CInt(_CrntVal)
                End Select
            End Get
        End Property

        Public ReadOnly Property DataDate() As DateTime
            Get
                Return _LastDataDate
            End Get
        End Property

#End Region

#Region " Methoden "


        ''' <summary>
        ''' Returns True whenever no exception occurs, including when nothing differed. A Source of
        ''' Nothing raises on first member access and yields False.
        ''' </summary>
        Public Function CloneFromInstance(ByVal Source As KsDx3ProgressEventArgs) As Boolean
            Dim tmpRet As Boolean

            Try
                ' Angabe merken, daß ein Fehler aufgetreten ist, keine Instanz benutzt werden kann!
                tmpRet = True

                With Source
                    ' Neue Werte übernehmen 
                    If (.Index <> _Index) Or (.Text <> _Text) Or (.Value <> _CrntVal) _
                            Or (.ValueMax <> _MaxVal) Or (.ValueMin <> _MinVal) _
                            Then

                        ' Letzen Änderungszeitpunkt aktualisieren
                        _LastDataDate = DateTime.UtcNow

                        ' Neue Inhalte übernehmen
                        _Index = .Index
                        _Text = .Text
                        _CrntVal = .Value
                        _MinVal = .ValueMin
                        _MaxVal = .ValueMax

                        ' Undefinierte Werte berichtigen
                        Call CheckData()
                    End If

                End With
            Catch ex As Exception
                tmpRet = False
            End Try

            Return tmpRet
        End Function

        Public Function CloneFromInstance(ByVal xIndex As Integer, _
                ByVal xText As String, _
                ByVal xValue As Long, _
                ByVal xValueMin As Long, _
                ByVal xValueMax As Long) _
                As Boolean

            Dim tmpRet As Boolean

            Try
                ' Angabe merken, daß ein Fehler aufgetreten ist, keine Instanz benutzt werden kann!
                tmpRet = True

                ' DataDate moves only when one of these five fields differs; Abort is neither
                ' compared nor copied. The check uses the raw arguments, before CheckData.
                ' Example: with 0..100 and Value 100, a call with xValue 150 counts as a change
                ' and refreshes DataDate, then CheckData clamps it back to 100.
                If (xIndex <> _Index) Or (xText <> _Text) Or (xValue <> _CrntVal) _
                        Or (xValueMax <> _MaxVal) Or (xValueMin <> _MinVal) _
                        Then

                    ' Letzen Änderungszeitpunkt aktualisieren
                    _LastDataDate = DateTime.UtcNow

                    ' Neue Inhalte übernehmen
                    _Index = xIndex
                    ' Unlike the constructors, xText is taken untrimmed and xIndex is not clamped
                    ' to 0, because CheckData only touches the three numbers.
                    _Text = xText
                    _CrntVal = xValue
                    _MinVal = xValueMin
                    _MaxVal = xValueMax

                    ' Undefinierte Werte berichtigen
                    Call CheckData()
                End If

            Catch ex As Exception
                tmpRet = False
            End Try

            Return tmpRet
        End Function

        ''' <summary>
        ''' Normalizes the range in place. Min and Max are swapped if reversed, then the current
        ''' value is clamped into them. Example: Min 10, Crnt 150, Max 0 becomes Min 0, Max 10,
        ''' Value 10. Index and Text are not touched here.
        ''' </summary>
        Private Sub CheckData()
            Try
                Dim TMP As Long

                ' Abwegige Werte berichtigen :
                '   Minimum und Maximum sind nicht richtig. 
                '   Der Aktuelle Wert ist nicht im angegebenen Zahlenspektrum.
                If _MinVal > _MaxVal Then
                    TMP = _MinVal
                    _MinVal = _MaxVal
                    _MaxVal = TMP
                End If

                ' Clamping runs after the swap, so both bounds are already ordered. Min equal to
                ' Max pins Value to that number.
                If _CrntVal < _MinVal Then
                    _CrntVal = _MinVal
                End If
                If _CrntVal > _MaxVal Then
                    _CrntVal = _MaxVal
                End If

            Catch ex As Exception
            End Try
        End Sub

#End Region

    End Class


#End Region

#End Region

End Namespace
