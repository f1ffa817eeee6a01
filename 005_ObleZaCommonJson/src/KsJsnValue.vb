' KsJsnValue holds one scalar JSON value as its literal JSON text in _RawData, together with a
' type tag in _ValType. The typed setters format a .NET value under invariant culture into that
' text and set the tag. The typed getters check the tag and parse the text again on every read.
' Most failures are not thrown to the caller: the exception goes into _LastExcept, which HasError
' and LastError expose, and the call returns a default value or False. FromJson sorts trimmed text
' into boolean, null, quoted string or number, and its stream overload first cuts one value off
' the stream at the next comma outside a string, while ToJson writes the stored text back
' unchanged.
Imports System.Text
Imports System.Globalization

''' <summary>
''' <para>Repräsentiert ein Value einen JSON-Dokument. Diese Klasse verfügt dabei über</para>
''' <para>die Methoden um die in ihr enthaltenen Daten zu parsen.</para>
''' <para>Das heißt: Diese Klasse bietet Read-Write-Eigenschaften für alle denkbaren</para>
''' <para>Ein- und Ausgabetypen an und ist selbst in der Lage die Daten als JSON-Code</para>
''' <para>auszugeben und auch wiederum im JSON-Code zu lesen.</para>
''' </summary>
Public Class KsJsnValue

    Implements IKsJsnConvert

    ''' <summary>
    ''' Format tokens for ToDateTime and FromDateTime; both lower-case the token and the argument
    ''' before comparing, so "ksdt" selects the same pattern as "KsDT", and any other text is used
    ''' directly as a .NET date format.
    ''' </summary>
    Const cKsDateTimeTokken As String = "KsDT"
    Const cKsDateTimeTokkenF As String = "KsDTF"
    Const cKsDateTimeTokkenI As String = "ISO8601"

    Const cKsDtFormat As String = "yyyyMMddHHmmss"
    Const cKsDtFormatF As String = "yyyyMMddHHmmssfff"
    Const cKsDtFormatI As String = "yyyy\-MM\-dd\THH\:mm\:sszzzz"

    ''' <summary>
    ''' JSON literals that FromJson compares against and that are stored verbatim in _RawData.
    ''' </summary>
    Const cVALnull As String = "null"
    Const cVALtrue As String = "true"
    Const cVALfals As String = "false"
    ''' <summary>
    ''' Characters trimmed from both ends of incoming JSON text: space, carriage return, line feed
    ''' and tab.
    ''' </summary>
    Const cWHITESPACE As String = " " & Chr(13) & Chr(10) & vbTab

    Public Sub New()

    End Sub

#Region "Private Daten"

    ''' <summary>
    ''' Indentation step per nesting level; the Intent and Level setters multiply it with _Level
    ''' into _TotIntent.
    ''' </summary>
    Private _Intent As Integer = 4
    Private _Level As Integer = 0
    Private _TotIntent As Integer = 0
    ''' <summary>
    ''' Lets ToJson accept an empty _RawData as an intended value instead of reporting missing data;
    ''' the ValStr setter sets it when an empty or Nothing string is assigned.
    ''' </summary>
    Private _IsEmpty As Boolean = False

    ''' <summary>
    ''' Starts as Unknown, so ToJson fails until a setter or FromJson has assigned a type.
    ''' </summary>
    Private _ValType As KsJsnValueTypes = KsJsnValueTypes.Unknown

    ''' <summary>
    ''' The value exactly as it appears in JSON, including the surrounding quotes for strings and
    ''' dates; every typed getter parses from this text on each read.
    ''' </summary>
    Private _RawData As String = String.Empty

    ''' <summary>
    ''' Last caught or created exception; operations record failure here rather than throwing.
    ''' </summary>
    Private _LastExcept As Exception = Nothing

#End Region

#Region "Properties"

    Public ReadOnly Property RawData() As String
        Get
            Return _RawData
        End Get
    End Property

    Public ReadOnly Property ValueType() As KsJsnValueTypes
        Get
            Return _ValType
        End Get
    End Property

    Public Property ValBool() As Boolean
        Get
            _LastExcept = Nothing

            ' On a type mismatch the getter records the error and falls through to End Get, which
            ' yields the default False; otherwise only the exact lowercase literal "true" gives
            ' True.
            If _ValType <> KsJsnValueTypes.Boolean Then
                _LastExcept = New ApplicationException("JSON-type is not ""boolean""")
            Else
                Return _RawData.Equals(cVALtrue)
            End If
        End Get
        Set(ByVal value As Boolean)
            _ValType = KsJsnValueTypes.Boolean

            If value Then
                _RawData = cVALtrue
            Else
                _RawData = cVALfals
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter tests only the raw text, not _ValType. Assigning True turns the value into JSON
    ''' null; assigning False leaves type and data unchanged and only clears _IsEmpty.
    ''' </summary>
    Public Property IsNull() As Boolean
        Get
            _LastExcept = Nothing

            Return _RawData.Equals(cVALnull)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _ValType = KsJsnValueTypes.Null
                _RawData = cVALnull
            End If

            _IsEmpty = False
        End Set
    End Property

    Public Property ValStr() As String
        Get
            _LastExcept = Nothing

            If _ValType <> KsJsnValueTypes.String Then
                _LastExcept = New ApplicationException("JSON-type is not ""string""")
            Else
                Dim Result As String = String.Empty

                ' ParseCstring converts the stored JSON text, quotes included, into Result; on a
                ' type mismatch the getter skips this and returns String.Empty with the error
                ' recorded.
                KsJsnStrHlp.ParseCstring(_RawData, Result)

                Return Result
            End If

            Return String.Empty
        End Get
        Set(ByVal value As String)
            _ValType = KsJsnValueTypes.String

            ' ParseVBstring writes the JSON form of value into _RawData; _IsEmpty is then taken
            ' from the input, so an empty string still serialises through ToJson.
            KsJsnStrHlp.ParseVBstring(value, _RawData)

            _IsEmpty = String.IsNullOrEmpty(value)
        End Set
    End Property

    ''' <summary>
    ''' Every numeric property below follows one scheme: the setter writes value with format "G"
    ''' under invariant culture, so 1.5 becomes "1.5" whatever the thread culture, and the getter
    ''' parses _RawData with the target type's Parse. A type mismatch or a parse failure, such as
    ''' "300" read as Byte, is stored in _LastExcept and the getter returns 0.
    ''' </summary>
    Public Property ValByte() As Byte
        Get
            _LastExcept = Nothing

            Dim Result As Byte

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    ' Integer Parse methods use integer style, so text that FromJson accepted as a
                    ' number, such as "1e3" or "2.5", still fails here and ends in LastError.
                    Result = Byte.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Byte)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValInt16() As Int16
        Get
            _LastExcept = Nothing

            Dim Result As Int16

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = Int16.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Int16)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValInt32() As Int32
        Get
            _LastExcept = Nothing

            Dim Result As Int32

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = Int32.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Int32)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValInt64() As Int64
        Get
            _LastExcept = Nothing

            Dim Result As Int64

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = Int64.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Int64)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())
        End Set
    End Property

    Public Property ValSByte() As SByte
        Get
            _LastExcept = Nothing

            Dim Result As SByte

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = SByte.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As SByte)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValUInt16() As UInt16
        Get
            _LastExcept = Nothing

            Dim Result As UInt16

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = UInt16.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As UInt16)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValUInt32() As UInt32
        Get
            _LastExcept = Nothing

            Dim Result As UInt32

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = UInt32.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As UInt32)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValUInt64() As UInt64
        Get
            _LastExcept = Nothing

            Dim Result As UInt64

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = UInt64.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As UInt64)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValSingle() As Single
        Get
            _LastExcept = Nothing

            Dim Result As Single

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    Result = Single.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Single)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValDouble() As Double
        Get
            _LastExcept = Nothing

            Dim Result As Double

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    ' Double.Parse with default styles accepts exponents, so stored text "1e3"
                    ' reads as 1000 here.
                    Result = Double.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Double)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    Public Property ValDecimal() As Decimal
        Get
            _LastExcept = Nothing

            Dim Result As Decimal

            If _ValType <> KsJsnValueTypes.Number Then
                _LastExcept = New ApplicationException("JSON-type is not ""number""")
            Else
                Try
                    ' Decimal.Parse with default styles allows a decimal point but no exponent, so
                    ' "2.5" parses while "1e3" fails and is recorded.
                    Result = Decimal.Parse(_RawData, CultureInfo.InvariantCulture())
                Catch ex As Exception
                    _LastExcept = ex
                End Try
            End If

            Return Result
        End Get
        Set(ByVal value As Decimal)
            _LastExcept = Nothing

            _ValType = KsJsnValueTypes.Number

            _RawData = value.ToString("G", CultureInfo.InvariantCulture())

            _IsEmpty = False
        End Set
    End Property

    ''' <summary>
    ''' Uses the round-trip format "O", which matches none of the tokens and is therefore passed
    ''' straight to .NET. The getter ignores ToDateTime's Boolean result; on failure Result keeps
    ''' the default Date and the cause is in LastError.
    ''' </summary>
    Public Property ValDateTime() As Date
        Get
            _LastExcept = Nothing

            Dim Result As Date

            ToDateTime("O", Result)

            Return Result
        End Get
        Set(ByVal value As Date)
            _LastExcept = Nothing

            FromDateTime(value, "O")

            _IsEmpty = False
        End Set
    End Property

    ''' <summary>
    ''' True only for the latest operation's failure, because the getters and conversion methods
    ''' clear _LastExcept when they start.
    ''' </summary>
    Public ReadOnly Property HasError() As Boolean
        Get
            Return Not _LastExcept Is Nothing
        End Get
    End Property

    Public ReadOnly Property LastError() As Exception
        Get
            Return _LastExcept
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns False without recording an error when the value is not a String. ParseExact needs an
    ''' exact match: with the KsDT token a 14-digit text parses, but a 17-digit text with
    ''' milliseconds fails and is recorded.
    ''' </summary>
    Public Function ToDateTime(ByVal Format As String _
                               , ByRef Result As Date) As Boolean

        Try
            _LastExcept = Nothing

            ToDateTime = False

            If _ValType <> KsJsnValueTypes.String Then
                Return False
            End If

            ' Strips the double quotes from both ends, so the quoted text that FromDateTime stores
            ' parses directly.
            Dim tmpOut As String = _RawData.Trim("""".ToCharArray)

            ' An empty or Nothing format falls back to round-trip "O", the same pattern
            ' FromDateTime uses for an empty format.
            If String.IsNullOrEmpty(Format) Then
                Result = Date.ParseExact(tmpOut, "O" _
                                         , CultureInfo.InvariantCulture())
            Else
                Select Case Format.ToLower
                    Case cKsDateTimeTokken.ToLower
                        Result = Date.ParseExact(tmpOut, cKsDtFormat _
                                                 , CultureInfo.InvariantCulture())
                    Case cKsDateTimeTokkenF.ToLower
                        Result = Date.ParseExact(tmpOut, cKsDtFormatF _
                                                 , CultureInfo.InvariantCulture())
                    Case cKsDateTimeTokkenI.ToLower
                        Result = Date.ParseExact(tmpOut, cKsDtFormatI _
                                                 , CultureInfo.InvariantCulture())
                    Case Else
                        Result = Date.ParseExact(tmpOut, Format _
                                                 , CultureInfo.InvariantCulture())
                End Select
            End If

            ToDateTime = True
        Catch ex As Exception
            _LastExcept = ex
            Return False
        End Try
    End Function

    Public Function FromDateTime(ByVal [Date] As Date _
                                 , ByVal Format As String) As Boolean

        Try
            _LastExcept = Nothing

            FromDateTime = False

            If String.IsNullOrEmpty(Format) Then
                Format = "O"
            End If

            ' Only the three tokens are replaced; anything else, including "O", stays as a .NET
            ' format string.
            Select Case Format.ToLower
                Case cKsDateTimeTokken.ToLower
                    Format = cKsDtFormat

                Case cKsDateTimeTokkenF.ToLower
                    Format = cKsDtFormatF

                Case cKsDateTimeTokkenI.ToLower
                    Format = cKsDtFormatI

            End Select

            ' Formats under invariant culture; the result is wrapped in quotes and the value is
            ' marked String. On failure, such as an invalid custom format, data is cleared and the
            ' type reset to Unknown, so a later ToJson fails.
            Dim s As String = [Date].ToString(Format _
                                                , CultureInfo.InvariantCulture())

            _RawData = """" & s & """"
            _ValType = KsJsnValueTypes.String

            FromDateTime = True

        Catch ex As Exception
            _LastExcept = ex
            _RawData = String.Empty
            _ValType = KsJsnValueTypes.Unknown
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tries, in order: the literals, a quoted string, then a number. The return value is set to
    ''' True first and every failure path returns False explicitly; empty or Nothing input resets
    ''' the value to Unknown and returns False without setting an error.
    ''' </summary>
    Public Function FromJson(ByVal JsnTxt As String) As Boolean _
                             Implements IKsJsnConvert.FromJson

        FromJson = True

        Try

            If String.IsNullOrEmpty(JsnTxt) Then
                _RawData = String.Empty
                _ValType = KsJsnValueTypes.Unknown
                Return False
            End If

            ' Example: "  true" followed by CR LF trims to "true" and becomes a Boolean.
            JsnTxt = JsnTxt.Trim(cWHITESPACE.ToCharArray)

            Select Case JsnTxt

                Case cVALtrue, cVALfals
                    _ValType = KsJsnValueTypes.Boolean
                    _RawData = JsnTxt

                Case cVALnull
                    _ValType = KsJsnValueTypes.Null
                    _RawData = JsnTxt

                Case Else
                    ' Only the first and last characters are checked; the inner content is stored
                    ' as it is, quotes included, and decoded only later by ValStr.
                    If JsnTxt.StartsWith("""") Then
                        ' String
                        If JsnTxt.EndsWith("""") Then
                            _ValType = KsJsnValueTypes.String
                            _RawData = JsnTxt
                        Else
                            _ValType = KsJsnValueTypes.Unknown
                            _LastExcept = New ApplicationException("Missing quote-sign")
                            Return False
                        End If
                    Else
                        ' Vermutlich Number
                        _ValType = KsJsnValueTypes.Unknown
                        ' These parses only decide whether the text counts as a number; the parsed
                        ' value is discarded and the original text kept. Double accepts exponents
                        ' such as "1e3"; Decimal and then UInt64 are tried only when Double
                        ' rejects the text.
                        Try
                            Dim tmp As Double = Double.Parse(JsnTxt, CultureInfo.InvariantCulture())
                            _ValType = KsJsnValueTypes.Number
                            _RawData = JsnTxt
                        Catch ex1 As Exception
                            Try
                                Dim tmp As Decimal = Decimal.Parse(JsnTxt, CultureInfo.InvariantCulture())
                                _ValType = KsJsnValueTypes.Number
                                _RawData = JsnTxt
                            Catch ex2 As Exception
                                Try
                                    Dim tmp As UInt64 = UInt64.Parse(JsnTxt, CultureInfo.InvariantCulture())
                                    _ValType = KsJsnValueTypes.Number
                                    _RawData = JsnTxt
                                Catch ex3 As Exception
                                    _LastExcept = New ApplicationException("JSON-string can not convert into a number!")
                                    _ValType = KsJsnValueTypes.Unknown
                                    Return False
                                End Try
                            End Try
                        End Try
                    End If

            End Select

            ' Reached only on the success paths, so a stale error from an earlier call is cleared
            ' here.
            _LastExcept = Nothing

        Catch ex As Exception
            _LastExcept = ex
            _ValType = KsJsnValueTypes.Unknown
            _RawData = String.Empty
            Return False
        End Try

    End Function

    Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean _
                             Implements IKsJsnConvert.FromJson

        Try
            _LastExcept = Nothing


            ' Reads one value from the current position; the stream must support seeking because
            ' the scan below rewinds Position to this start.
            Dim StartPos As Long = Stream.Position
            Dim EndPos As Long = -1
            Dim Buffer As New StringBuilder
            Dim bgelesen As Integer = -1

            ' The scan advances byte by byte until the end of the stream or a comma (byte 44)
            ' outside a string.
            ' In UTF-8 the byte 44 never occurs inside a multi-byte character, so comparing
            ' raw bytes cannot split a character.
            Dim InString As Boolean = False
            Dim Escaped As Boolean = False
            Do
                bgelesen = Stream.ReadByte()
                ' The byte after a backslash inside a string is skipped, so in "a\"b" the escaped
                ' quote does not end the string and a comma inside it stays part of the value.
                If Escaped Then
                    Escaped = False
                ElseIf InString And bgelesen = 92 Then
                    Escaped = True
                ElseIf bgelesen = 34 Then
                    InString = Not InString
                End If
            Loop Until bgelesen = -1 Or (bgelesen = 44 And Not InString)
            ' Das ist ein Komma ist meistens das Ende von Value im
            ' Falle eines Arrays oder Object. Die Zeichencodierung
            ' in einem UTF8-Stream ist binär besser vergleichbar...

            EndPos = Stream.Position

            ' Example: at "12,3" the scan reads '1', '2' and ',', so AnzByte is 3 and dropping the
            ' comma leaves "12"; the stream ends up just after the comma, where the next value
            ' starts. A final ReadByte returning -1 does not advance Position, so at stream end
            ' every byte counts.
            Dim AnzByte As Integer = CInt(EndPos - StartPos)
            Dim RohArr(AnzByte - 1) As Byte

            ' Rewinds and reads the scanned span again as one block, since the scan loop kept no
            ' bytes.
            Stream.Position = StartPos
            Stream.Read(RohArr, 0, AnzByte)

            Dim AnzTxt As Integer = AnzByte
            ' The comma separates elements of the enclosing array or object, so it is not part of
            ' this value's text; surrounding whitespace is left to FromJson(String) to trim.
            If bgelesen = 44 Then
                AnzTxt = AnzByte - 1
            End If
            Dim Rohtxt As String = System.Text.Encoding.UTF8.GetString(RohArr, 0, AnzTxt)

            Return FromJson(Rohtxt)

        Catch ex As Exception
            _LastExcept = ex
            Return False
        End Try

    End Function

    Public Function ToJson(ByRef JsnTxt As String _
                           , ByVal WithFormat As Boolean) As Boolean _
                           Implements IKsJsnConvert.ToJson

        Try
            _LastExcept = Nothing
            ToJson = True

            JsnTxt = String.Empty

            ' Unknown type, or empty data without _IsEmpty, throws inside the Try; the catch turns
            ' that into LastError, an empty JsnTxt and a False result.
            Select Case ValueType

                Case KsJsnValueTypes.Unknown
                    Throw New ApplicationException("JSON-valueobject is at ""unknown""-state")

                Case Else
                    If String.IsNullOrEmpty(_RawData) And Not _IsEmpty Then
                        Throw New ApplicationException("JSON-valueobject contains no data")
                    End If

                    ' An empty String value serialises as two quote characters, the JSON empty
                    ' string.
                    If ValueType = KsJsnValueTypes.String And String.IsNullOrEmpty(_RawData) Then
                        JsnTxt = """"""
                        Exit Select
                    End If

                    JsnTxt = _RawData

            End Select


        Catch ex As Exception
            _LastExcept = ex
            JsnTxt = String.Empty
            Return False
        End Try

    End Function

    Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean _
                           Implements IKsJsnConvert.ToJson

        Try
            _LastExcept = Nothing
            ToJson = True

            Dim JsnTxt As String = String.Empty

            ' Writes the compact text as UTF-8 bytes at the stream's current position; an error
            ' from the string overload is already in LastError when this returns False.
            If Not ToJson(JsnTxt, False) Then
                Return False
            End If

            Dim Rohdaten As Byte() = System.Text.Encoding.UTF8.GetBytes(JsnTxt)

            Stream.Write(Rohdaten, 0, Rohdaten.Length)

        Catch ex As Exception
            _LastExcept = ex
            Return False
        End Try

    End Function


#End Region

#Region " IKsJsnConvert "

    Public Property Intent() As Integer Implements IKsJsnConvert.Intent
        Get
            Return _Intent
        End Get
        Set(ByVal value As Integer)
            ' A negative value is clamped to 0, and _TotIntent is recomputed so it stays Level
            ' times Intent whichever is set last; Level 2 with the default Intent 4 gives 8.
            If value < 0 Then
                value = 0
            End If
            _Intent = value
            _TotIntent = _Level * _Intent
        End Set
    End Property

    Public Property Level() As Integer Implements IKsJsnConvert.Level
        Get
            Return _Level
        End Get
        Set(ByVal value As Integer)
            ' Same clamping and recomputation as Intent; Level 0, the default, gives a total
            ' indentation of 0.
            If value < 0 Then
                value = 0
            End If
            _Level = value
            _TotIntent = _Level * _Intent
        End Set
    End Property

#End Region

End Class
