' Converts text between JSON-escaped form and plain .NET strings, and cuts the next JSON piece out
' of a larger JSON text. ParseCstring decodes quote-wrapped escaped text, and ParseVBstring does
' the reverse by escaping a string and wrapping it in quotes. GetNextElementShd and GetNextElement
' start at a given index, skip blanks and find where the next object, array, key-value pair,
' quoted string, constant or number ends. They pass that slice to FromJson on a new KsJsnObject,
' KsJsnArray, KsJsnElement or KsJsnValue and report through NextPos where the caller should
' resume. When a quoted key is followed by a colon, they call themselves on the value only to
' learn where the pair ends. Errors come back as a False result instead of an exception.
Imports System.Text
Imports System.Globalization

''' <summary>
''' The class holds no fields, so every method works only on its arguments. Results go back through
''' ByRef parameters, with a Boolean that tells whether they are usable.
''' </summary>
Public Class KsJsnStrHlp

    ' Parse a string in c# representation
    ' into the VB.NET equivalent (\uXXXX sequences are decoded)
    Public Shared Function ParseCstring(ByVal Cstring As String, ByRef VBstring As String) As Boolean
        ' Any exception lands in the outer Catch, which empties VBstring and returns False; that
        ' includes a Nothing input failing at StartsWith.
        Try
            ParseCstring = False
            ' Remove enclosing double-quotes
            If Cstring.StartsWith("""") Then Cstring = Cstring.Substring(1)
            If Cstring.EndsWith("""") Then Cstring = Cstring.Substring(0, Cstring.Length - 1)
            ' Run thru string
            Dim crtPos As Integer = 0
            Dim crtChar As String = String.Empty
            Dim sb As New StringBuilder()
            VBstring = String.Empty
            ' crtPos is advanced inside each branch rather than once per pass, because an escape
            ' consumes two or six characters while any other character consumes one.
            While crtPos < Cstring.Length
                crtChar = Cstring.Substring(crtPos, 1)
                ' Check the ASCII-code of the next character
                Dim crtAsc As Integer = Asc(crtChar)
                ' First check the control characters
                Select Case Asc(crtChar)
                    ' VB.NET-part of control-characters (0-31)
                    Case 0 To 31
                        ' Simply copy them to the output
                        sb.Append(crtChar)
                        ' Raw control characters are kept, not rejected, so a literal tab or line
                        ' break inside the text survives unchanged.
                        crtPos = crtPos + 1
                        ' C-sharp specific characters (34, 92, 47, 8, 12, 10, 13, 9)
                    Case 92 ' (\)
                        ' we need to check the next character
                        ' in order to represent it in VB.NET's ChrW constant
                        If (crtPos + 1) >= Cstring.Length Then
                            ' A backslash that is the last character has nothing after it to
                            ' escape, so it is dropped and the loop ends.
                            crtPos = crtPos + 1
                            Exit Select
                        End If
                        ' crtPos now points at the escape letter. An unknown letter matches no
                        ' inner case and is not consumed, so the next pass copies it as an
                        ' ordinary character: \q becomes q.
                        crtPos = crtPos + 1
                        Select Case Asc(Cstring.Substring(crtPos, 1))
                            Case 34 ' (\")
                                ' Each known escape appends one character and steps over the
                                ' letter, so \" gives a quote and \\ a single backslash.
                                sb.Append("""")
                                crtPos = crtPos + 1
                            Case 92 ' (\\)
                                sb.Append("\")
                                crtPos = crtPos + 1
                            Case 47 ' (\/)
                                sb.Append("/")
                                crtPos = crtPos + 1
                            Case 98 ' (\b)
                                sb.Append(ChrW(8))
                                crtPos = crtPos + 1
                            Case 102 ' (\f)
                                sb.Append(ChrW(12))
                                crtPos = crtPos + 1
                            Case 110 ' (\n)
                                sb.Append(ChrW(10))
                                crtPos = crtPos + 1
                            Case 114 ' (\r)
                                sb.Append(ChrW(13))
                                crtPos = crtPos + 1
                            Case 116 ' (\t)
                                sb.Append(ChrW(9))
                                crtPos = crtPos + 1
                            Case 117 ' (\uXXXX)
                                Try
                                    crtPos = crtPos + 1
                                    Dim code As Integer = Int32.Parse(Cstring.Substring(crtPos, 4), NumberStyles.AllowHexSpecifier)
                                    sb.Append(ChrW(code))
                                    ' The backslash was stepped over above and the u just before
                                    ' the parse; adding 4 skips the digits, six characters in all.
                                    crtPos = crtPos + 4
                                Catch ex As Exception
                                    Return False
                                End Try
                        End Select
                        ' Simple characters can be added directly
                    Case Else
                        ' Every other character, including ones above 127, is copied as it is.
                        sb.Append(crtChar)
                        crtPos = crtPos + 1
                End Select
            End While
            ' Example: the quoted input a\tb comes out as a, a real tab character, then b.
            VBstring = sb.ToString()
            Return True
        Catch ex As Exception
            VBstring = String.Empty
            Return False
        End Try
    End Function

    ' Parse a string in VB.NET representation
    ' into the C-sharp equivalent (all control characters => \uXXXX)
    ' Control characters require a special treatment
    ' as they cannot be converted directly to Escaped strings.
    Public Shared Function ParseVBstring(ByVal VBstring As String, ByRef Cstring As String) As Boolean
        ' Any exception is caught below and reported as False with an empty Cstring.
        Try
            ' reset the parser
            ParseVBstring = False

            ' Special case 
            If String.IsNullOrEmpty(VBstring) Then
                ' Nothing and an empty string both give an empty result with no quotes at all,
                ' while any other input comes back wrapped in a pair of double quotes.
                Cstring = ""
                Return True
            End If

            Dim sb As New StringBuilder()
            Dim crtChar As Integer = 0
            ' Opening quote of the result; the matching closing quote is appended after the loop.
            sb.Append("""")

            Dim i As Integer
            ' Each UTF-16 code unit is handled on its own; AscW gives its numeric value, so the
            ' two halves of a surrogate pair fall in 8240-65535 and are copied unchanged.
            For i = 0 To VBstring.Length - 1
                ' Convert the next character to the integer representation
                crtChar = AscW(VBstring.Substring(i, 1))

                ' First check the control characters
                Select Case crtChar
                    ' Simple characters (32 - 33, 35 - 46, 48 - 91, 93 - 126, 128 - 8231, 8240 - 65535)
                    Case 32 To 33, 35 To 46, 48 To 91,
                    93 To 126, 128 To 8231, 8240 To 65535
                        sb.Append(ChrW(crtChar))
                        ' C-sharp specific characters (34, 92, 47, 8, 12, 10, 13, 9)
                    Case 34 ' (")
                        ' Two Char appends give backslash then quote, the escaped form of ".
                        sb.Append("\"c)
                        sb.Append(""""c)
                    Case 47 ' (/)
                        ' The slash is escaped as well; ParseCstring turns \/ back into / when
                        ' reading.
                        sb.Append("\/")
                    Case 92 ' (\)
                        sb.Append("\\")
                    Case 8 ' (\b)
                        sb.Append("\b")
                    Case 12 ' (\f)
                        sb.Append("\f")
                    Case 10 ' (\n)
                        sb.Append("\n")
                    Case 13 ' (\r)
                        sb.Append("\r")
                    Case 9 ' (\t)
                        sb.Append("\t")
                    Case Else ' Copy control characters and other characters directly to the output as \uXXXX
                        sb.Append("\u" + crtChar.ToString("X4"))
                End Select
            Next

            sb.Append("""")
            ' Example: the text a"b yields "a\"b", quotes included.
            Cstring = sb.ToString()
            Return True
        Catch ex As Exception
            Cstring = String.Empty
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scans from Start for the next JSON piece and builds it through the FromJson of the matching
    ''' type. If only blanks remain, it returns False with JsnObj and NextPos as they were passed
    ''' in. A thrown error also returns False, with JsnObj set to Nothing but NextPos not reset.
    ''' </summary>
    Public Shared Function GetNextElementShd(ByVal JsnString As String, ByVal Start As Integer, _
            ByRef JsnObj As IKsJsnConvert, ByRef NextPos As Integer) As Boolean
        Try
            GetNextElementShd = False
            Dim Pos As Integer = Start
            ' Only blanks and stray characters such as a lone comma advance Pos and loop again.
            ' Every other branch returns or throws, so one call yields at most one piece.
            While Pos < JsnString.Length
                Select Case JsnString.Substring(Pos, 1)
                    Case "{"
                        ' Handle JSON object: { key: value }
                        Dim openObjects As Integer = 0
                        ' crtBegin keeps the index of the opening brace; the depth counter goes to
                        ' 1 on this same brace in the first pass.
                        Dim crtBegin As Integer = Pos
                        Dim lastAsc As Integer
                        Do
                            Select Case JsnString.Substring(Pos, 1)
                                Case """"
                                    ' Quoted text is skipped whole by FindStringEnd, so braces
                                    ' inside keys or values never change the depth. Pos lands on
                                    ' the closing quote and the step below moves past it.
                                    Pos = FindStringEnd(JsnString, Pos)
                                Case "{"
                                    openObjects = openObjects + 1
                                Case "}"
                                    openObjects = openObjects - 1
                                Case Else
                                    lastAsc = Asc(JsnString.Substring(Pos, 1))
                            End Select
                            ' The loop stops with Pos one past the brace that brings the depth
                            ' back to 0, or at the end of the text with the depth still above 0.
                            Pos = Pos + 1
                        Loop Until (openObjects = 0) Or (Pos >= JsnString.Length)
                        ' Handle end of string
                        If openObjects = 0 Then
                            Dim extract As String = String.Empty
                            ' If the closing brace is the last character, the slice is exactly the
                            ' object. Otherwise it takes one extra character and NextPos skips
                            ' that too: for {"a":1},{ the brace is at 6, Pos is 7, the slice is
                            ' {"a":1}, plus the comma, and NextPos is 8.
                            If (Pos >= JsnString.Length) Then
                                extract = JsnString.Substring(crtBegin, Pos - crtBegin)
                                NextPos = Pos
                            Else
                                extract = JsnString.Substring(crtBegin, Pos + 1 - crtBegin)
                                NextPos = Pos + 1
                            End If
                            ' Remove trailing blanks and commas
                            extract = extract.TrimEnd((" ," & vbCr & vbLf & vbTab).ToCharArray())
                            ' Now parse the object we extracted
                            JsnObj = New KsJsnObject()
                            ' Trimming strips the extra character when it is a blank or a comma. A
                            ' False from FromJson is turned into an exception so the Catch clears
                            ' JsnObj.
                            If JsnObj.FromJson(extract) Then
                                Return True
                            Else
                                Throw New ApplicationException("Can not parse JSON-object!")
                            End If
                        Else
                            ' A depth above 0 at the end means an unclosed brace, or an unclosed
                            ' string that ran FindStringEnd to the end of the text.
                            Throw New ApplicationException("Missing object-closing!")
                        End If

                    Case "["
                        ' Handle JSON array: [ value, runterm ]
                        Dim openArrays As Integer = 0
                        ' Same walk as for objects, but counting [ and ] and skipping quoted text,
                        ' so a ] inside a string value does not close the array.
                        Dim crtBegin As Integer = Pos
                        Do
                            Select Case JsnString.Substring(Pos, 1)
                                Case """"
                                    Pos = FindStringEnd(JsnString, Pos)
                                Case "["
                                    openArrays = openArrays + 1
                                Case "]"
                                    openArrays = openArrays - 1
                            End Select
                            Pos = Pos + 1
                        Loop Until (openArrays = 0) Or (Pos >= JsnString.Length)
                        ' Handle end of string
                        If openArrays = 0 Then
                            Dim extract As String = String.Empty
                            ' The end handling mirrors the object case: one extra character is
                            ' taken when present, NextPos steps past it, and the trim below drops
                            ' it if it is a blank or comma.
                            If (Pos >= JsnString.Length) Then
                                extract = JsnString.Substring(crtBegin, Pos - crtBegin)
                                NextPos = Pos
                            Else
                                extract = JsnString.Substring(crtBegin, Pos + 1 - crtBegin)
                                NextPos = Pos + 1
                            End If
                            ' Remove trailing blanks and commas
                            extract = extract.TrimEnd((" ," & vbCr & vbLf & vbTab).ToCharArray())
                            ' Now parse the object we extracted
                            JsnObj = New KsJsnArray()
                            If JsnObj.FromJson(extract) Then
                                Return True
                            Else
                                Throw New ApplicationException("Can not parse JSON-array!")
                            End If
                        Else
                            Throw New ApplicationException("Missing array-closing!")
                        End If

                    Case """"
                        ' Handle JSON text elements
                        Dim startPos As Integer = Pos
                        ' endPos stays -1 when no closing quote exists, which leads to the
                        ' "Missing string-end!" exception.
                        Dim endPos As Integer = (-1)
                        ' The text ends at the closing quote found by skipping each escape pair from
                        ' the opening quote. Pos is left on it, which the next loop starts from.
                        Pos = FindStringEnd(JsnString, startPos)
                        If Pos < JsnString.Length Then endPos = Pos

                        ' Handle cases when the text is not the last element in the List
                        If (endPos > startPos) Then
                            If endPos >= JsnString.Length Then
                                JsnObj = New KsJsnValue()
                                If JsnObj.FromJson(JsnString.Substring(Pos, endPos - startPos)) Then
                                    Return True
                                Else
                                    Throw New ApplicationException("Can not parse JSON-string!")
                                End If
                            Else
                                ' Check if the next character is a ':'
                                ' If yes we are nesting an element
                                ' otherwise we are nesting a string
                                Dim colonPos As Integer = (-1)
                                Dim isElement As Boolean = False
                                ' Pos starts on the closing quote, which the Case Else below steps
                                ' over. After that, blanks are skipped until a colon marks the
                                ' text as a key or a delimiter marks it as a plain string.
                                While Pos < JsnString.Length
                                    ' Skip white-spaces until the first non-whitespace character
                                    Select Case JsnString.Substring(Pos, 1)
                                        Case " "c, vbCr, vbLf, vbTab
                                            ' Skip blanks
                                            Pos = Pos + 1
                                        Case ":"
                                            ' Handle element
                                            isElement = True
                                            Pos = Pos + 1
                                            ' Parse element from this position
                                            Dim colonObj As IKsJsnConvert = Nothing
                                            Dim newPos As Integer = (-1)
                                            ' The value after the colon is scanned by a recursive
                                            ' call only to learn where it ends. The object that
                                            ' call builds is not kept, because the element's
                                            ' FromJson receives the key and value text together.
                                            If Not GetNextElementShd(JsnString, Pos, colonObj, newPos) Then Exit While
                                            ' colonPos becomes the last index before the value's
                                            ' NextPos, so any comma the value scan already stepped
                                            ' over is not part of it.
                                            colonPos = newPos - 1
                                            Exit While
                                        Case ","c, "}"c, "{"c, "["c, "]"c
                                            ' End of input
                                            colonPos = Pos - 1
                                            Exit While
                                        Case Else
                                            ' Any other character, including the closing quote Pos
                                            ' started on, is stepped over without ending the
                                            ' search.
                                            Pos = Pos + 1
                                    End Select
                                End While
                                If isElement Then
                                    ' The caller expects to start the next search here
                                    If colonPos < 0 Then colonPos = Pos - 1
                                    If colonPos > JsnString.Length - 1 Then colonPos = JsnString.Length - 1
                                    JsnObj = New KsJsnElement()
                                    ' Worked case for "a":1,"b":2 from 0: the key closes at 2 and
                                    ' the colon at 3 starts the recursive call at 4. That call
                                    ' returns the number 1 with NextPos 5, so colonPos is 4 and
                                    ' the element text is "a":1.
                                    If JsnObj.FromJson(JsnString.Substring(startPos, colonPos + 1 - startPos)) Then
                                        ' Handle the first value
                                        If colonPos + 1 < JsnString.Length Then
                                            ' A comma right after the value is skipped, which
                                            ' gives NextPos 6 in that example, the opening quote
                                            ' of "b".
                                            If JsnString.Substring(colonPos + 1, 1) = "," Then
                                                NextPos = colonPos + 2
                                            Else
                                                NextPos = colonPos + 1
                                            End If
                                        Else
                                            NextPos = colonPos + 1
                                        End If

                                        Return True
                                    Else
                                        Throw New ApplicationException("Can not parse JSON-element!")
                                    End If
                                Else
                                    ' The caller expects to start the next search here
                                    JsnObj = New KsJsnValue()
                                    ' Append the rest text of the input to the extracted part
                                    If colonPos < 0 Then colonPos = Pos - 1
                                    Dim extract As String = JsnString.Substring(startPos, colonPos + 1 - startPos)
                                    ' The plain string passed to FromJson runs from the opening
                                    ' through the closing quote, quotes included. NextPos is the
                                    ' index just after the closing quote, which leaves a following
                                    ' comma or bracket to the caller.
                                    If JsnObj.FromJson(JsnString.Substring(startPos, endPos + 1 - startPos)) Then
                                        NextPos = endPos + 1
                                        Return True
                                    Else
                                        Throw New ApplicationException("Can not parse JSON-string!")
                                    End If
                                End If
                            End If
                        Else
                            Throw New ApplicationException("Missing string-end!")
                        End If

                    ' Leading blanks and line breaks are passed over one at a time until a piece
                    ' starts.
                    Case " ", vbCr, vbLf, vbTab
                        ' Skip blanks
                        Pos = Pos + 1

                    ' The <= check lets true and null match when they end the text; false still
                    ' needs one character after it.
                    Case Else
                        ' Handle constants
                        If Pos + 4 <= JsnString.Length Then
                            ' TRUE
                            If JsnString.Substring(Pos, 4) = "true" Then
                                ' The FromJson result is not checked for the constants. NextPos
                                ' moves past the four letters of true.
                                JsnObj = New KsJsnValue()
                                JsnObj.FromJson("true")
                                NextPos = Pos + 4
                                Return True
                            End If
                            ' NULL
                            If JsnString.Substring(Pos, 4) = "null" Then
                                JsnObj = New KsJsnValue()
                                JsnObj.FromJson("null")
                                ' For null, NextPos moves five places, which takes the letters and
                                ' one more character, such as a following comma.
                                NextPos = Pos + 5
                                Return True
                            End If
                            ' FALSE
                            If Pos + 5 < JsnString.Length Then
                                ' When false ends the text this test fails, but the number scan
                                ' below still takes it because its final e is in the numeric set.
                                ' endPos lands on that e, and FromJson receives the text false.
                                If JsnString.Substring(Pos, 5) = "false" Then
                                    JsnObj = New KsJsnValue()
                                    JsnObj.FromJson("false")
                                    NextPos = Pos + 5
                                    Return True
                                End If
                            End If
                        End If

                        ' Handle numerics
                        Dim startPos As Integer = Pos
                        Dim endPos As Integer = (-1)
                        ' The scan stops at the first blank or comma, with endPos on the character
                        ' before it. Digits, sign, point and e move endPos, while other characters
                        ' such as } neither stop the scan nor move endPos; for 12} the scan runs
                        ' to the end with endPos on the 2, which gives 12.
                        While Pos < JsnString.Length
                            Select Case JsnString.Substring(Pos, 1)
                                Case " "c, vbCr, vbLf, vbTab, ","c
                                    endPos = Pos - 1
                                    Exit While
                                Case "1", "2", "3", "4", "5", "6", "7", "8", "9",
                                        "0", ".", "-", "+", "e", "E"
                                    endPos = Pos
                            End Select
                            Pos = Pos + 1
                        End While
                        If (endPos > startPos) Then
                            JsnObj = New KsJsnValue()
                            If endPos >= JsnString.Length Then
                                If JsnObj.FromJson(JsnString.Substring(startPos, endPos - startPos)) Then
                                    NextPos = JsnString.Length
                                    Return True
                                Else
                                    Throw New ApplicationException("Can not parse JSON-numeric!")
                                End If
                            Else
                                ' The slice runs from startPos through endPos inclusive, and
                                ' NextPos is the index after it, on the blank or comma that
                                ' stopped the scan.
                                If JsnObj.FromJson(JsnString.Substring(startPos, endPos + 1 - startPos)) Then
                                    NextPos = endPos + 1
                                    Return True
                                Else
                                    Throw New ApplicationException("Can not parse JSON-numeric!")
                                End If
                            End If
                        ElseIf endPos = startPos Then
                            ' A single numeric character such as 7 leaves endPos equal to startPos
                            ' and gives a one-character value.
                            JsnObj = New KsJsnValue()
                            If JsnObj.FromJson(JsnString.Substring(startPos, 1)) Then
                                NextPos = startPos + 1
                                Return True
                            Else
                                Throw New ApplicationException("Can not parse JSON-numeric!")
                            End If
                        End If
                        ' A comma with nothing before it sets endPos to startPos - 1, so no value
                        ' is built. This step moves past it: for blank, blank, comma, 5 the comma
                        ' at 2 is stepped over and the next pass reads the 5.
                        Pos = Pos + 1

                End Select
            End While
        Catch ex As Exception
            ' Every exception thrown above ends here; JsnObj is set to Nothing and NextPos keeps
            ' whatever was last written to it.
            JsnObj = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Instance form of the same scan. It differs in four ways: arrays count brackets without
    ''' skipping quoted text, string ends are found by counting backslashes, false is accepted as
    ''' the last five characters, and a key's value is found by calling this method again.
    ''' </summary>
    Public Function GetNextElement(ByVal JsnString As String, ByVal Start As Integer, _
            ByRef JsnObj As IKsJsnConvert, ByRef NextPos As Integer) As Boolean
        Try
            GetNextElement = False
            Dim Pos As Integer = Start
            While Pos < JsnString.Length
                Select Case JsnString.Substring(Pos, 1)
                    Case "{"
                        ' Handle JSON object: { key: value }
                        Dim openObjects As Integer = 0
                        Dim crtBegin As Integer = Pos
                        Dim lastAsc As Integer
                        Do
                            Select Case JsnString.Substring(Pos, 1)
                                Case """"
                                    ' Quoted text inside an object is skipped by the shared
                                    ' FindStringEnd, exactly as in the shared scanner.
                                    Pos = FindStringEnd(JsnString, Pos)
                                Case "{"
                                    openObjects = openObjects + 1
                                Case "}"
                                    openObjects = openObjects - 1
                                Case Else
                                    lastAsc = Asc(JsnString.Substring(Pos, 1))
                            End Select
                            Pos = Pos + 1
                        Loop Until (openObjects = 0) Or (Pos >= JsnString.Length)
                        ' Handle end of string
                        If openObjects = 0 Then
                            Dim extract As String = String.Empty
                            If (Pos >= JsnString.Length) Then
                                extract = JsnString.Substring(crtBegin, Pos - crtBegin)
                                NextPos = Pos
                            Else
                                ' For a text that goes on past the closing brace, the slice keeps
                                ' one more character and NextPos steps past it; the trim then
                                ' drops that character if it is a blank or comma.
                                extract = JsnString.Substring(crtBegin, Pos + 1 - crtBegin)
                                NextPos = Pos + 1
                            End If
                            ' Remove trailing blanks, commas and CrLf
                            extract = extract.TrimEnd((" ," & vbCr & vbLf & vbTab).ToCharArray())
                            ' Now parse the object we extracted
                            JsnObj = New KsJsnObject()
                            If JsnObj.FromJson(extract) Then
                                Return True
                            Else
                                Throw New ApplicationException("Can not parse JSON-object!")
                            End If
                        Else
                            Throw New ApplicationException("Missing object-closing!")
                        End If

                    Case "["
                        ' Handle JSON array: [ value, runterm ]
                        Dim openArrays As Integer = 0
                        Dim crtBegin As Integer = Pos
                        Do
                            ' Quotes get no special handling in this array walk, so every [ and ]
                            ' counts toward the depth, including those inside string values.
                            Select Case JsnString.Substring(Pos, 1)
                                Case "["
                                    openArrays = openArrays + 1
                                Case "]"
                                    openArrays = openArrays - 1
                            End Select
                            Pos = Pos + 1
                        Loop Until (openArrays = 0) Or (Pos >= JsnString.Length)
                        ' Handle end of string
                        If openArrays = 0 Then
                            Dim extract As String = String.Empty
                            If (Pos >= JsnString.Length) Then
                                extract = JsnString.Substring(crtBegin, Pos - crtBegin)
                                NextPos = Pos
                            Else
                                extract = JsnString.Substring(crtBegin, Pos + 1 - crtBegin)
                                NextPos = Pos + 1
                            End If
                            ' Remove trailing blanks, commas and CrLf
                            extract = extract.TrimEnd((" ," & vbCr & vbLf & vbTab).ToCharArray())
                            ' Now parse the object we extracted
                            JsnObj = New KsJsnArray()
                            If JsnObj.FromJson(extract) Then
                                Return True
                            Else
                                Throw New ApplicationException("Can not parse JSON-array!")
                            End If
                        Else
                            Throw New ApplicationException("Missing array-closing!")
                        End If

                    Case """"
                        ' Handle JSON text elements
                        Dim startPos As Integer = Pos
                        Dim endPos As Integer = (-1)
                        ' A quote ends the text only when the run of backslashes directly before
                        ' it has even length.
                        Pos = Pos + 1
                        While Pos < JsnString.Length
                            If (JsnString.Substring(Pos, 1) = """") Then
                                If (JsnString.Substring(Pos - 1, 1) <> "\") Then
                                    endPos = Pos
                                    Exit While
                                Else
                                    ' Count back the preceding '\' instances
                                    Dim bsCount As Integer = 0
                                    ' Counting starts at the character before the quote and stops
                                    ' at the first non-backslash, at the latest at the opening
                                    ' quote at startPos. In "a\\" the last quote follows two
                                    ' backslashes, an even count, so it closes the string; in
                                    ' "a\"b" the inner quote follows one and is skipped.
                                    For i As Integer = Pos - 1 To startPos Step -1
                                        If JsnString.Substring(i, 1) = "\" Then
                                            bsCount = bsCount + 1
                                        Else
                                            Exit For
                                        End If
                                    Next
                                    ' Even number of preceding '\' means this is the end!
                                    If (bsCount Mod 2) = 0 Then
                                        endPos = Pos
                                        Exit While
                                    End If
                                End If
                            End If
                            ' When the closing quote is found, the loop exits with Pos on it;
                            ' otherwise Pos reaches the length and endPos stays -1.
                            Pos = Pos + 1
                        End While

                        ' Handle cases when the text is not the last element in the List
                        If (endPos > startPos) Then
                            If endPos >= JsnString.Length Then
                                JsnObj = New KsJsnValue()
                                If JsnObj.FromJson(JsnString.Substring(Pos, endPos - startPos)) Then
                                    Return True
                                Else
                                    Throw New ApplicationException("Can not parse JSON-string!")
                                End If
                            Else
                                ' Check if the next character is a ':'
                                ' If yes we are nesting an element
                                ' otherwise we are nesting a string
                                Dim colonPos As Integer = (-1)
                                Dim isElement As Boolean = False
                                While Pos < JsnString.Length
                                    ' Skip white-spaces until the first non-whitespace character
                                    Select Case JsnString.Substring(Pos, 1)
                                        Case " "c, vbCr, vbLf, vbTab
                                            ' Skip blanks
                                            Pos = Pos + 1
                                        Case ":"
                                            ' Handle element
                                            isElement = True
                                            Pos = Pos + 1
                                            ' Parse element from this position
                                            Dim colonObj As IKsJsnConvert = Nothing
                                            Dim newPos As Integer = (-1)
                                            ' The recursion calls this instance method, so the
                                            ' value of a pair is cut by the same rules as the key.
                                            If Not GetNextElement(JsnString, Pos, colonObj, newPos) Then Exit While
                                            colonPos = newPos - 1
                                            Exit While
                                        Case ","c, "}"c, "{"c, "["c, "]"c
                                            ' End of input
                                            colonPos = Pos - 1
                                            Exit While
                                        Case Else
                                            Pos = Pos + 1
                                    End Select
                                End While
                                If isElement Then
                                    ' The caller expects to start the next search here
                                    If colonPos < 0 Then colonPos = Pos - 1
                                    If colonPos > JsnString.Length - 1 Then colonPos = JsnString.Length - 1
                                    JsnObj = New KsJsnElement()
                                    Dim k As String = JsnString.Substring(startPos, colonPos + 1 - startPos)
                                    ' As in the shared scanner, the element text spans the key,
                                    ' colon and value up to colonPos; a comma right after it is
                                    ' skipped through NextPos.
                                    If JsnObj.FromJson(JsnString.Substring(startPos, colonPos + 1 - startPos)) Then
                                        ' Handle the first value
                                        If colonPos + 1 < JsnString.Length Then
                                            If JsnString.Substring(colonPos + 1, 1) = "," Then
                                                NextPos = colonPos + 2
                                            Else
                                                NextPos = colonPos + 1
                                            End If
                                        Else
                                            NextPos = colonPos + 1
                                        End If

                                        Return True
                                    Else
                                        Throw New ApplicationException("Can not parse JSON-element!")
                                    End If
                                Else
                                    ' The caller expects to start the next search here
                                    JsnObj = New KsJsnValue()
                                    ' Append the rest text of the input to the extracted part
                                    If colonPos < 0 Then colonPos = Pos - 1
                                    Dim extract As String = JsnString.Substring(startPos, colonPos + 1 - startPos)
                                    ' The quoted text, quotes included, goes to FromJson, and
                                    ' NextPos is just past the closing quote.
                                    If JsnObj.FromJson(JsnString.Substring(startPos, endPos + 1 - startPos)) Then
                                        NextPos = endPos + 1
                                        Return True
                                    Else
                                        Throw New ApplicationException("Can not parse JSON-string!")
                                    End If
                                End If
                            End If
                        Else
                            Throw New ApplicationException("Missing string-end!")
                        End If

                    Case " ", vbCr, vbLf, vbTab
                        ' Skip blanks
                        Pos = Pos + 1

                    Case Else
                        ' Handle constants
                        Dim KonstTemp As String = String.Empty
                        If Pos + 4 <= JsnString.Length Then
                            KonstTemp = JsnString.Substring(Pos, 4)
                        End If
                        ' Each constant test checks its own length before Substring, so a short
                        ' tail near the end of the text never throws here.
                        If (Pos + 4 <= JsnString.Length) AndAlso (JsnString.Substring(Pos, 4) = "true") Then
                            JsnObj = New KsJsnValue()
                            JsnObj.FromJson("true")
                            NextPos = Pos + 4
                            Return True
                        End If
                        ' Here false is tested with <=, so it is found even as the very last five
                        ' characters of the text.
                        If (Pos + 5 <= JsnString.Length) AndAlso (JsnString.Substring(Pos, 5) = "false") Then
                            JsnObj = New KsJsnValue()
                            JsnObj.FromJson("false")
                            NextPos = Pos + 5
                            Return True
                        End If
                        If (Pos + 4 <= JsnString.Length) AndAlso (JsnString.Substring(Pos, 4) = "null") Then
                            JsnObj = New KsJsnValue()
                            JsnObj.FromJson("null")
                            ' As in the shared scanner, NextPos after null skips the letters and
                            ' one more character.
                            NextPos = Pos + 5
                            Return True
                        End If

                        ' Handle numeric values
                        Dim startPos As Integer = Pos
                        Dim endPos As Integer = (-1)
                        ' Same number scan as the shared scanner: it stops at a blank or comma,
                        ' and endPos ends on the last digit, sign, point or e seen before it.
                        While Pos < JsnString.Length
                            Select Case JsnString.Substring(Pos, 1)
                                Case " "c, vbCr, vbLf, vbTab, ","c
                                    endPos = Pos - 1
                                    Exit While
                                Case "1", "2", "3", "4", "5", "6", "7", "8", "9",
                                        "0", ".", "-", "+", "e", "E"
                                    endPos = Pos
                            End Select
                            Pos = Pos + 1
                        End While
                        If (endPos > startPos) Then
                            JsnObj = New KsJsnValue()
                            If endPos >= JsnString.Length Then
                                If JsnObj.FromJson(JsnString.Substring(startPos, endPos - startPos)) Then
                                    NextPos = JsnString.Length
                                    Return True
                                Else
                                    Throw New ApplicationException("Can not parse JSON-numeric!")
                                End If
                            Else
                                If JsnObj.FromJson(JsnString.Substring(startPos, endPos + 1 - startPos)) Then
                                    NextPos = endPos + 1
                                    Return True
                                Else
                                    Throw New ApplicationException("Can not parse JSON-numeric!")
                                End If
                            End If

                        ElseIf endPos = startPos Then
                            JsnObj = New KsJsnValue()
                            If JsnObj.FromJson(JsnString.Substring(startPos, 1)) Then
                                NextPos = startPos + 1
                                Return True
                            Else
                                Throw New ApplicationException("Can not parse JSON-numeric!")
                            End If
                        End If
                        ' A lone comma or other stray character yields no value; Pos moves past it
                        ' and the outer loop goes on.
                        Pos = Pos + 1

                End Select
            End While
        Catch ex As Exception
            ' Exceptions from any branch end here with JsnObj set to Nothing and a False result.
            JsnObj = Nothing
            Return False
        End Try
    End Function

    ' Returns the position of the quote that closes the string opening at Pos,
    ' or the text length when it is not closed.
    Private Shared Function FindStringEnd(ByVal JsnString As String, ByVal Pos As Integer) As Integer
        ' Starts after the opening quote at the given index.
        Pos = Pos + 1
        While Pos < JsnString.Length
            Select Case JsnString.Substring(Pos, 1)
                Case "\"
                    ' A backslash skips itself and the next character, so \" never ends the string
                    ' and \\ is taken as a pair. For "a\"b" from 0, index 2 is the backslash, the
                    ' jump goes to 4, and the quote at 5 is returned.
                    Pos = Pos + 2
                Case """"
                    Return Pos
                Case Else
                    Pos = Pos + 1
            End Select
        End While
        ' The length means no closing quote was found, including when a final backslash jumps past
        ' the end. Callers test for a result below the length, or rely on their loops stopping
        ' there.
        Return JsnString.Length
    End Function

End Class
