' Splits text holding one or more concatenated XML records, each running from an "<?xml "
' declaration to a closing insika tag, reads each record's fields, and can write the records back
' as one XML document. QuavitoInsikaParser finds the record bounds and hands each slice to a new
' QuavitoInsikaItem. The item keeps the slice only if it starts and ends exactly on those bounds
' and quavitoXmlAnalyst parses it without an exception. quavitoXmlAnalyst walks the XML nodes,
' pairs each element name with the text that follows it, and copies matching values into its
' fields. Items then rebuild their own report or transaction element, and the parser wraps all of
' them under a single header and root.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml

''' <summary>
''' Holds the values read from one XML string. Every AnalizeData call first clears all fields, so an
''' instance reflects only the last string analysed, and DataIsValid and LastException tell how that
''' analysis went.
''' </summary>
Friend Class quavitoXmlAnalyst

    '======================================================================

    'WENN DATENSTRUKTUR VON INSIKA-DATEIEN GEÄNDERT WIRD, HIER SCHON MAL MITLESEN !!!
    'ACHTUNG: so oft wie möglich sämtliche Prüfungen auf das cTAGITEMLIST NUR klein- oder großschreiben. 

    Private Const cTAGITEMLIST As String = "ItemListEncoded"

    ''' <summary>
    ''' All tag constants are compared lowercased against lowercased element names, so their casing
    ''' here does not matter; the "itemListEncoded" written by QuavitoInsikaItem still matches
    ''' cTAGITEMLIST.
    ''' </summary>
    Private Const cTAGTRANS As String = "transactionEncoded"             'Transaktion
    Private Const cTAGTRANSREQ As String = "transactionRequest"
    Private Const cTAGTRANSRSP As String = "transactionResponse"

    Private Const cTAGREPRT As String = "reportEncoded"                  'Report
    Private Const cTAGRPRTREQ As String = "reportRequest"
    Private Const cTAGRPRTRSP As String = "reportResponse"

    ''' <summary>
    ''' Certificate, version, timVersion, tpId and tpIdNo are plain value tags: when a tag occurs
    ''' more than once, each later match overwrites the field, so the last one wins.
    ''' </summary>
    Private Const cTAGCERTIFICATE As String = "certificate"

    Private Const cTAGTIMVERSION As String = "timVersion"
    Private Const cTAGTPID As String = "tpId"
    Private Const cTAGTPIDNR As String = "tpIdNo"
    Private Const cTAGDOCVERSION As String = "version"

    '======================================================================
    Private _LastException As Exception

    Private _XSDdata As String = String.Empty
    Private _DocVersion As String = String.Empty
    Private _CertData As String = String.Empty
    Private _TimVersion As String = String.Empty
    Private _TpId As String = String.Empty
    ''' <summary>
    ''' -1 means either no tpIdNo was read or its text was not a valid Int32; ClearData and a failed
    ''' parse both restore it.
    ''' </summary>
    Private _TpIdNo As Int32 = -1

    ''' <summary>
    ''' Filled from the first attribute of the item-list element, which is captured when the element
    ''' opens but stored only once that element's text arrives.
    ''' </summary>
    Private _Profile As String = String.Empty
    Private _ItemList As String = String.Empty
    Private _Request As String = String.Empty
    Private _Response As String = String.Empty

    Private _IsTransaction As Boolean = False
    Private _IsReport As Boolean = False

    Private _DataIsValid As Boolean = False

    ''' <summary>
    ''' Keeps the raw input exactly as passed, including any text before the first "&lt;", for
    ''' ToString mode 2.
    ''' </summary>
    Private _names As String = String.Empty

    '======================================================================

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Analyses at once; because a constructor cannot return the Boolean, the outcome is only
    ''' visible through DataIsValid and LastException.
    ''' </summary>
    Public Sub New(ByVal XmLData As String)
        AnalizeData(XmLData)



    End Sub

    ''' <summary>
    ''' Stores the XSD text through the property first, so Nothing becomes an empty string, and then
    ''' runs the two-argument analysis.
    ''' </summary>
    Public Sub New(ByVal XmLData As String, ByVal xXSDdata As String)

        XSDdata = xXSDdata

        AnalizeData(XmLData, xXSDdata)

    End Sub

    '===================================================================================

    ''' <summary>XSD-Daten</summary>
    Public Property XSDdata() As String
        Get
            Return _XSDdata
        End Get
        Set(ByVal Value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string, so the getter
            ' never returns Nothing.
            _XSDdata = (String.Empty & Value)
        End Set
    End Property

    ''' <summary>XML-Version</summary>
    Public ReadOnly Property DocVersion() As String
        Get
            Return _DocVersion
        End Get
    End Property

    ''' <summary>Zertifikat Base64 </summary>
    Public ReadOnly Property CertificateB64() As String
        Get
            Return _CertData
        End Get
    End Property

    ''' <summary>TimVersion aus der Datei</summary>
    Public ReadOnly Property TimVersion() As String
        Get
            Return _TimVersion
        End Get
    End Property

    ''' <summary>TpId aus der Datei</summary>
    Public ReadOnly Property TpID() As String
        Get
            Return _TpId
        End Get
    End Property

    ''' <summary>TpIdNr </summary>
    Public ReadOnly Property TpIdNr() As Int32
        Get
            Return _TpIdNo
        End Get
    End Property

    ''' <summary>ItemListenDatei: Profil aus der Datei</summary>
    Public ReadOnly Property Profile() As String
        Get
            Return _Profile
        End Get
    End Property

    ''' <summary>ItemListenDatei: ItemList aus der Datei</summary>
    Public ReadOnly Property ItemList() As String
        Get
            Return _ItemList
        End Get
    End Property

    ''' <summary>Request aus der Datei</summary>
    Public ReadOnly Property Request() As String
        Get
            Return _Request
        End Get
    End Property

    ''' <summary>Response aus der Datei</summary>
    Public ReadOnly Property Response() As String
        Get
            Return _Response
        End Get
    End Property

    ''' <summary>Bestimmt, ob in der Datei eine Transaktionsbeschreibung enthalten ist</summary>
    Public ReadOnly Property IsTransaction() As Boolean
        Get
            Return _IsTransaction
        End Get
    End Property

    ''' <summary>Bestimmt, ob in der Datei eine Reportbeschreibungen enthalten ist</summary>
    Public ReadOnly Property IsReport() As Boolean
        Get
            Return _IsReport
        End Get
    End Property

    ''' <summary>letzte aufgetretene Fehler</summary>
    Public ReadOnly Property LastException() As System.Exception
        Get
            Return _LastException
        End Get
    End Property

    ''' <summary>Ob die Daten gültig (true) sind oder nicht (false)</summary>
    Public ReadOnly Property DataIsValid() As Boolean
        Get
            Return _DataIsValid
        End Get
    End Property


    '===================================================================================

    ''' <summary>Erzeugt einen String aus den Eigenschaften</summary>
    ''' <param name="Mode">(0=standard; 2=ganze Datei)</param>
    ''' <returns>String oder String.Empty im Fehlerfall</returns>
    Public Function ToString(ByVal Mode As Int32) As String

        ' Any exception while the text is being built yields String.Empty rather than propagating
        ' to the caller.
        Try

            Dim ans As New Text.StringBuilder

            ' The valid branch lists every parsed field. The invalid branch prints only the two
            ' flags and, when one was recorded, the exception's type name and message.
            If _DataIsValid Then
                ans.AppendLine("Daten sind gültig" & vbCrLf & "-----------------" & vbCrLf)

                ans.AppendLine("Ist Report.......: " & _IsReport.ToString)
                ans.AppendLine("Ist Transaktion..: " & _IsTransaction.ToString)
                ans.AppendLine("Request..........: " & _Request)
                ans.AppendLine("Response.........: " & _Response)
                ans.AppendLine("ItemList.........: " & _ItemList)

                ans.AppendLine("")
                ans.AppendLine("Profil...........: " & _Profile)

                ans.AppendLine("")
                ans.AppendLine("Dokumentversion..: " & _DocVersion)
                ans.AppendLine("TimVersion.......: " & _TimVersion)
                ans.AppendLine("TpID.............: " & _TpId)
                ans.AppendLine("TpIdNr...........: " & _TpIdNo.ToString)
                ans.AppendLine("Zertifikat.......: " & _CertData)

            Else
                ans.AppendLine("Daten sind ungültig" & vbCrLf & "-------------------" & vbCrLf)

                ans.AppendLine("Ist Report.......: " & _IsReport.ToString)
                ans.AppendLine("Ist Transaktion..: " & _IsTransaction.ToString)
                ans.AppendLine("")
                If Not (_LastException Is Nothing) Then
                    ans.AppendLine("Fehler...........: " & _LastException.GetType.Name & " --> " & _LastException.Message)
                End If

            End If

            ' Only mode 2 adds anything to the summary, so every other value, 0 included, gives
            ' the same text; the appended _names is the unmodified input.
            If (Mode = 2) Then
                'ganze Datei anfügen
                ans.AppendLine(vbCrLf & vbCrLf & vbCrLf & _names)
            End If

            Return ans.ToString

        Catch ex As Exception
            Return String.Empty
        End Try


    End Function

    '===================================================================================
    Public Function AnalizeData(ByVal XmlData As String) As Boolean
        _LastException = Nothing

        Try
            ' The return value only says whether parsing finished. It stays True even when
            ' DataIsValid ends False because of a bad tpIdNo or because both report and
            ' transaction were found.
            AnalizeData = True
            ' ClearData also empties _names, so the raw copy must be stored after it;
            ' concatenating with String.Empty keeps Nothing out of it.
            Me.ClearData()
            _names = String.Empty & XmlData

            Dim XmlReader As XmlNodeReader
            Dim XmlDoc As XmlDocument
            Dim XmlSR As StringReader

            Dim ParamName As String = String.Empty
            Dim ParamValue As String = String.Empty
            Dim ParamAttribute As String = String.Empty

            ' Validity starts True and is only ever lowered by the checks below or by an
            ' exception.
            _DataIsValid = True

            ' Leading non-XML text is cut off, e.g. "12;<insika/>" becomes "<insika/>". A string
            ' without any "<", or Nothing, comes back empty and is rejected on the next line.
            XmlData = CheckXmlString(XmlData)
            If XmlData.Length < 1 Then
                _DataIsValid = False
                Return False
            End If
            XmlSR = New StringReader(XmlData)

            XmlDoc = New XmlDocument
            ' LoadXml throws on malformed XML or a missing root element; the catch at the end
            ' records the exception.
            XmlDoc.LoadXml(XmlData)
            XmlReader = New XmlNodeReader(XmlDoc)

            ' ParamName, ParamValue and ParamAttribute carry over between nodes. An element sets
            ' the name, the next text or CDATA node sets the value, and only when both are present
            ' is the pair stored and all three reset. For example, <tpId>ABC</tpId> gives "tpId"
            ' then "ABC", so _TpId = "ABC".
            While XmlReader.Read
                Select Case XmlReader.NodeType

                    Case XmlNodeType.Element
                        ParamName = XmlReader.Name
                        'Feststellen: Reportaufzeichnung ODER Transaktion 
                        If ParamName.ToLower = cTAGREPRT.ToLower Then
                            _IsReport = True
                        End If
                        If ParamName.ToLower = cTAGTRANS.ToLower Then
                            _IsTransaction = True
                        End If
                        ' The first attribute is taken whatever its name; in the layout
                        ' QuavitoInsikaItem writes this is profile, e.g. "taxi".
                        If ParamName.ToLower = cTAGITEMLIST.ToLower And XmlReader.HasAttributes Then
                            ParamAttribute = XmlReader.GetAttribute(0)
                        End If

                    Case XmlNodeType.CDATA
                        ParamValue = XmlReader.Value

                    Case XmlNodeType.Text
                        ParamValue = XmlReader.Value

                    Case XmlNodeType.Attribute
                        ParamAttribute = XmlReader.GetAttribute(0)

                End Select
                'Daten zuweisen
                If Not String.IsNullOrEmpty(ParamName) And Not String.IsNullOrEmpty(ParamValue) Then
                    ' Report and transaction request/response tags share the same _Request and
                    ' _Response fields, so IsReport and IsTransaction are what tell their origin
                    ' apart.
                    Select Case ParamName.ToLower
                        Case cTAGCERTIFICATE.ToLower
                            _CertData = ParamValue

                        Case cTAGDOCVERSION.ToLower
                            _DocVersion = ParamValue

                        Case cTAGITEMLIST.ToLower
                            _Profile = ParamAttribute
                            _ItemList = ParamValue

                        Case cTAGREPRT.ToLower
                            _IsReport = True

                        Case cTAGRPRTREQ.ToLower
                            _Request = ParamValue

                        Case cTAGRPRTRSP.ToLower
                            _Response = ParamValue

                        Case cTAGTIMVERSION.ToLower
                            _TimVersion = ParamValue

                        Case cTAGTPID.ToLower
                            _TpId = ParamValue

                        Case cTAGTPIDNR.ToLower
                            ' TryParse leaves 0 on failure, so -1 is put back to mark the value as
                            ' missing; e.g. "12a" marks the record invalid and gives TpIdNr -1.
                            If Not Int32.TryParse(ParamValue, _TpIdNo) Then
                                _DataIsValid = False
                                _TpIdNo = -1
                            End If

                        Case cTAGTRANS.ToLower
                            _IsTransaction = True

                        Case cTAGTRANSREQ.ToLower
                            _Request = ParamValue

                        Case cTAGTRANSRSP.ToLower
                            _Response = ParamValue

                    End Select
                    'Initialisieren
                    ParamAttribute = String.Empty
                    ParamValue = String.Empty
                    ParamName = String.Empty
                End If

            End While
            XmlReader = Nothing

            'Daten prüfen
            If _DataIsValid Then
                ' A record may be a report or a transaction but not both; having both container
                ' elements makes it invalid while the fields read so far stay filled.
                If _IsReport And _IsTransaction Then _DataIsValid = False

            End If

        Catch ex As Exception
            ' Fields keep whatever was read before the failure, for example on malformed XML from
            ' LoadXml; the exception is kept for LastException and ToString.
            _DataIsValid = False
            _LastException = ex
            Return False
        End Try

    End Function

    Public Function AnalizeData(ByVal Data As String, ByVal XSDdata As String) As Boolean

        _LastException = Nothing
        If Not String.IsNullOrEmpty(XSDdata) Then
        Else
            If Not String.IsNullOrEmpty(_XSDdata) Then

            End If
        End If
        ' The returned value is exactly the one from the single-argument AnalizeData on Data,
        ' which also sets DataIsValid and LastException.
        AnalizeData = AnalizeData(Data)

        Try
            Return AnalizeData
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

    End Function

    '===================================================================================

    ''' <summary>Initialisieren der Werte</summary>
    Private Sub ClearData()
        ' Resets every parsed field to its default, _names included; _LastException is not touched
        ' here, since AnalizeData clears it itself.
        _DataIsValid = False

        _DocVersion = String.Empty
        _CertData = String.Empty
        _TimVersion = String.Empty
        _TpId = String.Empty
        _TpIdNo = -1

        _Profile = String.Empty
        _ItemList = String.Empty
        _Request = String.Empty
        _Response = String.Empty

        _IsTransaction = False
        _IsReport = False

        _names = String.Empty
    End Sub

    ''' <summary>String prüfen: Sind Zusatzinfos am Anfang des Strings vorhanden, werden diese Informationen abgeschnitten</summary>
    Private Function CheckXmlString(ByVal XmlData As String) As String
        Try
            _LastException = Nothing

            ' Drops one leading character per pass until the text starts with "<" or is empty.
            ' With Nothing, the StartsWith call throws and the catch returns String.Empty.
            Do While Not XmlData.StartsWith("<") And XmlData.Length > 0
                XmlData = XmlData.Substring(1, XmlData.Length - 1)
            Loop

            Return XmlData
        Catch ex As Exception
            _LastException = ex
            _DataIsValid = False
            Return String.Empty
        End Try
    End Function

End Class

'======================================================================================
'======================================================================================
'======================================================================================

Friend Class QuavitoInsikaItem

    ''' <summary>
    ''' Report and transaction request/response are kept in separate fields; GenerateExportString
    ''' picks the report form whenever _RepReq is non-empty.
    ''' </summary>
    Private _ItmLst As String = String.Empty
    Private _RepReq As String = String.Empty
    Private _RepRsp As String = String.Empty
    Private _TnsReq As String = String.Empty
    Private _TnsRsp As String = String.Empty
    ''' <summary>
    ''' KonzID and EventDate are plain stored values; neither ParseData nor GenerateExportString
    ''' reads or sets them.
    ''' </summary>
    Private _KonzID As String = String.Empty
    Private _StartDate As DateTime


    Friend Sub New()

    End Sub

    ''' <summary>
    ''' The Boolean from ParseData is discarded, so a rejected string just leaves every field empty.
    ''' </summary>
    Friend Sub New(ByVal data As String)
        ParseData(data)
    End Sub

    '===================================================

    Friend Property ItemList() As String
        Get
            Return _ItmLst
        End Get
        Set(ByVal Value As String)
            _ItmLst = String.Empty & Value
        End Set
    End Property

    Friend Property ResponseReport() As String
        Get
            Return _RepRsp
        End Get
        Set(ByVal Value As String)
            ' Only the report response is trimmed; the other setters keep surrounding whitespace,
            ' and every setter turns Nothing into an empty string.
            _RepRsp = (String.Empty & Value).Trim
        End Set
    End Property

    Friend Property RequestReport() As String
        Get
            Return _RepReq
        End Get
        Set(ByVal Value As String)
            _RepReq = String.Empty & Value
        End Set
    End Property

    Friend Property ResponseTransAct() As String
        Get
            Return _TnsRsp
        End Get
        Set(ByVal Value As String)
            _TnsRsp = String.Empty & Value
        End Set
    End Property

    Friend Property RequestTransAct() As String
        Get
            Return _TnsReq
        End Get
        Set(ByVal Value As String)
            _TnsReq = String.Empty & Value
        End Set
    End Property

    Friend Property KonzID() As String
        Get
            Return _KonzID
        End Get
        Set(ByVal Value As String)
            _KonzID = (String.Empty & Value)
        End Set
    End Property

    Friend Property EventDate() As DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As DateTime)
            _StartDate = Value
        End Set
    End Property

    '===================================================
    ''' <summary>Aufzeichnungsdaten in den Archiv-/Exportstring konvertieren</summary>
    ''' <param name="WithHeader">anfügen des Kopfes </param>
    ''' <returns>Exportstring</returns>
    Friend Function GenerateExportString(ByVal WithHeader As Boolean) As String
        Try
            Dim sans As String = String.Empty
            ' The report form is chosen only when a report request is present; otherwise the
            ' transaction form is written, even when its fields are empty. Values are inserted
            ' verbatim, and the profile attribute is always the literal "taxi", whatever profile
            ' the source record had.
            If _RepReq.Length > 0 Then
                sans = "<reportEncoded>" & vbCrLf & _
                       "        <itemListEncoded profile=" & Chr(34) & "taxi" & Chr(34) & ">" & _ItmLst & "</itemListEncoded>" & vbCrLf & _
                       "        <reportRequest>" & _RepReq & "</reportRequest>" & vbCrLf & _
                       "        <reportResponse>" & _RepRsp & "</reportResponse>" & vbCrLf & _
                       "</reportEncoded>"
            Else
                sans = "<transactionEncoded>" & vbCrLf & _
                       "        <itemListEncoded profile=" & Chr(34) & "taxi" & Chr(34) & ">" & _ItmLst & "</itemListEncoded>" & vbCrLf & _
                       "        <transactionRequest>" & _TnsReq & "</transactionRequest>" & vbCrLf & _
                       "        <transactionResponse>" & _TnsRsp & "</transactionResponse>" & vbCrLf & _
                       "</transactionEncoded>"

            End If

            ' With the header the record becomes a complete document that ParseData accepts again,
            ' because it starts with "<?xml " and ends exactly with "</insika>".
            If WithHeader Then
                sans = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "iso-8859-1" & Chr(34) & "?>" & vbCrLf & _
                       "<insika xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xmlns=" & Chr(34) & "http://insika.de/msg" & Chr(34) & " xsi:schemaLocation=" & Chr(34) & "http://insika.de/msg msg.xsd" & Chr(34) & ">" & vbCrLf & _
                        sans & vbCrLf & "</insika>"
            End If

            Return sans

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>Daten in die Bestandteile zerlegen und zuweisen
    ''' (ev. noch überflüssige) Zusatzdaten wegschneiden</summary>
    ''' <returns>True, wenn die Daten zugewiesen wurden</returns>
    Friend Function ParseData(ByVal Data As String) As Boolean
        Try
            ' The data must start with "<?xml " (in any case) and end exactly with "</insika>".
            ' Trailing spaces or line breaks make it fail. QuavitoInsikaParser cuts its items to
            ' exactly these bounds.
            If (Data.ToLower.StartsWith("<?xml ") And Data.ToLower.EndsWith("</insika>")) Then
                Dim myParser As New quavitoXmlAnalyst(Data)
                ' Only an exception from the analyst rejects the data. A record the analyst marks
                ' invalid without throwing, e.g. one with a non-numeric tpIdNo, is still accepted.
                If Not (myParser.LastException Is Nothing) Then Return False
                Me.ItemList = myParser.ItemList()
                ' Because the analyst stores both kinds in the same Request/Response fields,
                ' IsReport decides which pair of properties receives them; a record with neither
                ' flag lands in the transaction pair.
                If myParser.IsReport Then
                    Me.RequestReport = myParser.Request
                    Me.ResponseReport = myParser.Response
                Else
                    Me.RequestTransAct = myParser.Request
                    Me.ResponseTransAct = myParser.Response
                End If

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function


End Class
'=================================================================================================================


Friend Class QuavitoInsikaParser

    ''' <summary>
    ''' IndexOf searches for cSTART case-sensitively here, whereas QuavitoInsikaItem.ParseData
    ''' accepts it in any case.
    ''' </summary>
    Private Const cSTART As String = "<?xml "
    Private Const cENDE As String = "</insika>"

    Private _KonzID As String = String.Empty
    Private _StartDate As DateTime
    ''' <summary>
    ''' Filled only by ParseData and read by ToFileString; nothing clears it, so items from repeated
    ''' ParseData calls accumulate.
    ''' </summary>
    Private _CollItms As Collection

    Public Sub New()
        _CollItms = New Collection
    End Sub


    Friend Property KonzID() As String
        Get
            Return _KonzID
        End Get
        Set(ByVal Value As String)
            _KonzID = (String.Empty & Value)
        End Set
    End Property

    Friend Property EventDate() As DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As DateTime)
            _StartDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Splits a stream of concatenated records into items. Records that
    ''' QuavitoInsikaItem.ParseData rejects are dropped silently, and the result is still True.
    ''' </summary>
    Friend Function ParseData(ByVal Data As String) As Boolean
        Try
            Dim ia As Int32 = 0
            Dim ie As Int32 = 0
            Dim itm As String = String.Empty
            Dim nItm As QuavitoInsikaItem

            ' ia and ie advance independently. Each pass searches for the next start from ia and
            ' the next end from ie, and the loop stops as soon as either search finds nothing, so
            ' a trailing start without an end is dropped.
            Do
                ia = Data.IndexOf(cSTART, ia)
                ie = Data.IndexOf(cENDE, ie)

                ' A record is cut only when an end marker lies after the start. For example, with
                ' a start at 0 and "</insika>" at 40, Substring(0, 40 + 9 - 0) takes 49
                ' characters, and both positions move on to 49.
                If (ie > ia) And (ia >= 0) Then
                    itm = Data.Substring(ia, ie + (cENDE.Length) - ia)
                    nItm = New QuavitoInsikaItem
                    If nItm.ParseData(itm) Then
                        _CollItms.Add(nItm)
                    End If
                    ie = ie + (cENDE.Length)
                    ia = ie
                ElseIf (ie >= 0) Then
                    ie = ie + (cENDE.Length)
                End If
            Loop Until (ie < 0) Or (ia < 0)

            ' True even when no item was added; only an exception, such as Data being Nothing,
            ' gives False.
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    Friend Function ToFileString() As String
        Try
            Dim str As String = String.Empty

            ' Items are written without their own headers, joined by CRLF, and then wrapped once.
            ' With an empty collection the result is just the header, the opening insika tag and
            ' cENDE.
            For Each itm As QuavitoInsikaItem In _CollItms
                str &= (itm.GenerateExportString(False) & vbCrLf)
            Next
            str = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "iso-8859-1" & Chr(34) & "?>" & vbCrLf & _
                        "<insika xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xmlns=" & Chr(34) & "http://insika.de/msg" & Chr(34) & " xsi:schemaLocation=" & Chr(34) & "http://insika.de/msg msg.xsd" & Chr(34) & ">" & vbCrLf & _
                        str & cENDE

            Return str

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
