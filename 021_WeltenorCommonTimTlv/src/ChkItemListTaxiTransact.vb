''' <summary>
''' ChkItemListTaxiTransact decodes Taxi-Transaction itemlist data
'''   <para>ChkItemListTaxiTransact supports two methods of decoding:</para>
''' <example>1. Data are transported using XML
''' <code>ChkTaxiTransact.DecodeItemList(InputStrig, True)</code>
''' 2. Data are transported as a hex-string (base64)
'''<code>ChkTaxiTransact.DecodeItemList(HexValueAsString, False)</code></example>
''' <para>Internal Records after decoding</para>
''' <list type="unordered">
''' <item>StartDate (date the loan begins)</item>
''' <item>StartTime (time the loan begins)</item>
''' <item>Price (the sum total of the loan. example: 23.50. A negative value indicates a credit)</item>
''' <item>PriceIndex (1=19% tax,2=7% tax,3=no tax,4=0% tax,5=invalid for Taxi, 6=invalid for Taxi)</item>
''' <item>OccupiedKM (the actual return value)</item>
''' <item>TotalEventKM (in taxis this is always 0)</item>
''' </list>
''' </summary>
''' <remarks></remarks>
''' <history>
''' 09.08.2008 Created
''' </history>
''' <source>H:\TAKELIST_20070904_v1_3_3.pdf
''' </source>
Public Class ChkItemListTaxiTransact
    ''' <summary>
    ''' BD and BE hold the start date and start time as BCD digits. Both must be present for
    ''' StartDate, StartDay and StartTime to parse anything.
    ''' </summary>
    Private _tlvBD As IxlaLinBcdUnsigned = Nothing
    Private _tlvBE As IxlaLinBcdUnsigned = Nothing
    ''' <summary>
    ''' Holds whichever price container B1..B6 was decoded last. _PrcInd gives its number 1..6, or 0
    ''' when none was decoded.
    ''' </summary>
    Private _tlvPrc As IxlaLinBcdSigned = Nothing
    Private _PrcInd As Integer = 0
    Private _tlvB0 As IxlaLinInteger = Nothing
    ''' <summary>
    ''' Set to a code 1333..1342 while one record is decoded, so the Catch in internDecodeItemList
    ''' can name the tag that failed. It is 0 between records.
    ''' </summary>
    Private _TimDecodeResult As Integer
    Private _ErrMsgs As String = String.Empty
    ''' <summary>
    ''' Set True at the start of every internDecodeItemList run, whatever the outcome. RawData
    ''' resets it to False only when the text actually changes.
    ''' </summary>
    Private _IsDecoded As Boolean = False
    Private _CI As System.Globalization.CultureInfo = _
          System.Globalization.CultureInfo.GetCultureInfo("de-DE")
    Private _RawData As String = String.Empty

    ''' <summary>
    ''' Gets the price represented by the defined container sign type which
    ''' determines the sign of the price (e.g. Price-Container-2 is negative
    ''' which means the ticket was written after changing the fare)
    ''' </summary>
    ''' <value></value>
    ''' <returns>Decimal value</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property Price() As Decimal
        Get
            If Me._tlvPrc Is Nothing Then
                ' -1 means no price container was decoded.
                Return -1
            Else
                Return Me._tlvPrc.DecValue
            End If
        End Get
    End Property

    ''' <summary>
    '''  Gets the number of the price container
    ''' </summary>
    ''' <value></value>
    ''' <returns>an integer value (1..6) representing the container (B1 .. B6)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property PriceIndex() As Integer
        Get
            Return Me._PrcInd
        End Get
    End Property

    ''' <summary>
    ''' Gets the kilometers of an taxi transaction type
    ''' </summary>
    ''' <value></value>
    ''' <returns>kilometers as decimal value</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property OccupiedKM() As Decimal
        Get
            If Me._tlvB0 Is Nothing Then
                ' -1 means no B0 tag was decoded.
                Return -1
            Else
                ' Meters to kilometers, keeping the fraction. Example: a B0 value of 12345 gives 12.345.
                Return CDec(Me._tlvB0.IntValue) / 1000D
            End If
        End Get
    End Property

    ''' <summary>
    '''Gets the total event kilometers (only for travelling ticket in Taxi-Transaction always = 0.000)
    ''' </summary>
    ''' <value></value>
    ''' <returns>kilometers (only for travelling ticket in Taxi-Transaction always = 0.000)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property TotalEventKM() As Decimal
        Get
            ' Fixed at zero; no tag is read for it.
            Return 0.0
        End Get
    End Property

    ''' <summary>
    ''' Gets the start-date  of an time object
    ''' </summary>
    ''' <value></value>
    ''' <returns>date value (incl. time = 00:00:00)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property StartDate() As Date
        Get
            ' Both tags are required. A missing one yields 1900-01-01 instead of an exception.
            If Me._tlvBD Is Nothing Or Me._tlvBE Is Nothing Then
                Return New Date(1900, 1, 1)
            Else
                Dim sD As String
                Dim sT As String
                Try
                    sD = Me._tlvBD.DecValue.ToString()
                    sT = Me._tlvBE.DecValue.ToString()
                    ' The time digits are treated as HHmm. Short values are left-padded, so 930
                    ' becomes "0930", which is 09:30.
                    If sT.Length < 4 Then
                        sT = sT.PadLeft(4, "0"c)
                    End If
                    ' The date digits are parsed as yyyyMMdd. A parse or range failure falls into
                    ' the empty Catch, and the getter then returns Date's default value
                    ' (01.01.0001), not 1900-01-01.
                    Dim d As New Date(Integer.Parse(sD.Substring(0, 4)),
                                       Integer.Parse(sD.Substring(4, 2)),
                                       Integer.Parse(sD.Substring(6, 2)),
                                       Integer.Parse(sT.Substring(0, 2)),
                                       Short.Parse(sT.Substring(2, 2)), 0)
                    Return d
                Catch ex As Exception
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the start-day of an time object
    ''' </summary>
    ''' <value></value>
    ''' <returns>date value (without time = 00:00:00)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property StartDay() As Date
        Get
            ' BE is required here too, even though only BD is read.
            If Me._tlvBD Is Nothing Or Me._tlvBE Is Nothing Then
                Return New Date(1900, 1, 1)
            Else
                Dim sD As String
                Try
                    sD = Me._tlvBD.DecValue.ToString()
                    Return New Date(Integer.Parse(sD.Substring(0, 4)),
                                       Integer.Parse(sD.Substring(4, 2)),
                                       Integer.Parse(sD.Substring(6, 2)))
                Catch ex As Exception
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the start-time of an time object
    ''' </summary>
    ''' <value></value>
    ''' <returns>date value (dummy date 01.01.1900 !)</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property StartTime() As Date
        Get
            ' A missing tag gives 1900-01-01 00:00, the same as a start at midnight on the dummy
            ' date.
            If Me._tlvBD Is Nothing Or Me._tlvBE Is Nothing Then
                Return New Date(1900, 1, 1)
            Else
                Dim sT As String
                Try
                    sT = Me._tlvBE.DecValue.ToString()
                    If sT.Length < 4 Then
                        sT = sT.PadLeft(4, "0"c)
                    End If
                    ' The date part is always the dummy 1900-01-01; only hour and minute carry
                    ' data.
                    Return New Date(1900, 1, 1, Integer.Parse(sT.Substring(0, 2)),
                                       Short.Parse(sT.Substring(2, 2)), 0)
                Catch ex As Exception
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' stores the rawdata for after decoding read-only purposes
    ''' </summary>
    ''' <value></value>
    ''' <returns>returns the last setted raw data</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public Property RawData() As String
        Get
            Return Me._RawData
        End Get
        Set(ByVal Value As String)
            ' Input is trimmed and Nothing becomes empty before the comparison. Setting the same
            ' text again keeps IsDecoded as it is.
            If Me._RawData.Equals((String.Empty & Value).Trim()) = False Then
                Me._IsDecoded = False
                Me._RawData = (String.Empty & Value).Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets if the dataset has been decoded successfully 
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if data has been decoded, False if not</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property IsDecoded() As Boolean
        Get
            Return Me._IsDecoded
        End Get
    End Property

    ''' <summary>
    ''' Gets error messages from decoding process if any exist
    ''' </summary>
    ''' <value></value>
    ''' <returns>suitable message or string.empty if scessfully decoded</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property ErrMsgs() As String
        Get
            ' Never returns an empty string. Callers must check IsDecoded and the decode result
            ' instead of testing for empty.
            If Me._IsDecoded Then
                If String.IsNullOrEmpty(Me._ErrMsgs) Then
                    Return "No errors found... :-))"
                Else
                    Return Me._ErrMsgs
                End If
            Else
                Return "Please run decoding before checking errors!"
            End If
        End Get
    End Property

    ''' <summary>
    ''' gets minimized TLV object for Tag B0
    ''' </summary>
    ''' <value></value>
    ''' <returns>IxlaLinInteger - object for B0 or Nothing</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property TagB0() As IxlaLinInteger
        Get
            Return Me._tlvB0
        End Get
    End Property

    ''' <summary>
    ''' gets minimized TLV object for Price value
    ''' </summary>
    ''' <value></value>
    ''' <returns>IxlaLinBcdSigned - object for container or Nothing</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property TagPrice() As IxlaLinBcdSigned
        Get
            Return Me._tlvPrc
        End Get
    End Property

    ''' <summary>
    ''' gets minimized TLV object for Tag BD
    ''' </summary>
    ''' <value></value>
    ''' <returns>IxlaLinBcdUnsigned - object for BD or Nothing</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property TagBD() As IxlaLinBcdUnsigned
        Get
            Return Me._tlvBD
        End Get
    End Property

    ''' <summary>
    ''' gets minimized TLV object for Tag BE
    ''' </summary>
    ''' <value></value>
    ''' <returns>IxlaLinBcdUnsigned - object for BE or Nothing</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public ReadOnly Property TagBE() As IxlaLinBcdUnsigned
        Get
            Return Me._tlvBE
        End Get
    End Property

    ''' <summary>
    ''' Decodes an itemlist for Taxi Transaction
    ''' <returns>True for success. False for fail</returns>
    ''' </summary>
    ''' <param name="Data">input string for decoding (XML-Data or Base64 encoded data)</param>
    ''' <param name="IsXML">True for Data is XML, False for data is base64 encoded value</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public Function DecodeItemList(ByVal Data As String, ByVal IsXML As Boolean) As Boolean
        Dim sBase64 As String = String.Empty
        If IsXML Then
            Dim ClsXml As New quavitoXmlAnalyst
            If ClsXml.AnalizeData(Data) Then
                sBase64 = ClsXml.ItemList
                If String.IsNullOrEmpty(sBase64) Then
                    Me._ErrMsgs = "ERROR: NO ITEMDATA FOUND IN XML-STRING!" & vbNewLine & vbNewLine
                    Return False
                End If
            Else
                Me._ErrMsgs = "ERROR: CAN'T ANALYSE XML-DATA!" & vbNewLine & vbNewLine
                Return False
            End If
        Else
            ' Data is taken as base64 text directly. Nothing makes FromBase64String throw, and
            ' that is handled below.
            sBase64 = Data
        End If
        Dim iData() As Byte
        Try
            ' Invalid base64 throws FormatException. An empty string decodes to zero bytes.
            iData = Convert.FromBase64String(sBase64)
        Catch ex As Exception
            _ErrMsgs = "ERROR DECODING INTERNAL BASE64-DATA: " & ex.Message & vbNewLine & vbNewLine
            Return False
        End Try
        Return Me.internDecodeItemList(iData)

    End Function

    ''' <summary>
    ''' Decodes an itemlist for Taxi Transaction
    ''' <returns>True for success. False for fail</returns>
    ''' </summary>
    ''' <param name="Data">byte array of TIM-data</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public Function DecodeItemList(ByVal Data() As Byte) As Boolean
        ' Rejected before internDecodeItemList runs, so tags and IsDecoded from an earlier decode
        ' stay as they were.
        If Data Is Nothing Then
            Me._ErrMsgs = "ERROR: NO DATA PASSED!" & vbNewLine & vbNewLine
            Return False
        ElseIf Data.Length = 0 Then
            Me._ErrMsgs = "ERROR: NO DATA PASSED!" & vbNewLine & vbNewLine
            Return False
        End If

        Return Me.internDecodeItemList(Data)

    End Function

    ''' <summary>
    ''' Decodes an itemlist for Taxi Transaction
    ''' <returns>True for success. False for fail</returns>
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Public Function DecodeItemList() As Boolean
        ' Same early exit: earlier decoded state is left unchanged.
        If String.IsNullOrEmpty(Me._RawData) Then
            Me._ErrMsgs = "ERROR: NO INTERNAL DATA AVAILABLE!" & vbNewLine & vbNewLine
            Return False
        End If
        Dim iData() As Byte
        Try
            iData = Convert.FromBase64String(Me._RawData)
        Catch ex As Exception
            Me._ErrMsgs = "ERROR DECODING INTERNAL BASE64-DATA: " & ex.Message _
                           & vbNewLine & vbNewLine
            Return False
        End Try
        Return Me.internDecodeItemList(iData)
    End Function

    ''' <summary>
    ''' Decodes an itemlist for Taxi Transaction
    ''' <returns>True for success. False for fail</returns> 
    ''' </summary>
    ''' <param name="Data">byte array of TIM-data</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 09.08.2008 Created
    ''' </history>
    Private Function internDecodeItemList(ByVal Data() As Byte) As Boolean
        Dim i As Integer
        Dim iPos As Integer = 0
        Dim iLen As Integer = 0
        Dim bWork() As Byte = Nothing
        Dim iResult As Boolean = True
        ' One counter per tag: index 0 BD, 1 BE, 2 B0, 3..8 containers B1..B6.
        Dim iCnt(8) As Integer

        ' IsDecoded is set first, then Reset clears tags and messages. Nothing from a previous run
        ' survives, and all messages after this point are appended.
        Me._IsDecoded = True
        Me.Reset()
        Try
            Me._TimDecodeResult = 0
            ' iMax is the last index, so the loop stops while at least two bytes (tag and length)
            ' remain. A single trailing byte is never read as a record.
            Dim iMax As Integer = Data.GetUpperBound(0)
            Do While iPos < iMax
                ' Each record is tag, length, value. Example: BD 03 xx xx xx has iLen 3, bWork
                ' holds 5 bytes, and iPos then advances by 5.
                iLen = CInt(Data(iPos + 1))
                ReDim bWork(iLen + 1)

                ' A length that runs past the end makes Array.Copy throw outside the inner Try.
                ' The outer Catch then reports it, and the duplicate and missing checks are
                ' skipped.
                Array.Copy(Data, iPos, bWork, 0, iLen + 2)
                Try
                    Select Case Data(iPos)
                        Case TimTags.QUAVITO_TAG_BD
                            Me._TimDecodeResult = 1333
                            iCnt(0) += 1
                            Me._tlvBD = New IxlaLinBcdUnsigned
                            ' FromTLV records its own failures in LastExcption instead of
                            ' throwing, so a malformed value does not reach the Catch below.
                            Me._tlvBD.FromTLV(bWork)
                        Case TimTags.QUAVITO_TAG_BE
                            Me._TimDecodeResult = 1334
                            iCnt(1) += 1
                            Me._tlvBE = New IxlaLinBcdUnsigned
                            Me._tlvBE.FromTLV(bWork)
                        Case TimTags.QUAVITO_TAG_B0
                            Me._TimDecodeResult = 1335
                            iCnt(2) += 1
                            Me._tlvB0 = New IxlaLinInteger
                            Me._tlvB0.FromTLV(bWork)
                        Case TimTags.QUAVITO_TAG_B1
                            Me._TimDecodeResult = 1336
                            iCnt(3) += 1
                            Me._tlvPrc = New IxlaLinBcdSigned
                            ' Each price container replaces _tlvPrc, so the last one in the data
                            ' decides Price and PriceIndex.
                            Me._tlvPrc.FromTLV(bWork)
                            Me._PrcInd = 1
                        Case TimTags.QUAVITO_TAG_B2
                            Me._TimDecodeResult = 1337
                            iCnt(4) += 1
                            Me._tlvPrc = New IxlaLinBcdSigned
                            Me._tlvPrc.FromTLV(bWork)
                            Me._PrcInd = 2
                        Case TimTags.QUAVITO_TAG_B3
                            Me._TimDecodeResult = 1338
                            iCnt(5) += 1
                            ' Container 3 makes the result False but is still decoded and stored,
                            ' as are 5 and 6.
                            Me._ErrMsgs &= "FAILURE! TURNOVER-CONTAINER 3 IS NOT ALLOWED IN THIS CONTEXT" _
                                          & vbNewLine & vbNewLine
                            iResult = False
                            Me._tlvPrc = New IxlaLinBcdSigned
                            Me._tlvPrc.FromTLV(bWork)
                            Me._PrcInd = 3
                        Case TimTags.QUAVITO_TAG_B4
                            iCnt(6) += 1
                            Me._TimDecodeResult = 1339
                            Me._tlvPrc = New IxlaLinBcdSigned
                            Me._tlvPrc.FromTLV(bWork)
                            Me._PrcInd = 4
                        Case TimTags.QUAVITO_TAG_B5
                            iCnt(7) += 1
                            Me._TimDecodeResult = 1340
                            Me._ErrMsgs &= "FAILURE! TURNOVER-CONTAINER 5 IS NOT ALLOWED IN THIS CONTEXT" _
                                          & vbNewLine & vbNewLine
                            iResult = False
                            Me._tlvPrc = New IxlaLinBcdSigned
                            Me._tlvPrc.FromTLV(bWork)
                            Me._PrcInd = 5
                        Case TimTags.QUAVITO_TAG_B6
                            iCnt(8) += 1
                            Me._TimDecodeResult = 1341
                            Me._ErrMsgs &= "FAILURE! TURNOVER-CONTAINER 6 IS NOT ALLOWED IN THIS CONTEXT" _
                                          & vbNewLine & vbNewLine
                            iResult = False
                            Me._tlvPrc = New IxlaLinBcdSigned
                            Me._tlvPrc.FromTLV(bWork)
                            Me._PrcInd = 6
                        ' An unknown tag makes the result False. Decoding goes on with the next
                        ' record, using that record's length byte to skip it.
                        Case Else
                            Me._TimDecodeResult = 1342
                            Me._ErrMsgs &= "FAILURE AT DECODING! UNKNOWN TAG: " _
                                                & Data(iPos).ToString("X2") _
                                                & vbNewLine & vbNewLine
                            iResult = False
                    End Select
                    ' Back to 0, so a failure in the next record is not reported under this tag.
                    Me._TimDecodeResult = 0
                Catch ex As Exception
                    ' The code set before the failing step picks the message naming the tag.
                    Select Case Me._TimDecodeResult
                        Case 0
                            Me._ErrMsgs &= "ERROR AT BEGIN OF DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                        Case 1333
                            Me._ErrMsgs &= "ERROR AT START-DATE DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                        Case 1334
                            Me._ErrMsgs &= "ERROR AT START-TIME DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                        Case 1335
                            Me._ErrMsgs &= "ERROR AT OCCUPIED-KM DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                        Case 1336
                            Me._ErrMsgs &= "ERROR AT PRICE-CONTAINER 1 (NOM. 19%) DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                            & vbNewLine & vbNewLine
                        Case 1337
                            Me._ErrMsgs &= "ERROR AT PRICE-CONTAINER 2 (NOM. 7%) DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                            & vbNewLine & vbNewLine
                        Case 1338
                            Me._ErrMsgs &= "ERROR AT PRICE-CONTAINER 3 (NOT ALLOWED!) DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                            & vbNewLine & vbNewLine
                        Case 1339
                            Me._ErrMsgs &= "ERROR AT PRICE-CONTAINER 4 (NOM. 0%) (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                        Case 1340
                            Me._ErrMsgs &= "ERROR AT PRICE-CONTAINER 5 (SPECIAL, NOT ALLOWED, 10.7%) DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                        Case 1341
                            Me._ErrMsgs &= "ERROR AT PRICE-CONTAINER 6 (SPECIAL, NOT ALLOWED, 5.5%) DECODING (WILL CAUSE ABBORT!): " & ex.Message _
                                                & vbNewLine & vbNewLine
                    End Select
                    iResult = False
                    ' Returns at once. Remaining records and the duplicate and missing checks are
                    ' skipped.
                    Return iResult
                End Try
                ' Moves past tag, length and value to the next tag byte.
                iPos += iLen + 2
            Loop

            ' A tag seen more than once makes the result False. Its last value is still kept.
            For i = 0 To iCnt.GetUpperBound(0)
                If iCnt(i) > 1 Then
                    iResult = False
                    Select Case i
                        Case 0
                            Me._ErrMsgs &= "Failure: Startdate-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 1
                            Me._ErrMsgs &= "Failure: Starttime-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 2
                            Me._ErrMsgs &= "Failure: Occupied-km-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 3
                            Me._ErrMsgs &= "Failure: Price-Container-1-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 4
                            Me._ErrMsgs &= "Failure: Price-Container-2-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 5
                            Me._ErrMsgs &= "Failure: Price-Container-3-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 6
                            Me._ErrMsgs &= "Failure: Price-Container-4-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 7
                            Me._ErrMsgs &= "Failure: Price-Container-5-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                        Case 8
                            Me._ErrMsgs &= "Failure: Price-Container-6-tag appears " & iCnt(i).ToString & " in dataset" & vbNewLine & vbNewLine
                    End Select
                End If
            Next
            If Me._TimDecodeResult < 201 Then
                Try
                    ' All four tags are required. Every missing one gets its own message, not just
                    ' the first.
                    If Me._tlvB0 Is Nothing Then
                        Me._ErrMsgs &= "Failure: Occupied-km-tag is missing" & vbNewLine & vbNewLine
                        iResult = False
                    End If
                    If Me._tlvPrc Is Nothing Then
                        Me._ErrMsgs &= "Failure: Valid-Price-tag is missing" & vbNewLine & vbNewLine
                        iResult = False
                    End If
                    If Me._tlvBD Is Nothing Then
                        Me._ErrMsgs &= "Failure: Startdate-tag is missing" & vbNewLine & vbNewLine
                        iResult = False
                    End If
                    If Me._tlvBE Is Nothing Then
                        Me._ErrMsgs &= "Failure: Starttime-tag is missing" & vbNewLine & vbNewLine
                        iResult = False
                    End If
                Catch ex As Exception
                    Me._ErrMsgs &= "ERROR AT ITEMLIST-MISSING-CHECK" & ex.Message _
                                        & vbNewLine & vbNewLine
                    iResult = False
                End Try
            End If
        Catch ex As Exception
            ' Messages collected before the exception are kept, and the result is False.
            Me._ErrMsgs &= "ERROR AT ITEMLIST-DECODING" & ex.Message _
                                & vbNewLine & vbNewLine
            iResult = False
        End Try

        Return iResult
    End Function

    ''' <summary>
    ''' Does not touch _IsDecoded or _RawData; the caller handles those.
    ''' </summary>
    Private Sub Reset()
        Me._tlvBD = Nothing
        Me._tlvBE = Nothing
        Me._tlvPrc = Nothing
        Me._PrcInd = 0
        Me._tlvB0 = Nothing
        Me._TimDecodeResult = 0
        Me._ErrMsgs = String.Empty
    End Sub


End Class
