Imports ObleZa.Net.Data.Http


Namespace Forwarding
    ''' <summary>
    ''' Settings of a forwarding link. ToDataString writes them as "Name:value" lines, encodes them
    ''' as UTF-8 and then as Base64. FromDataString reverses these steps.
    ''' </summary>
    Public Class KsHttpFwd20Link

        ' ###################################################################################
#Region " - Datafield-Namen im Formular-Data."
        ''' <summary>
        ''' Names are matched as case-insensitive line prefixes. No name may be a prefix of another,
        ''' and no value may contain a line break.
        ''' </summary>
        Private Const cNmeLnk As String = "Link:"
        Private Const cNmeAth As String = "Authent:"
        Private Const cNmeMth As String = "Method:"
        Private Const cNmeTrnEnc As String = "Trns-Enc:"
        Private Const cNmeTries As String = "Tryings:"
        Private Const cNmeNxtTr As String = "NextTry:"
        Private Const cNmeLstErr As String = "LastError:"
        ''' <summary>
        ''' ToDataString writes this name as literal text, so a change here must be made there as
        ''' well.
        ''' </summary>
        Private Const cNmeBinDta As String = "UseBinData:"
#End Region


        '###################################################################################
#Region " - Zugriffspfad für die Forward-Anwendung."

        ' Zugriffspfad für die Nutzung des Links (Server und Anwendung, provider-spezifisch).
        Private _Link As String
        ' Authentifizierung (provider-spezifisch).
        Private _Auth As String
        ' Zugriffsmethode (GET oder POST).
        Private _Method As KsHttpMethods
        ' Transferencoding (unterschiedliche Kodierung der Links auf Providerseite).
        Private _TrnEnc As String

        ' Letzte Fehlermeldung des Links.
        Private _LastErr As String
        ' Letzte Exception.
        Private _LastExpct As Exception
        ' Wahr, wenn der Post mit Item-BinData durchgeführt werden soll.
        Private _UseItemBinData As Boolean

        '''<summary> Letzte Exception des Links. </summary>
        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastExpct
            End Get
        End Property
        '''<summary> Wahr, wenn eine letzte Exception vorliegt. </summary>
        Public ReadOnly Property HasLastExcpt() As Boolean
            Get
                Return Not (_LastExpct Is Nothing)
            End Get
        End Property
        '''<summary> Zugriffspfad für die Nutzung des Links (Server und Anwendung, provider-spezifisch). </summary>
        Public Property Link() As String
            Get
                Return _Link
            End Get
            Set(ByVal Value As String)
                ' Values read by FromDataString pass through these setters and are trimmed as
                ' well.
                _Link = ("" & Value).Trim()
            End Set
        End Property
        '''<summary> Zugriffsauthentifizierung (provider-spezifisch, nicht geprüft). </summary>
        Public Property Auth() As String
            Get
                Return _Auth
            End Get
            Set(ByVal Value As String)
                _Auth = ("" & Value).Trim()
            End Set
        End Property
        '''<summary> Gibt die Art der Registrierung des Links (postend oder mit GET Query String) an. </summary>
        Public Property HttpMethod() As KsHttpMethods
            Get
                Return _Method
            End Get
            Set(ByVal Value As KsHttpMethods)
                _Method = Value
            End Set
        End Property
        '''<summary> Gibt die Art der Kodierung des Links an (provider-spezifisch). </summary>
        Public Property TransferEncoding() As String
            Get
                Return _TrnEnc
            End Get
            Set(ByVal Value As String)
                _TrnEnc = ("" & Value).Trim()
            End Set
        End Property
        '''<summary> Letzte Fehlermeldung des Links. </summary>
        Public Property LastError() As String
            Get
                Return _LastErr
            End Get
            Set(ByVal Value As String)
                ' Unlike the other text fields, the error text is not trimmed.
                _LastErr = "" & Value
            End Set
        End Property
        '''<summary> Wahr, wenn der Post mit Item-BinData durchgeführt werden soll. </summary>
        Public Property UseItemBinData() As Boolean
            Get
                Return _UseItemBinData
            End Get
            Set(ByVal Value As Boolean)
                _UseItemBinData = Value
            End Set
        End Property

        ' Funktionsabrufpunkt für spezielle Einordnung von Funktionspezifischem.
        Protected Overridable Function DecodeItemLine(ByVal Line As String) As Boolean
            ' Receives every line that matches no standard name. Returning False stops
            ' FromDataString and makes it fail.
            Return True
        End Function
        ' Funktionsabrufpunkt für spezielle Einordnung von Funktionspezifischem.
        Protected Overridable Function GetAdditonalData(ByRef Result As String) As Boolean
            ' The returned text is appended as extra lines. A line that starts with one of the
            ' names above is read back as that standard field.
            Result = String.Empty
            Return True
        End Function
#End Region


#Region " - Selbstserialisierung in der Instanz."

        Private _Tryings As Integer
        Private _NextTry As Date

        Private _Enc As New Text.UTF8Encoding()
        Private _CI As System.Globalization.CultureInfo

        '''<summary>  Anzahl der Versuche des Links. </summary>
        Public Property Tryings() As Integer
            Get
                Return _Tryings
            End Get
            Set(ByVal Value As Integer)
                ' Every negative count is stored as -1, so -5 becomes -1.
                If (Value < 0) Then
                    Value = -1
                End If

                _Tryings = Value
            End Set
        End Property

        '''<summary>  Zeitpunkt des nächsten Versuchs (UTC). </summary>
        Public Property NextTry() As Date
            Get
                Return _NextTry
            End Get
            Set(ByVal Value As Date)
                ' Kept in UTC, since the "R" text written by ToDataString labels the time as GMT
                ' without converting it.
                If (Value.Kind = DateTimeKind.Local) Then
                    Value = Value.ToUniversalTime

                ElseIf (Value.Kind = DateTimeKind.Unspecified) Then
                    ' Unspecified values are taken as UTC without shifting: 10:00 stays 10:00 and
                    ' gets Kind Utc.
                    Value = New DateTime(Value.Ticks, DateTimeKind.Utc)
                End If

                _NextTry = Value
            End Set
        End Property

        ' ###############################################################################################
        ' Funktion:   ToDataString().
        ' ### Aufruf:
        ' ###   - Der Aufrufer will die Daten des Links als Base64-String serialisieren.
        Public Function ToDataString(ByRef Result As String) As Boolean
            Try
                ToDataString = True
                ' Cleared so that LastException reports only a failure of this call.
                _LastExpct = Nothing

                ' Zusätzliche Daten der abgeleiteten Klasse ermitteln.
                Dim strAdi As String = String.Empty
                ' The hook's return value is not used here.
                GetAdditonalData(strAdi)

                ' Datenzeilen aufbauen.
                Dim bufStg As New Text.StringBuilder

                bufStg.AppendLine(cNmeLnk & _Link)
                bufStg.AppendLine(cNmeAth & _Auth)
                ' The method is stored as the enum's integer value and read back with
                ' Integer.Parse.
                bufStg.AppendLine(cNmeMth & CType(_Method, Integer).ToString)

                bufStg.AppendLine(cNmeTries & _Tryings.ToString)
                bufStg.AppendLine(cNmeTrnEnc & _TrnEnc)
                bufStg.AppendLine(cNmeLstErr & _LastErr)

                If (_UseItemBinData) Then
                    bufStg.AppendLine("UseBinData:" & "1")
                Else
                    bufStg.AppendLine("UseBinData:" & "0")
                End If

                ' "R" gives RFC 1123 text with whole seconds, so fractions of a second are lost on
                ' a round trip.
                bufStg.AppendLine(cNmeNxtTr & _NextTry.ToString("R", _CI))

                ' Skipped when empty, so no blank line is added.
                If (Not String.IsNullOrEmpty(strAdi)) Then
                    bufStg.AppendLine(strAdi)
                End If

                ' Ausgabestring aus dem Content kodieren.
                Result = Convert.ToBase64String(_Enc.GetBytes(bufStg.ToString))
            Catch ex As Exception
                _LastExpct = ex
                ToDataString = False
            End Try
        End Function

        ' ###############################################################################################
        ' Funktion:   FromDataString().
        ' ### Aufruf:
        ' ###   - Der Aufrufer will die Daten des Links aus einem Base64-String deserialisieren.
        Public Function FromDataString(ByVal Data As String) As Boolean
            Try
                FromDataString = True
                _LastExpct = Nothing

                ' Daten dekodieren.
                If (String.IsNullOrEmpty(Data) = True) Then
                    FromDataString = False
                    Exit Function
                End If
                ' Invalid Base64 throws, and the Catch block returns False.
                Data = _Enc.GetString(Convert.FromBase64String(Data))

                ' StringReader aufbauen und zeilenweise auswerten.
                Dim Line As String = Nothing
                Dim Reader As New IO.StringReader(Data)

                ' Runs until ReadLine returns Nothing, skipping blank lines. Names that do not
                ' appear keep their current values, and a repeated name keeps its last value.
                Do
                    Line = Reader.ReadLine()
                    If (Not String.IsNullOrEmpty(Line)) Then
                        Select Case True
                            Case Line.ToUpper.StartsWith(cNmeAth.ToUpper)
                                Auth = Line.Substring(cNmeAth.Length)

                            Case Line.ToUpper.StartsWith(cNmeLnk.ToUpper)
                                Link = Line.Substring(cNmeLnk.Length)

                            Case Line.ToUpper.StartsWith(cNmeMth.ToUpper)
                                ' Parse errors throw. Fields set by earlier lines keep their new
                                ' values.
                                HttpMethod = Integer.Parse(Line.Substring(cNmeMth.Length))

                            Case Line.ToUpper.StartsWith(cNmeTries.ToUpper)
                                Tryings = Integer.Parse(Line.Substring(cNmeTries.Length))

                            Case Line.ToUpper.StartsWith(cNmeTrnEnc.ToUpper)
                                TransferEncoding = Line.Substring(cNmeTrnEnc.Length)

                            Case Line.ToUpper.StartsWith(cNmeLstErr.ToUpper)
                                LastError = Line.Substring(cNmeLstErr.Length)

                            Case Line.ToUpper.StartsWith(cNmeNxtTr.ToUpper)
                                NextTry = Date.ParseExact(Line.Substring(cNmeNxtTr.Length), "R", _CI)

                            Case Line.ToUpper.StartsWith(cNmeBinDta.ToUpper)
                                ' Only the exact text "1" means true.
                                UseItemBinData = Line.Substring(cNmeBinDta.Length).Equals("1")

                            Case Else
                                ' Zusätzliche Zeile der abgeleiteten Klasse.
                                If (Not DecodeItemLine(Line)) Then
                                    ' Setting Line to Nothing ends the loop, so lines after the
                                    ' rejected one are not read.
                                    Line = Nothing
                                    FromDataString = False
                                End If
                        End Select
                    End If
                Loop While (Not (Line Is Nothing))
            Catch ex As Exception
                _LastExpct = ex
                FromDataString = False
            End Try
        End Function

#End Region

    End Class
End Namespace
