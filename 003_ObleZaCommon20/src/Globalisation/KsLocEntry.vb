Imports System.IO

Namespace Globalisation

    ''' <summary>
    ''' kapsel eines eintrags in der lokalisierungs-datei
    ''' </summary>
    Public Class KsLocEntry

        Private _Type As String = "T"
        Private _Sect As String = "S"
        Private _Key As String = String.Empty
        Private _Data As String = String.Empty

        ''' <summary>
        ''' section-tokken (1 char) <para></para>
        ''' S: Eintrag für Controls (stringProperties)<para></para>
        ''' A: Console und Application Text, allgemein<para></para>
        ''' F: formatierungen (nicht intrinsisch)
        ''' </summary>
        ''' 
        Public Property Section() As String
            Get
                Return _Sect
            End Get
            Set(value As String)
                ' Concatenation turns Nothing into an empty string so Trim cannot fail.
                _Sect = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' textwert eingangs/ausgang
        ''' </summary>
        Public Property Text() As String
            Get
                Select Case _Type
                    Case "T" : Return _Data
                    Case "M" : Return New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(_Data))
                    ' Binary entries (type "B") have no text form and yield an empty string.
                    Case Else : Return String.Empty
                End Select
            End Get
            Set(value As String)
                value = String.Empty & value
                ' A line break would split the entry across lines of the file, so such text is
                ' kept Base64 encoded as type "M".
                If value.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) > -1 Then
                    _Type = "M"
                    _Data = Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(value))
                Else
                    _Type = "T"
                    _Data = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' binärwert eingangs/ausgang
        ''' </summary>
        Public Property Data() As Byte()
            Get
                If String.IsNullOrEmpty(_Data) Then Return New Byte() {}
                Select Case _Type
                    Case "T" : Return New System.Text.UTF8Encoding().GetBytes(_Data)
                    Case "M", "B" : Return Convert.FromBase64String(_Data)
                    Case Else : Return New Byte() {}
                End Select
            End Get
            Set(value As Byte())
                _Type = "B"
                Try
                    ' A Nothing array makes ToBase64String throw; the entry then stays type "B"
                    ' with empty data.
                    _Data = Convert.ToBase64String(value)
                Catch ex As Exception
                    _Data = String.Empty
                End Try
            End Set
        End Property

        ''' <remarks>
        ''' eine property, die anzeigt, welcher wert in <see cref="Data" /> oder <see cref="Text" /> zurückkommt
        ''' </remarks>
        Public ReadOnly Property CurrentType() As String
            Get
                Return _Type
            End Get
        End Property

        ''' <summary>
        ''' schlüsselname
        ''' </summary>
        Public Property Key() As String
            Get
                Return _Key
            End Get
            Set(value As String)
                _Key = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' ermittelt den Keyname ohne pfad
        ''' </summary>
        ''' <remarks>
        ''' Ist unabhängig vom Trenner und kann daher von COMMON auch für 
        ''' Controls verwendet werden
        ''' </remarks>
        Public Function GetNameOfKey() As String
            Dim xOut As String
            Try
                ' Without a backslash LastIndexOf gives -1, so the whole key is returned;
                ' "Main\btnOk" gives "btnOk".
                xOut = _Key.Substring(_Key.LastIndexOf("\") + 1)
            Catch ex As Exception
                xOut = String.Empty
            End Try
            Return xOut
        End Function

#Region " schnittstelle 'locstring'  (abstract text file) "


        ''' <summary>
        ''' erzeugt eine zeile für eine 'locstring-datei'
        ''' </summary>
        Public Function ToLine() As String
            Dim xOut As String
            Try
                ' Type and section fill the first two columns and underscores pad them to ten, so
                ' the key starts at offset 10, e.g. "TS________Main\btnOk=OK". This only matches
                ' FromLine while type and section are one character each, because PadRight never
                ' truncates.
                xOut = (_Type & _Sect).PadRight(10, "_"c) & _Key & "=" & _Data
            Catch ex As Exception
                xOut = String.Empty
            End Try
            Return xOut
        End Function

        ''' <summary>
        ''' konvertiert entsprechend den inhalt der string-variable, z.B. beim einlesen aus 'locstring'
        ''' </summary>
        ''' <returns>false, wenn leerzeile, kommentarzeile oder entschlüsselung nicht erfolgreich -
        ''' und muss übersprungen werden</returns>
        ''' <remarks>
        ''' monofunktional -- werden keine passenden daten gefunden, wird immer 'false' zurückgegeben 
        ''' und bei true muss das datenfeld entsprechend behandelt werden
        ''' </remarks>
        Public Function FromLine(ByVal Line As String) As Boolean
            Try
                FromLine = True
                If String.IsNullOrEmpty(Line) Then FromLine = False : Exit Function
                If Line.StartsWith("'") Or Line.ToUpper.StartsWith("REM ") Then FromLine = False : Exit Function
                Dim xIx As Integer = Line.IndexOf("=")
                ' The "=" must sit at offset 11 or later, which leaves at least one key character
                ' and ensures the type and section columns exist. Only the first "=" splits the
                ' line, so a key must not contain one while the data may.
                If xIx < 11 Then FromLine = False : Exit Function
                Dim xTp, xSc As String
                xTp = Line.Substring(0, 1).ToUpper : xSc = Line.Substring(1, 1).ToUpper
                If "TMB".IndexOf(xTp) < 0 Then FromLine = False : Exit Function
                If "SAF".IndexOf(xSc) < 0 Then FromLine = False : Exit Function
                ' Type and section are taken before the key is checked, so a False result can
                ' still leave them changed.
                _Type = xTp : _Sect = xSc
                Try
                    _Key = Line.Substring(10, xIx - 10)
                Catch ex As Exception
                    _Key = String.Empty
                End Try
                If String.IsNullOrEmpty(_Key) Then FromLine = False : Exit Function
                Try
                    _Data = Line.Substring(xIx + 1)
                Catch ex As Exception
                    _Data = String.Empty
                End Try
            Catch ex As Exception
                FromLine = False
            End Try
        End Function

        ''' <summary>
        ''' speichert festwert in zeile von <see cref="StreamWriter" />
        ''' </summary>
        ''' <returns>false, wenn inhalt fehlerhaft war</returns>
        Public Function WriteLine(ByRef SW As StreamWriter) As Boolean
            Try
                WriteLine = True
                Dim xLine As String = ToLine()
                If String.IsNullOrEmpty(xLine) Then WriteLine = False : Exit Function
                SW.WriteLine(xLine)
            Catch ex As Exception
                WriteLine = False
            End Try
        End Function

        ''' <summary>
        ''' lädt die managed-daten eineszeile von <see cref="StreamReader" />
        ''' </summary>
        Public Function ReadLine(ByRef SR As StreamReader) As Boolean
            Try
                Dim xLine As String = SR.ReadLine()
                ' At end of stream ReadLine yields Nothing and this returns False, the same as for
                ' a skipped comment line.
                ReadLine = FromLine(xLine)
            Catch ex As Exception
                ReadLine = False
            End Try
        End Function

#End Region

    End Class

End Namespace
