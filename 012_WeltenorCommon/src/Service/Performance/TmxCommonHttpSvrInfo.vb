' Collects running counters for an HTTP server and renders them as a plain-text report. The server
' side calls StatAddConn per connection, StatSetRec per received request and StatSetSnt per
' request and response pair. Those three methods and StatGetText are synchronized on the instance,
' while the public properties read and write the same fields without that lock. Received bytes are
' totalled in StatSetRec but sorted into status groups only in StatSetSnt, once the response code
' is known. StatGetText formats all counters with GetByteStr and GetTimeSpnStr into a 200
' response, or a 500 response if building the text fails.
Imports ObleZa.Common.Server.Http

Namespace Service.Performance
Public Class TmxCommonHttpSvrInfo
#Region " Structures "
#End Region

#Region " Declarations "
    'für die statistik
    Private _ServerVers As String = String.Empty
    ''' <summary>
    ''' Local time of construction; the report shows it in local time and UTC and derives the uptime
    ''' from it.
    ''' </summary>
    Private _factoryStart As System.DateTime = Now
    ''' <summary>
    ''' Current connection count, only set through TcpConnCount and reported as the active
    ''' connections line.
    ''' </summary>
    Private _TcpCnnCount As Integer = 0

    Private _gblSentTotal As Long = 0
    Private _gblSentOk As Long = 0
    Private _gblSentBad As Long = 0
    Private _gblSent403 As Long = 0
    Private _gblSentErr As Long = 0

    Private _gblRecTotal As Long = 0
    Private _gblRecOk As Long = 0
    Private _gblRecBad As Long = 0
    Private _gblRec403 As Long = 0
    Private _gblRecErr As Long = 0

    'Zeitmessung letztes pakte
    Private _LastRecTransm As DateTime = New DateTime(630822816000000000)
    Private _LastRecTransmPre As DateTime = New DateTime(630822816000000000)
    Private _LastSentTransm As DateTime = New DateTime(630822816000000000)

    Private _gblCnt403 As Long = 0
    Private _gblCntConns As Long = 0
    ''' <summary>
    ''' Nine slots, indices 0 to 8, one per request method value; StatSetRec increments the slot of
    ''' each request's method.
    ''' </summary>
    Private _gblCntMethod(8) As Long
    Private _gblCntTotRqst As Long = 0

    ''' <summary>
    ''' Counts how many responses carried each status code; codes outside the grouped ranges are
    ''' still counted here.
    ''' </summary>
    Private _retCodeDict As New Dictionary(Of Integer, Long)
#End Region

#Region " Construction "
    ''' <summary>
    ''' Nothing becomes an empty string; the trimmed value appears in the report heading.
    ''' </summary>
    Public Sub New(ByVal SvrVrs As String)
        _ServerVers = (String.Empty & SvrVrs).Trim
    End Sub
#End Region

#Region " Properties and so on "
    Property BytesSentTotal() As Long
        Get
            Return _gblSentTotal
        End Get
        Set(ByVal value As Long)
            _gblSentTotal = value
        End Set
    End Property

    Property BytesSentOk() As Long
        Get
            Return _gblSentOk
        End Get
        Set(ByVal value As Long)
            _gblSentOk = value
        End Set
    End Property

    Property BytesSentBad() As Long
        Get
            Return _gblSentBad
        End Get
        Set(ByVal value As Long)
            _gblSentBad = value
        End Set
    End Property

    Property BytesSentForbidden() As Long
        Get
            Return _gblSent403
        End Get
        Set(ByVal value As Long)
            _gblSent403 = value
        End Set
    End Property

    Property BytesSentError() As Long
        Get
            Return _gblSentErr
        End Get
        Set(ByVal value As Long)
            _gblSentErr = value
        End Set
    End Property

    Property BytesRecTotal() As Long
        Get
            Return _gblRecTotal
        End Get
        Set(ByVal value As Long)
            _gblRecTotal = value
        End Set
    End Property

    Property BytesRecOk() As Long
        Get
            Return _gblRecOk
        End Get
        Set(ByVal value As Long)
            _gblRecOk = value
        End Set
    End Property

    Property BytesRecBad() As Long
        Get
            Return _gblRecBad
        End Get
        Set(ByVal value As Long)
            _gblRecBad = value
        End Set
    End Property

    Property BytesRecForbidden() As Long
        Get
            Return _gblRec403
        End Get
        Set(ByVal value As Long)
            _gblRec403 = value
        End Set
    End Property

    Property BytesRecError() As Long
        Get
            Return _gblRecErr
        End Get
        Set(ByVal value As Long)
            _gblRecErr = value
        End Set
    End Property

    Property LastSentTransm() As Date
        Get
            Return _LastSentTransm
        End Get
        Set(ByVal value As Date)
            _LastSentTransm = value
        End Set
    End Property

    Property LastRecTransm() As Date
        Get
            Return _LastRecTransm
        End Get
        Set(ByVal value As Date)
            _LastRecTransm = value
        End Set
    End Property
    Property LastRecTransmPre() As Date
        Get
            Return _LastRecTransmPre
        End Get
        Set(ByVal value As Date)
            _LastRecTransmPre = value
        End Set
    End Property

    Property CounterTotalForbidden() As Long
        Get
            Return _gblCnt403
        End Get
        Set(ByVal value As Long)
            _gblCnt403 = value
        End Set
    End Property

    Property CounterTotalRequests() As Long
        Get
            Return _gblCntTotRqst
        End Get
        Set(ByVal value As Long)
            _gblCntTotRqst = value
        End Set
    End Property

    Property CounterTotalConnections() As Long
        Get
            Return _gblCntConns
        End Get
        Set(ByVal value As Long)
            _gblCntConns = value
        End Set
    End Property
    ReadOnly Property CountTotalTcpConns() As Long
        Get
            Return _TcpCnnCount
        End Get
    End Property

    ''' <summary>
    ''' Reads or writes the counter slot for a method value; an index outside 0 to 8 reads as -1,
    ''' and a write to it is silently dropped.
    ''' </summary>
    Default Property CounterMethods(ByVal Method As ObleZa.Common.Server.Http.KsHttpMethods) As Long
        Get
            Try
                Return (_gblCntMethod(Method))
            Catch Ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Long)
            Try
                _gblCntMethod(Method) = value
            Catch Ex As Exception
            End Try
        End Set
    End Property
    ReadOnly Property FactoryStart As DateTime
        Get
            Return _factoryStart
        End Get
    End Property
    ''' <summary>
    ''' Written from outside, read back only through CountTotalTcpConns.
    ''' </summary>
    WriteOnly Property TcpConnCount As Integer
        Set(ByVal value As Integer)
            _TcpCnnCount = value
        End Set
    End Property

#End Region

#Region " Methods "
    ''' <summary>
    ''' Synchronized locks on this instance, so concurrent requests cannot lose increments between
    ''' reading and writing a counter.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Overloads Function StatSetRec(ByVal Rqst As ObleZa.Common.Server.Http.KsHttpRequest) As Boolean
        Dim DataLen As Long
        Try
            ' The previous receive time moves into LastRecTransmPre before being overwritten,
            ' keeping the last two arrival times.
            _LastRecTransmPre = _LastRecTransm 'Letzten empfang merken
            _LastRecTransm = Now 'letzen empfang neu

            _gblCntTotRqst += 1
            ' The inner Try keeps an out-of-range method value from skipping the byte count below.
            Try
                _gblCntMethod(Rqst.Method) += 1
            Catch Ex1 As Exception
            End Try

            ' Only the total grows here; the per-status received counters are filled in
            ' StatSetSnt.
            DataLen = Rqst.ToTransportData.Length
            _gblRecTotal += DataLen
            Return True
        Catch Ex As Exception
            Return False 'Verhindert den Abstuerz
        End Try
    End Function

    ''' <summary>
    ''' Expects the request that produced the response; its length is measured again so the received
    ''' bytes can be filed under the response's status group.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Overloads Function StatSetSnt(ByVal Rqst As ObleZa.Common.Server.Http.KsHttpRequest, ByVal Resp As ObleZa.Common.Server.Http.KsHttpResponse) As Boolean
        Dim ReqLen As Long, RetLen As Long
        Try

            _LastSentTransm = Now 'letzes senden neu

            'grundlagen ermitteln
            ReqLen = Rqst.ToTransportData.Length
            RetLen = Resp.ToTransportData.Length

            ' Every response adds to the sent total, whatever its code.
            _gblSentTotal += RetLen

            ' Zählung und zuordnung
            Select Case Resp.StatusCode
                ' Each call lands in at most one group. 403 is left out of the 400 list so it
                ' reaches its own case, which also counts forbidden requests. A 302 matches no
                ' case, so its bytes appear only in the totals and the return-code table. Example:
                ' a 404 with a 120-byte request and a 300-byte response adds 120 to BytesRecBad
                ' and 300 to BytesSentBad.
                Case 200 To 299 'ok
                    _gblRecOk += ReqLen
                    _gblSentOk += RetLen
                Case 400, 401, 402, 404 To 499
                    _gblRecBad += ReqLen
                    _gblSentBad += RetLen
                Case 403 'erfolgt
                    _gblRec403 += ReqLen
                    _gblSent403 += RetLen
                    _gblCnt403 += 1
                Case 500 To 599
                    _gblRecErr += ReqLen
                    _gblSentErr += RetLen
            End Select

            ' return codes
            If _retCodeDict.ContainsKey(Resp.StatusCode) Then
                ' A code seen before is incremented; the first sighting creates its entry with 1
                ' in the Else branch.
                _retCodeDict(Resp.StatusCode) += 1
            Else
                _retCodeDict.Add(Resp.StatusCode, 1)
            End If
            Return True
        Catch Ex As Exception
            ' Counters already changed earlier in the call stay changed.
            Return False 'Verhindert den Abstuerz
        End Try
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Overloads Function StatAddConn() As Boolean
        Try
            _gblCntConns += 1
            Return True
        Catch Ex As Exception
            Return False 'Verhindert den Abstuerz
        End Try
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function StatGetText() As ObleZa.Common.Server.Http.KsHttpResponse
        ' The result is assigned only in Finally, so the caller gets RetVal on every path.
        StatGetText = Nothing

        Dim RetVal As ObleZa.Common.Server.Http.KsHttpResponse = Nothing
        Dim RetLen As Long

        Try
            RetVal = New ObleZa.Common.Server.Http.KsHttpResponse
            RetVal.StatusCode = 200
            RetVal.StatusMsg = "OK"

            Dim ResTxt As New Text.StringBuilder
            Dim Title As String = vbCrLf + vbCrLf + _
                "+====================================================================" + vbCrLf + _
                "|" + vbCrLf + _
                "|            Weltenor-DB-Server - HTTP-Worker" + vbCrLf + _
                "|            Version: " & _ServerVers & vbCrLf + _
                "|" + vbCrLf + _
                "|            Übertragungsstatistiken " + vbCrLf + _
                "|" + vbCrLf + _
                "+=====================================================================" + vbCrLf
            ResTxt.AppendLine(Title)

            ResTxt.AppendLine("    Aktuelle Zeit: " & Now.ToString("dd/MM/yyyy HH:mm:ss") & " lokale Zeit")
            ResTxt.AppendLine("                   " & DateTime.UtcNow.ToString("dd/MM/yyyy HH:mm:ss") & " UTC" & vbCrLf)

            ResTxt.AppendLine("    Serverstart ................: " & Me.FactoryStart.ToString("dd/MM/yyyy HH:mm:ss") & " lokale Zeit")
            ResTxt.AppendLine("                                  " & Me.FactoryStart.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss") & " UTC")
            ' Both times are taken in UTC before subtracting, so a change of the local offset
            ' during runtime does not distort the uptime.
            ResTxt.AppendLine("    Laufzeit ...................: " & GetTimeSpnStr(DateTime.UtcNow.Subtract(Me.FactoryStart.ToUniversalTime)))
            ResTxt.AppendLine("    Letzer Empfang .............: " & Me.LastRecTransm.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss") & " UTC" & "  --> vor " & GetTimeSpnStr(Now.Subtract(Me.LastRecTransm)))
            ResTxt.AppendLine("    Letzes Senden ..............: " & Me.LastSentTransm.ToUniversalTime.ToString("dd/MM/yyyy HH:mm:ss") & " UTC" & " --> vor " & GetTimeSpnStr(Now.Subtract(Me.LastSentTransm)))
            ResTxt.AppendLine("")
            ResTxt.AppendLine("    Anzahl bisheriger Verb. ....: " & Me.CounterTotalConnections.ToString("#,##0").PadLeft(15))
            ResTxt.AppendLine("    Anzahl aktueller Verb. .....: " & Me.CountTotalTcpConns.ToString("#,##0").PadLeft(15))
            ResTxt.AppendLine("")
            ResTxt.AppendLine("    Bytes empfangen gesamt .....: " & Me.BytesRecTotal.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesRecTotal).PadLeft(20))
            ResTxt.AppendLine("    Bytes empfangen OK .........: " & Me.BytesRecOk.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesRecOk).PadLeft(20))
            ResTxt.AppendLine("    Bytes empf. Bad Request ....: " & Me.BytesRecBad.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesRecBad).PadLeft(20))
            ResTxt.AppendLine("    Bytes empfangen Forbidden ..: " & Me.BytesRecForbidden.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesRecForbidden).PadLeft(20))
            ResTxt.AppendLine("    Bytes empfangen FEHLER .....: " & Me.BytesRecError.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesRecError).PadLeft(20))
            ResTxt.AppendLine("")
            ResTxt.AppendLine("    Bytes gesendet gesamt ......: " & Me.BytesSentTotal.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesSentTotal).PadLeft(20))
            ResTxt.AppendLine("    Bytes gesendet OK ..........: " & Me.BytesSentOk.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesSentOk).PadLeft(20))
            ResTxt.AppendLine("    Bytes gesendet Bad Request .: " & Me.BytesSentBad.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesSentBad).PadLeft(20))
            ResTxt.AppendLine("    Bytes gesendet Forbidden ...: " & Me.BytesSentForbidden.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesSentForbidden).PadLeft(20))
            ResTxt.AppendLine("    Bytes gesendet FEHLER ......: " & Me.BytesSentError.ToString("#,##0").PadLeft(15) & GetByteStr(Me.BytesSentError).PadLeft(20))
            ResTxt.AppendLine("")

            ResTxt.AppendLine("    Anfragen Forbidden gesamt ..: " & Me.CounterTotalForbidden.ToString("#,##0").PadLeft(15))
            ResTxt.AppendLine("")
            ResTxt.AppendLine("    Methodenauswertung")
            ResTxt.AppendLine("    ------------------" + vbCrLf)
            ' Slots are read by fixed index with the label beside each; the line order differs
            ' from the index order.
            ResTxt.AppendLine("    Anzahl UNBEKANNT ...........: " & Me.CounterMethods(0).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl HEAD ................: " & Me.CounterMethods(4).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl GET .................: " & Me.CounterMethods(3).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl PUT .................: " & Me.CounterMethods(7).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl POST ................: " & Me.CounterMethods(6).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl DELETE ..............: " & Me.CounterMethods(2).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl OPTIONS .............: " & Me.CounterMethods(5).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl TRACE ...............: " & Me.CounterMethods(8).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("    Anzahl CONNECT .............: " & Me.CounterMethods(1).ToString("#,##0").PadLeft(11))
            ResTxt.AppendLine("")
            ResTxt.AppendLine("    Anzahl gesamt ..............: " & Me.CounterTotalRequests.ToString("#,##0").PadLeft(11))

            ResTxt.AppendLine("")
            ResTxt.AppendLine("    Auswertung Rückgabecodes")
            ResTxt.AppendLine("    ------------------------" + vbCrLf)

            RetLen = 0
            ' Walking the range in ascending order prints the codes sorted; only codes from 100 to
            ' 550 appear, and a code never seen produces no line.
            For Idx As Integer = 100 To 550
                If Me._retCodeDict.ContainsKey(Idx) Then
                    ResTxt.AppendLine("    Anzahl " & Idx.ToString & " .................: " & _retCodeDict(Idx).ToString("#,##0").PadLeft(11))
                End If
            Next

            ' Body and content type are set only on success; the 500 paths carry just a status
            ' line.
            RetVal.ContentUTF8 = ResTxt.ToString
            RetVal.ContentType = "text/plain; charset=UTF-8"

        Catch Ex As Exception
            RetVal.StatusCode = 500
            RetVal.StatusMsg = "Internal Error on statitsics"
        Finally
            ' Ensures a response object is returned even when creating it in the Try block failed.
            If RetVal Is Nothing Then
                Try
                    RetVal = New ObleZa.Common.Server.Http.KsHttpResponse
                    RetVal.StatusCode = 500
                    RetVal.StatusMsg = "Internal Error on statitsics - no valid response"
                Catch Ex As Exception
                End Try
            End If
            StatGetText = RetVal
        End Try
    End Function
#End Region

#Region " Statische und interne Methoden "
    ''' <summary>
    ''' Picks the largest unit the value strictly exceeds, stepping by 1024. Example: 1536 is above
    ''' 1024 but not above 1048576, so 1536 / 1024 gives 1.50 KByte; exactly 1024 stays "1,024
    ''' Byte". Grouping and decimal marks follow the current culture.
    ''' </summary>
    Private Function GetByteStr(ByVal Bytes As Long) As String
        Try
            Select Case Bytes
                Case Is > 1073741824 'GByte
                    Dim GByte As Double = Bytes / 1073741824
                    Return GByte.ToString("#,##0.00") & " GByte"
                Case Is > 1048576 'MByte
                    Dim MByte As Double = Bytes / 1048576
                    Return MByte.ToString("#,##0.00") & " MByte"
                Case Is > 1024 'KByte
                    Dim KByte As Double = Bytes / 1024
                    Return KByte.ToString("#,##0.00") & " KByte"
                Case Else 'Byte 
                    Return Bytes.ToString("#,##0") & "  Byte"
            End Select
        Catch Ex As Exception
            Return "./."
        End Try
    End Function

    ''' <summary>
    ''' Shortens TimeSpan.ToString output of the form [d.]hh:mm:ss[.fffffff] by dropping the
    ''' fraction and marking days with "T ". Example: for 1.02:03:04.5000000, Pos1 is the dot after
    ''' "04" and Pos2 the dot after "1". Cutting at Pos1 leaves 1.02:03:04, and since Pos2 differs,
    ''' the remaining dot becomes "T ", giving 1T 02:03:04. For 02:03:04.5 both positions coincide
    ''' and only the fraction is removed. For 00:00:00 both are -1 and the text is returned
    ''' unchanged.
    ''' </summary>
    Private Function GetTimeSpnStr(ByVal TS As TimeSpan) As String
        Try
            Dim Ts1 As String = TS.ToString
            Dim Pos1 As Integer = Ts1.IndexOf("."c, Ts1.LastIndexOf(":"c) + 1)
            Dim Pos2 As Integer = Ts1.IndexOf("."c)
            ' A dot after the last colon starts the fraction of seconds. A different, earlier dot
            ' separates the days.
            If Pos1 > -1 Then Ts1 = Ts1.Substring(0, Pos1)
            If Pos2 <> Pos1 Then Ts1 = Ts1.Replace(".", "T ")
            Return Ts1

        Catch Ex As Exception
            Return "./."
        End Try
    End Function
#End Region

End Class
End Namespace
