' Decodes an item list of vehicle, driver, distance, hire-count, amount and shift-start values
' from TLV bytes, from Base64 text, or from Base64 taken out of XML. It also checks that each
' expected tag appears exactly once. All three DecodeItemList overloads end in
' internDecodeItemList. That method clears earlier results through Reset, walks the
' tag/length/value records, fills the _tlv fields and appends findings to _ErrMsgs. The converting
' properties then read those fields and return sentinel values (empty string, -1,
' UInteger.MaxValue, fixed dates) when a tag was absent, so decoding must run before they or
' ErrMsgs report anything meaningful.
Option Explicit On
Imports System.Xml
Imports Weltenor.Common


Public Class ChkItemListTaxiReport
    ''' <summary>
    ''' One field per recognised tag. Each stays Nothing until its tag is decoded, and Reset sets
    ''' all of them back to Nothing at the start of every decode.
    ''' </summary>
    Private _tlvA0 As IxlaLinAscii = Nothing
    Private _tlvA1 As IxlaLinAscii = Nothing
    Private _tlvA5 As IxlaLinInteger = Nothing
    Private _tlvA6 As IxlaLinInteger = Nothing
    Private _tlvA7 As IxlaLinInteger = Nothing
    Private _tlvA8 As IxlaLinBcdSigned = Nothing
    Private _tlvA9 As IxlaLinBcdSigned = Nothing
    Private _tlvAD As IxlaLinBcdUnsigned = Nothing
    Private _tlvAE As IxlaLinBcdUnsigned = Nothing

    ''' <summary>
    ''' Holds a code naming the tag being decoded, so the inner catch in internDecodeItemList can
    ''' say which field failed. It goes back to 0 after each record that decodes without an
    ''' exception.
    ''' </summary>
    Private _TimDecodeResult As Integer
    Private _ErrMsgs As String = String.Empty
    ''' <summary>
    ''' Set True as soon as internDecodeItemList starts, whatever the outcome; only the RawData
    ''' setter clears it, and only when the stored text changes.
    ''' </summary>
    Private _IsDecoded As Boolean = False
    Private _CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("de-DE")
    ''' <summary>
    ''' Trimmed Base64 text read by the parameterless DecodeItemList.
    ''' </summary>
    Private _RawData As String = String.Empty


#Region "PROPERTIES"
    Public ReadOnly Property VehicleID As String
        Get
            ' Nothing here means tag A0 was absent or no decode has run since construction.
            If _tlvA0 Is Nothing Then Return String.Empty

            Return _tlvA0.AsciiVal
        End Get
    End Property

    Public ReadOnly Property DriverID As String
        Get
            If _tlvA1 Is Nothing Then Return String.Empty

            Return _tlvA1.AsciiVal
        End Get
    End Property

    Public ReadOnly Property TotalKm As Decimal
        Get
            If _tlvA5 Is Nothing Then Return -1

            ' Meters to kilometers, keeping the fraction. For example, 123456 gives
            ' 123.456 km. A missing tag returns -1.
            Return CDec(_tlvA5.IntValue) / 1000D
        End Get
    End Property

    Public ReadOnly Property OccupiedKm As Decimal
        Get
            If _tlvA6 Is Nothing Then Return -1

            Return CDec(_tlvA6.IntValue) / 1000D
        End Get
    End Property

    Public ReadOnly Property Hirerings As UInteger
        Get
            ' UInteger.MaxValue marks a missing hire count, since the unsigned result cannot carry
            ' -1.
            If _tlvA7 Is Nothing Then Return UInteger.MaxValue

            Return _tlvA7.IntValue
        End Get
    End Property

    Public ReadOnly Property Supplements As Decimal
        Get
            ' Returns the BCD value as decoded, without the division by 1000 used for the
            ' distances; -1 marks a missing tag.
            If _tlvA8 Is Nothing Then Return -1

            Return _tlvA8.DecValue
        End Get
    End Property

    Public ReadOnly Property StartDate As DateTime
        Get
            ' Either tag missing gives 1900-01-01, while a value that cannot be parsed gives
            ' DateTime.MinValue, so callers can tell the two cases apart.
            If _tlvAD Is Nothing Or _tlvAE Is Nothing Then Return New DateTime(1900, 1, 1)
            Dim sDate As String
            Dim sTime As String

            Try
                ' The date tag's digits are read as yyyyMMdd and the time tag's as HHmm. A string
                ' that is too short, or an out-of-range month or hour, makes Substring or the
                ' DateTime constructor throw, which ends in MinValue below.
                sDate = _tlvAD.DecValue.ToString()
                sTime = _tlvAE.DecValue.ToString()
                ' Restores leading zeros the numeric value drops: 930 becomes "0930", giving
                ' 09:30, and 5 becomes "0005", giving 00:05.
                If sTime.Length < 4 Then sTime = sTime.PadLeft(4, "0")

                Return New DateTime(Integer.Parse(sDate.Substring(0, 4)), Integer.Parse(sDate.Substring(4, 2)), Integer.Parse(sDate.Substring(6, 2)), Integer.Parse(sTime.Substring(0, 2)), Short.Parse(sTime.Substring(2, 2)), 0)
            Catch ex As Exception
                'Invalid DateTime format
            End Try

            Return DateTime.MinValue
        End Get
    End Property


    Public ReadOnly Property StartDay As DateTime
        Get
            ' Needs both tags present even though only the date tag is read, giving the same
            ' sentinels as StartDate.
            If _tlvAD Is Nothing Or _tlvAE Is Nothing Then Return New DateTime(1900, 1, 1)
            Dim sDate As String

            Try
                ' Only the first eight digits count, read as year, month and day, and the time of
                ' day stays midnight.
                sDate = _tlvAD.DecValue.ToString()

                Return New DateTime(Integer.Parse(sDate.Substring(0, 4)), Integer.Parse(sDate.Substring(4, 2)), Integer.Parse(sDate.Substring(6, 2)))
            Catch ex As Exception
                'Invalid DateTime format
            End Try

            Return DateTime.MinValue
        End Get
    End Property


    Public ReadOnly Property StartTime As DateTime
        Get
            ' Same sentinels as StartDate; the clock time is placed on 1900-01-01, so only its
            ' hour and minute carry meaning.
            If _tlvAD Is Nothing Or _tlvAE Is Nothing Then Return New DateTime(1900, 1, 1)

            Dim sTime As String

            Try
                sTime = _tlvAE.DecValue.ToString()
                If sTime.Length < 4 Then sTime = sTime.PadLeft(4, "0")

                ' With a time value longer than four digits, only the first four are used; for
                ' example, 12345 gives 12:34.
                Return New DateTime(1900, 1, 1, Integer.Parse(sTime.Substring(0, 2)), Short.Parse(sTime.Substring(2, 2)), 0)
            Catch ex As Exception
                'Invalid DateTime format
            End Try

            Return DateTime.MinValue
        End Get
    End Property

    Public ReadOnly Property IsShiftStart As Boolean
        Get
            ' True only when both the start-date and start-time tags are absent. With just one of
            ' them present it is False, and internDecodeItemList reports the missing one by name.
            Return (_tlvAD Is Nothing And _tlvAE Is Nothing)
        End Get
    End Property

    Public Property RawData As String
        Get
            Return _RawData
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim.
            ' Setting the same trimmed text again keeps the decoded state, while new text marks
            ' the object undecoded without decoding it.
            If Not _RawData.Equals((String.Empty & value).Trim()) Then
                _IsDecoded = False
                _RawData = (String.Empty & value).Trim()
            End If
        End Set
    End Property

    Public ReadOnly Property IsDecoded As Boolean
        Get
            Return _IsDecoded
        End Get
    End Property

    Public ReadOnly Property ErrMsgs As String
        Get
            ' Until some call has reached internDecodeItemList, this returns a fixed hint instead
            ' of the stored text. Messages from the early returns in the public DecodeItemList
            ' overloads therefore show only if an earlier decode already set _IsDecoded.
            If _IsDecoded Then
                If String.IsNullOrEmpty(_ErrMsgs) Then
                    Return "No errors found... :-))"
                Else
                    Return _ErrMsgs
                End If
            Else
                Return "Please run decoding before checking errors!"
            End If
        End Get
    End Property


#End Region ' PROPERTIES

    ' --- properties for analysis data --- begin
    Public ReadOnly Property TagA0 As IxlaLinAscii
        Get
            ' The tag properties hand out the decoded objects themselves, or Nothing for an absent
            ' tag. This includes A9, which has no converting property above.
            Return _tlvA0
        End Get
    End Property

    Public ReadOnly Property TagA1 As IxlaLinAscii
        Get
            Return _tlvA1
        End Get
    End Property

    Public ReadOnly Property TagA5 As IxlaLinInteger
        Get
            Return _tlvA5
        End Get
    End Property

    Public ReadOnly Property TagA6 As IxlaLinInteger
        Get
            Return _tlvA6
        End Get
    End Property

    Public ReadOnly Property TagA7 As IxlaLinInteger
        Get
            Return _tlvA7
        End Get
    End Property

    Public ReadOnly Property TagA8 As IxlaLinBcdSigned
        Get
            Return _tlvA8
        End Get
    End Property

    Public ReadOnly Property TagA9 As IxlaLinBcdSigned
        Get
            Return _tlvA9
        End Get
    End Property

    Public ReadOnly Property TagAD As IxlaLinBcdUnsigned
        Get
            Return _tlvAD
        End Get
    End Property

    Public ReadOnly Property TagAE As IxlaLinBcdUnsigned
        Get
            Return _tlvAE
        End Get
    End Property
    ' --- properties for analysis data --- end



#Region "DECODE"

    ''' <summary>Decode XML-String of item-list or Base64-encoded String (with tim-stype TLV coded bytes)</summary>
    ''' <param name="Data">XML- or Base64-String</param>
    ''' <param name="IsXML">True if XML or false if Base64</param>
    ''' <returns>True if List decoded with no errors</returns>
    Public Function DecodeItemList(ByVal Data As String, ByVal IsXML As Boolean) As Boolean

        Dim sDataStr As String = String.Empty
        Dim byRawData As Byte()

        ' In XML mode the item list is the Base64 text the analyser extracts; otherwise Data
        ' itself is taken as Base64.
        If IsXML Then
            ' XML-String extraction
            Dim xmlAna As New quavitoXmlAnalyst

            If xmlAna.AnalizeData(Data) Then
                sDataStr = xmlAna.ItemList
                ' Decoding stops after this message. An empty string would decode to zero
                ' bytes, and then the missing-tag checks would fail.
                If String.IsNullOrEmpty(sDataStr) Then
                    _ErrMsgs = "ERROR: NO ITEMDATA FOUND IN XML-STRING!" & vbCrLf & vbCrLf
                    Return False
                End If
            Else
                _ErrMsgs = "ERROR: CAN'T ANALYSE XML-DATA!" & vbCrLf & vbCrLf
                ' Returning here leaves the fields from any earlier decode in place, because Reset
                ' only runs inside internDecodeItemList.
                Return False
            End If

        Else
            sDataStr = Data
        End If

        ' convert base64-string to bytes array
        Try
            ' Nothing or malformed Base64 throws here and becomes a message. An empty string
            ' yields zero bytes and continues, failing later only on the missing-tag checks.
            byRawData = Convert.FromBase64String(sDataStr)
        Catch vEx As Exception
            _ErrMsgs = "ERROR DECODING INTERNAL BASE64-DATA: " & vEx.Message & vbCrLf & vbCrLf
            Return False
        End Try

        Return internDecodeItemList(byRawData)
    End Function

    ''' <summary>Decode Tim-type encoded Byte-Array of item-list</summary>
    ''' <param name="Data">Byte-Array with tim-style Tlv coding</param>
    ''' <returns>True if List decoded with no errors</returns>
    Public Function DecodeItemList(ByVal Data As Byte()) As Boolean

        ' Nothing and empty arrays are rejected up front, so no earlier decoded fields are cleared
        ' by such a call.
        If Data Is Nothing Then
            _ErrMsgs = "ERROR: NO DATA PASSED!" & vbCrLf & vbCrLf
            Return False
        ElseIf Data.Length = 0 Then
            _ErrMsgs = "ERROR: NO DATA PASSED!" & vbCrLf & vbCrLf
            Return False
        End If

        Return internDecodeItemList(Data)
    End Function

    ''' <summary>Decode Tim-style Tlv coded bytes of item-list from the Base64-String in _RawData</summary>
    ''' <returns>True if List decoded with no errors</returns>
    Public Function DecodeItemList() As Boolean
        Dim byRawData As Byte()

        ' Decodes the text stored through RawData, which decoding never changes.
        If String.IsNullOrEmpty(_RawData) Then
            _ErrMsgs = "ERROR: NO INTERNAL DATA AVAILABLE!" & vbCrLf & vbCrLf
            Return False
        End If

        ' convert base64-string to bytes array
        Try
            byRawData = Convert.FromBase64String(_RawData)
        Catch vEx As Exception
            _ErrMsgs = "ERROR DECODING INTERNAL BASE64-DATA: " & vEx.Message & vbCrLf & vbCrLf
            Return False
        End Try

        Return internDecodeItemList(byRawData)
    End Function


    ''' <summary>
    ''' Returns True only if every record decodes, no known tag repeats and all nine tags are
    ''' present. Zero-valued IDs and unknown tags add messages but leave the result True.
    ''' </summary>
    Private Function internDecodeItemList(ByVal Data As Byte()) As Boolean
        Dim bRet As Boolean = True
        Dim i As Integer

        ' Set before any parsing, so ErrMsgs shows the messages gathered below even when this call
        ' fails.
        _IsDecoded = True

        ' One counter per known tag: indices 0 to 8 stand for A0, A1, A5, A6, A7, A8, A9, AD and
        ' AE, matching the repeat report below.
        Dim ia(8) As Integer
        Dim pos As Integer = 0
        Dim len As Integer = 0
        Dim buf As Byte() = Nothing

        Try
            ' Clears the fields and _ErrMsgs from any earlier decode, so tags absent now are
            ' reported missing rather than kept from the last data.
            Me.Reset()

            ' Runs while at least a tag byte and a length byte remain, because pos must stay below
            ' the last index. A single trailing byte is ignored, and an empty array skips the loop
            ' entirely.
            Do While pos < Data.GetUpperBound(0)
                ' get current length
                len = Data(pos + 1)

                ' fill local buffer
                ReDim buf(len + 1)
                ' buf holds len + 2 bytes, the whole record including tag and length, and that is
                ' what FromTLV receives. For a record with length 3 at pos 0, bytes 0 to 4 are
                ' copied and pos moves to 5. A length running past the array end makes Array.Copy
                ' throw, which is caught by the outer handler.
                Array.Copy(Data, pos, buf, 0, len + 2)

                ' decode current Item-List Value
                Try
                    Select Case Data(pos)
                        Case &HA0 'A0
                            ' vehicle-ID  (tim: string)
                            _TimDecodeResult = 1321
                            ' A repeated tag replaces the earlier object, so the last occurrence
                            ' wins; the counter lets the check after the loop flag the repeat.
                            ia(0) += 1
                            _tlvA0 = New IxlaLinAscii
                            _tlvA0.FromTLV(buf)

                        Case &HA1 'A1
                            ' driver-ID  (tim: string)
                            _TimDecodeResult = 1322
                            ia(1) += 1
                            _tlvA1 = New IxlaLinAscii
                            _tlvA1.FromTLV(buf)

                        Case &HA5 'A5
                            ' total-km  (tim: int)
                            _TimDecodeResult = 1323
                            ia(2) += 1
                            _tlvA5 = New IxlaLinInteger
                            _tlvA5.FromTLV(buf)

                        Case &HA6 'A6
                            ' occupied km  (tim: int)
                            _TimDecodeResult = 1324
                            ia(3) += 1
                            _tlvA6 = New IxlaLinInteger
                            _tlvA6.FromTLV(buf)

                        Case &HA7 'A7
                            ' hire-rings  (tim: int)
                            _TimDecodeResult = 1325
                            ia(4) += 1
                            _tlvA7 = New IxlaLinInteger
                            _tlvA7.FromTLV(buf)

                        Case &HA8 'A8
                            ' supplements in euro  (tim: bcd)
                            _TimDecodeResult = 1326
                            ia(5) += 1
                            _tlvA8 = New IxlaLinBcdSigned
                            _tlvA8.FromTLV(buf)

                        Case &HA9 'A9
                            ' total turnover in euro  (tim: bcd)
                            _TimDecodeResult = 1327
                            ia(6) += 1
                            _tlvA9 = New IxlaLinBcdSigned
                            _tlvA9.FromTLV(buf)

                        Case &HAD 'AD
                            ' shift start date  (tim: bcd)
                            _TimDecodeResult = 1328
                            ia(7) += 1
                            _tlvAD = New IxlaLinBcdUnsigned
                            _tlvAD.FromTLV(buf)

                        Case &HAE 'AE
                            ' shift start time  (tim: bcd)
                            _TimDecodeResult = 1329
                            ia(8) += 1
                            _tlvAE = New IxlaLinBcdUnsigned
                            _tlvAE.FromTLV(buf)

                        Case Else
                            ' An unknown tag is reported and then skipped by its length like any
                            ' other record, and it does not make the result False.
                            _ErrMsgs &= "FAILURE AT DECODING! UNKNOWN TAG: " & Data(pos).ToString("X2") & vbCrLf & vbCrLf
                    End Select
                    ' Reached only after the tag's FromTLV returned, so a throw leaves the code of
                    ' the failing tag for the handler below.
                    _TimDecodeResult = 0

                Catch ex As Exception
                    ' Any failure inside a record stops decoding at once and skips the repeat and
                    ' missing-tag checks. Code 0 means no tag-specific step had started.
                    Select Case _TimDecodeResult
                        Case 0
                            _ErrMsgs &= "ERROR AT BEGIN OF DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1321
                            _ErrMsgs &= "ERROR AT VEHICLE-ID DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1322
                            _ErrMsgs &= "ERROR AT DRIVER-ID DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1323
                            _ErrMsgs &= "ERROR AT TOTAL-KM DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1324
                            _ErrMsgs &= "ERROR AT OCCUPIED-KM DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1325
                            _ErrMsgs &= "ERROR AT HIRERING DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1326
                            _ErrMsgs &= "ERROR AT SUPPLEMENTS DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1327
                            _ErrMsgs &= "ERROR AT TOTAL-TURNOVER DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1328
                            _ErrMsgs &= "ERROR AT START-DATE DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                        Case 1329
                            _ErrMsgs &= "ERROR AT START-TIME DECODING (WILL CAUSE ABBORT!): " & ex.Message & vbCrLf & vbCrLf
                    End Select
                    Return False
                End Try

                pos += len + 2
            Loop

            ' check, if tags appear too frequently
            For i = 0 To ia.GetUpperBound(0)
                If (ia(i)) > 1 Then
                    bRet = False
                    Select Case i
                        Case 0
                            _ErrMsgs &= "Failure: Vehicle-ID-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 1
                            _ErrMsgs &= "Failure: Driver-ID-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 2
                            _ErrMsgs &= "Failure: Total-km-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 3
                            _ErrMsgs &= "Failure: Occupied-km-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 4
                            _ErrMsgs &= "Failure: Hirerings-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 5
                            _ErrMsgs &= "Failure: Supplemts-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 6
                            _ErrMsgs &= "Failure: Total-turnover-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 7
                            _ErrMsgs &= "Failure: Startdate-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf
                        Case 8
                            _ErrMsgs &= "Failure: Starttime-tag appears " & ia(i).ToString & " in dataset" & vbCrLf & vbCrLf

                    End Select
                End If
            Next

            ' check essential tags
            Try

                If _tlvA0 Is Nothing Then
                    _ErrMsgs += "Failure: Vehicle-ID-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                Else
                    Dim vchk As UInt32 = 0
                    ' Only an ID that parses as an unsigned number is checked. A value such as all
                    ' zero digits adds a message but does not set bRet False, and non-numeric IDs
                    ' pass without this check.
                    If UInt32.TryParse(_tlvA0.AsciiVal, vchk) Then
                        If vchk = 0 Then
                            _ErrMsgs += "Failure at Vehicle-ID-tag: Zero-characters, respresenting a numeric zero value, may be allowed by Tim-spec but not by WELTENOR-SPECIFICATION" & vbCrLf & vbCrLf
                        End If
                    End If
                End If

                If _tlvA1 Is Nothing Then
                    _ErrMsgs += "Failure: Driver-ID-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                Else
                    Dim vchk As UInt32 = 0
                    If UInt32.TryParse(_tlvA1.AsciiVal, vchk) Then
                        If vchk = 0 Then
                            _ErrMsgs += "Failure at Driver-ID-tag: Zero-characters, respresenting a numeric zero value, may be allowed by Tim-spec but not by WELTENOR-SPECIFICATION" & vbCrLf & vbCrLf
                        End If
                    End If
                End If

                If _tlvA5 Is Nothing Then
                    _ErrMsgs += "Failure: Total-km-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                End If

                If _tlvA6 Is Nothing Then
                    _ErrMsgs += "Failure: Occupied-km-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                End If

                If _tlvA7 Is Nothing Then
                    _ErrMsgs += "Failure: Hirerings-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                End If

                If _tlvA8 Is Nothing Then
                    _ErrMsgs += "Failure: Supplemts-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                End If

                If _tlvA9 Is Nothing Then
                    _ErrMsgs += "Failure: Total-turnover-tag is missing" & vbCrLf & vbCrLf
                    bRet = False
                End If

                ' Both shift-start tags absent, the IsShiftStart case, fails the decode without
                ' any message. When only one of them is missing, it is reported by name.
                If _tlvAD Is Nothing And _tlvAE Is Nothing Then
                    ' both are missing
                    bRet = False
                Else
                    If _tlvAD Is Nothing Then
                        _ErrMsgs += "Failure: Startdate-tag is missing" & vbCrLf & vbCrLf
                        bRet = False
                    End If

                    If _tlvAE Is Nothing Then
                        _ErrMsgs += "Failure: Starttime-tag is missing" & vbCrLf & vbCrLf
                        bRet = False
                    End If
                End If


            Catch ex As Exception
                _ErrMsgs &= "ERROR AT ITEMLIST-MISSING-CHECK" & ex.Message & vbCrLf & vbCrLf
                Return False
            End Try

        Catch vEx As Exception
            ' Reached when a record's length runs past the data, among other cases; the checks
            ' after the loop are then skipped and the result is False.
            _ErrMsgs &= "ERROR AT ITEMLIST-DECODING" & vEx.Message & vbCrLf & vbCrLf
            bRet = False
        End Try

        Return bRet

    End Function


    ''' <summary>
    ''' Leaves _IsDecoded and _RawData untouched, clearing only the decoded tag objects, the failure
    ''' code and the messages.
    ''' </summary>
    Private Sub Reset()
        _tlvA0 = Nothing
        _tlvA1 = Nothing
        _tlvA5 = Nothing
        _tlvA6 = Nothing
        _tlvA7 = Nothing
        _tlvA8 = Nothing
        _tlvA9 = Nothing
        _tlvAD = Nothing
        _tlvAE = Nothing
        _TimDecodeResult = 0
        _ErrMsgs = String.Empty

    End Sub


#End Region ' DECODE


End Class
