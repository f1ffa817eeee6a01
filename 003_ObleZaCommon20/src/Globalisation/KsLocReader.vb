Imports System.IO
Imports System.Globalization

Namespace Globalisation

    ''' <summary>
    ''' bausteinfunktionen der 'locstring'-lokalisierung
    ''' </summary>
    Public Class KsLocReader

#Region " felder "

        ''' <summary>
        ''' konstante 'header' token
        ''' </summary>
        Private Const cTknHeader As String = "<HEADER>:"

        ''' <summary>
        ''' eine liste der feldnamen im schlüsselnamen
        ''' </summary>
        Private _StdFmtKeys() As String = {"", "DteSht", "DteLng", "DayMon", "TmeSht", "TmeLng", "TmeMS",
                                           "Crncy", "km", "kmLng", "kg", "Prc"}

        Private _File As System.IO.FileInfo
        Private _LangID As Integer = 0
        Private _LangStr As String = String.Empty
        Private _DictCtrl As New Generic.Dictionary(Of String, KsLocEntry)
        Private _DictComn As New Generic.Dictionary(Of String, KsLocEntry)
        Private _DictFrmt As New Generic.Dictionary(Of String, KsLocEntry)
        ''' <summary>
        ''' Stays invariant until a header with a known language id is read.
        ''' </summary>
        Private _CI As CultureInfo = CultureInfo.InvariantCulture

#End Region

#Region " konstruktor/destruktor "

        Public Sub New()

        End Sub

        Public Sub New(ByVal xFile As FileInfo)
            _File = xFile
        End Sub

#End Region

#Region " Eigenschaften  "

        ''' <summary>
        ''' beinhaltet ein objekt vom typ <see cref="FileInfo" />,
        ''' das für den parameter der methode <see cref="ReadFile" />
        ''' benötigt wird
        ''' </summary>
        Public Property File() As System.IO.FileInfo
            Get
                Return _File
            End Get
            Set(value As System.IO.FileInfo)
                _File = value
            End Set
        End Property

        ''' <summary>
        ''' die 'id' der sprache, die aus der 'categorie'-zeile gelesen wird
        ''' </summary>
        Public ReadOnly Property LanguageID() As Integer
            Get
                Return _LangID
            End Get
        End Property

        ''' <summary>
        ''' die 'token'-kurzbezeichnung der sprache, die aus der 'categorie'-zeile gelesen wird
        ''' </summary>
        Public ReadOnly Property LanguageTokken() As String
            Get
                Return _LangStr
            End Get
        End Property

        Public ReadOnly Property CultureInfo() As CultureInfo
            Get
                Return _CI
            End Get
        End Property

#End Region

#Region " daten "

#Region " einträge für controls (textproperties - aller art) "

        ''' <summary>
        ''' ermittelt den controls-string für einen mitgegebenen schlüssel, abweichend von
        ''' <see cref="SetControlProperty" /> soll hier aber kein leerstring als ergebnis der
        ''' operation verwendet werden, daher wird egal ob ohne daten oder nicht vorhanden beides
        ''' einen leerstring ergeben
        ''' </summary>
        Public Function GetControlStr(ByVal Key As String) As String
            Try
                ' Lookups lower-case the key the same way the loader stores it, so they ignore
                ' case. A Nothing key throws and gives an empty string.
                If _DictCtrl.ContainsKey(Key.ToLower) Then Return _DictCtrl.Item(Key.ToLower).Text
                Return String.Empty
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Returns True and leaves PropText unchanged when the key exists with empty text, and
        ''' False when the key is missing or the lookup fails. PropText is only ever overwritten
        ''' with non-empty text.
        ''' </summary>
        Public Function SetControlProperty(ByVal Key As String, ByRef PropText As String) As Boolean
            Try
                SetControlProperty = True
                If _DictCtrl.ContainsKey(Key.ToLower) Then
                    Dim xTxt As String = _DictCtrl.Item(Key.ToLower).Text
                    If String.IsNullOrEmpty(xTxt) Then Exit Try
                    PropText = xTxt
                Else
                    SetControlProperty = False : Exit Function
                End If
            Catch ex As Exception
                SetControlProperty = False
            End Try
        End Function

        ''' <summary>
        ''' property des 'Enumerator' für den automatischen zugriff auf 
        ''' die einzelnen daten der controls-liste
        ''' </summary>
        Public ReadOnly Property ControlByEnumerator() As Generic.Dictionary(Of String, KsLocEntry).Enumerator
            Get
                ' The enumerator walks the live list, whose keys are lower case. After ReadFile
                ' clears and refills it, an enumerator obtained earlier throws on MoveNext.
                Return _DictCtrl.GetEnumerator
            End Get
        End Property

#End Region

#Region " einträge, die nicht in einem control verfügbar sind (für consolen ausgaben, etc) "

        ''' <summary>
        ''' ein Text der aus der 'Common'-Liste zurückgegeben wird
        ''' </summary>
        ''' <remarks>eine leer-ausgabe, wenn nicht vorhanden ist möglich</remarks>
        Public Function GetCommonStr(ByVal Key As String) As String
            Try
                If _DictComn.ContainsKey(Key.ToLower) Then Return _DictComn.Item(Key.ToLower).Text
                Return String.Empty
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' property des 'Enumerator' für den automatischen (schnellen) zugriff auf 
        ''' die einzelnen daten der 'entries'-liste
        ''' </summary>
        Public ReadOnly Property CommonByEnumerator() As Generic.Dictionary(Of String, KsLocEntry).Enumerator
            Get
                Return _DictComn.GetEnumerator
            End Get
        End Property

#End Region

#Region " formatierungen "

        ''' <summary>
        ''' ermittelt ein format für einen namen-schlüssel
        ''' </summary>
        ''' <remarks>
        ''' um systemformatierungen zu verwenden, ohne im 'format' also in'common' 
        ''' konkret darauf zuzugreifen wird als rückgabe eine leerzeichenkette geliefert,
        ''' wen ein suchvorgang ergebnislos bleibt, ist diese also als aufruf-resultat 
        ''' zu sehen 
        ''' </remarks>
        Public Function GetFormatStr(ByVal Key As String) As String
            Try
                If _DictFrmt.ContainsKey(Key.ToLower) Then Return _DictFrmt.Item(Key.ToLower).Text
                Return String.Empty
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' ermittelt ein format aus dem 'nummerierten' format-katalog
        ''' </summary>
        ''' <param name="Format">ein wert aus der nummerierten liste der formatierungen <see cref="KsLocStdFormats" /></param>
        ''' <returns>resultat der formatierungs-methode oder im fehlerfall leerzeichenfolge
        ''' </returns>
        ''' <remarks>
        ''' wen eine ausgabe nicht möglich, oder ein fehler aufgetreten 
        ''' ist, wird eine spontan-formatierung verwendet, so dass in jedem
        ''' fall ein anwendbares format zurückgegeben wird, dass aber bezogen auf
        ''' die angeforderte ausgabe 'unzureichend' sein kann
        ''' </remarks>
        Public Function GetFormatStr(ByVal Format As KsLocStdFormats) As String
            Try
                Dim xKey As String = String.Empty
                Try
                    ' The array is indexed by the numeric enum value, so its order must follow
                    ' KsLocStdFormats. Slot 0 is empty, so that value and any out-of-range one
                    ' return an empty string before the built-in patterns are reached.
                    xKey = _StdFmtKeys(Format)
                Catch ex As Exception
                    xKey = String.Empty
                End Try
                If xKey = String.Empty Then Return String.Empty

                Dim xOut As String = String.Empty
                If _DictFrmt.ContainsKey(xKey.ToLower) Then xOut = _DictFrmt.Item(xKey.ToLower).Text
                ' The built-in patterns are used only when the file has no entry, or an empty one,
                ' for the key. In .NET custom formats "/" and ":" stand for the culture's
                ' separators and "," and "." for its group and decimal signs, so "#,##0.00" shows
                ' 1234.5 as "1,234.50" in the invariant culture.
                If String.IsNullOrEmpty(xOut) Then

                    Select Case Format
                        Case KsLocStdFormats.Currency : Return "#,##0.00"
                        Case KsLocStdFormats.DateLong : Return "dd/MM/yyyy"
                        Case KsLocStdFormats.DateShort : Return "dd/MM/yy"
                        Case KsLocStdFormats.DayMonth : Return "dd/MM/"
                        Case KsLocStdFormats.Kilogramms : Return "#,##0.000"
                        Case KsLocStdFormats.Kilometer : Return "#,##0.0"
                        Case KsLocStdFormats.KilometerLong : Return "#,##0.000"
                        Case KsLocStdFormats.Percent : Return "#,##0.00"
                        Case KsLocStdFormats.TimeLong : Return "HH:mm:ss"
                        Case KsLocStdFormats.TimeMS : Return "HH:mm:ss.fff"
                        Case KsLocStdFormats.TimeShort : Return "HH:mm"
                        ' Unknown, and any value without a case here, ends with the empty string.
                        Case KsLocStdFormats.Unknown : xOut = String.Empty
                    End Select

                End If

                Return xOut
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' property des 'Enumerator' für den automatischen (schnellen) zugriff auf 
        ''' die einzelnen daten der 'entries'-liste
        ''' </summary>
        Public ReadOnly Property FormatByEnumerator() As Generic.Dictionary(Of String, KsLocEntry).Enumerator
            Get
                Return _DictFrmt.GetEnumerator
            End Get
        End Property

#End Region

#End Region

#Region " lesen der daten aus der 'locstring-datei' "

        ''' <summary>
        ''' einlesen der zeilendaten
        ''' </summary>
        Public Function ReadFile() As Boolean
            Dim xSR As StreamReader = Nothing
            Try : ReadFile = True

                If _File Is Nothing Then ReadFile = False : Exit Function
                If Not _File.Exists Then ReadFile = False : Exit Function

                Dim xFlg As Boolean = False

                xSR = _File.OpenText
                Dim xLine As String = Nothing
                ' Every line up to and including the header is consumed without being parsed as an
                ' entry. Without a header the whole file is read here.
                Do
                    xLine = xSR.ReadLine
                    xFlg = DecodeHeader(xLine)
                Loop Until xLine Is Nothing Or xFlg

                ' The lists are cleared even when no header was found. The call then still returns
                ' True with empty lists, while language id, token and culture keep their previous
                ' values.
                _DictComn.Clear()
                _DictCtrl.Clear()
                _DictFrmt.Clear()

                If xFlg Then

                    Dim xEntry As KsLocEntry = Nothing
                    ' The final pass reads Nothing, which FromLine rejects, so the loop ends
                    ' without adding an entry.
                    Do
                        xLine = xSR.ReadLine()
                        ' A fresh entry per line is needed because the lists store the instance
                        ' itself.
                        xEntry = New KsLocEntry
                        If xEntry.FromLine(xLine) Then
                            Select Case xEntry.Section
                                Case "S" : With _DictCtrl
                                        ' Keys are stored lower-cased, so a later entry differing
                                        ' only in case replaces an earlier one; the last one in
                                        ' the file wins.
                                        If .ContainsKey(xEntry.Key.ToLower) Then : .Item(xEntry.Key.ToLower) = xEntry
                                        Else : .Add(xEntry.Key.ToLower, xEntry)
                                        End If
                                    End With
                                Case "A" : With _DictComn
                                        If .ContainsKey(xEntry.Key.ToLower) Then : .Item(xEntry.Key.ToLower) = xEntry
                                        Else : .Add(xEntry.Key.ToLower, xEntry)
                                        End If
                                    End With
                                Case "F" : With _DictFrmt
                                        If .ContainsKey(xEntry.Key.ToLower) Then : .Item(xEntry.Key.ToLower) = xEntry
                                        Else : .Add(xEntry.Key.ToLower, xEntry)
                                        End If
                                    End With
                            End Select
                        End If
                    Loop While xLine IsNot Nothing

                End If

            Catch ex As Exception
                ReadFile = False
            Finally
                If xSR IsNot Nothing Then
                    Try : xSR.Close()
                    Catch ex As Exception
                    End Try
                    Try : xSR.Dispose()
                    Catch ex As Exception
                    End Try
                End If
            End Try
        End Function

        ''' <summary>
        ''' einlesen der zeilendaten
        ''' </summary>
        Public Function ReadFile(ByVal File As System.IO.FileInfo) As Boolean
            ' Stores the file first, so a later ReadFile() without argument reads it again.
            Me.File = File
            Return ReadFile()
        End Function

#End Region

#Region " header "

        ''' <summary>
        ''' eine zeile analysieren und das resultat eintragen wenn möglich
        ''' </summary>
        ''' <returns>true, wenn <paramref name="Data" /> ein header-kategorie-tokken ist</returns>
        ''' <remarks>
        ''' formatierung: <paramref name="Data" /> =HEADER<para />
        ''' \+cTknHeader: xxxx[Language-Tokken]<para />
        ''' xxxx = vierstellige zahl des land-codes <para />
        ''' [Language-Tokken] = dreistellige kennung der sprache
        ''' </remarks>
        Private Function DecodeHeader(ByVal Data As String) As Boolean
            Try : DecodeHeader = True

                Data = (String.Empty & Data).Trim
                ' The comparison is case-sensitive, but leading blanks are allowed because the
                ' line was trimmed.
                If Not Data.StartsWith(cTknHeader) Then DecodeHeader = False : Exit Function
                Data = Data.Substring(cTknHeader.Length).Trim
                ' A header with nothing after the token is accepted and leaves the language values
                ' unchanged.
                If Not String.IsNullOrEmpty(Data) Then
                    ' The first four characters after the token must be the numeric language id
                    ' and the rest is the token, e.g. "<HEADER>: 1033eng" gives 1033 and "eng".
                    ' Fewer or non-numeric digits throw, so the line does not count as header and
                    ' the search goes on.
                    _LangID = Integer.Parse(Data.Substring(0, 4))
                    _LangStr = Data.Substring(4)
                    Try
                        ' An id GetCultureInfo does not know falls back to the invariant culture.
                        _CI = CultureInfo.GetCultureInfo(_LangID)
                    Catch ex As Exception
                        _CI = CultureInfo.InvariantCulture
                    End Try
                End If

            Catch ex As Exception
                DecodeHeader = False
            End Try
        End Function

#End Region

    End Class

End Namespace
