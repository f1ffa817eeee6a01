Namespace Http
''' <summary>
''' Required by MyClone, which copies the whole object through BinaryFormatter.
''' </summary>
<Serializable()>
Public Class KsHttpRequest
    Inherits KsHttpMessageBase

#Region " private constants "

    Private Const CODEPAGE As Integer = 1252

#End Region

#Region " fields, properties, ctors "

    ' Request fields, properties and contructor
    Private _MethodEnum As KsHttpMethods = KsHttpMethods.Unknown             ' THE_HTTPMETHOD
    Private _URI As String = String.Empty          ' THE_URI
    Private _Protocol As String = "HTTP/1.1"       ' THE_PROTOKOLL
    Private _ParsedMethod As String = String.Empty 'der Methodenname aus der empfangenen Anfrage
    Private _RequestString As String = String.Empty ' TOTAL_REQUEST_URL

    ''' <summary>
    ''' Code page 1252 is single-byte, so each header character becomes exactly one byte both when
    ''' building and when parsing.
    ''' </summary>
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(CODEPAGE)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(InternID As String)
        MyBase.New(InternID)
    End Sub
    Public Sub New(GenInternID As Boolean)
        MyBase.New(GenInternID)
    End Sub

    ''' <summary>
    ''' Blob settings are applied after the base constructor has run.
    ''' </summary>
    Public Sub New(AutoBlob As Boolean, BlobMinSize As Integer)
        MyBase.New()
        Me.BlobAutoUseReceive = AutoBlob
        Me.BlobSwitchLevel = BlobMinSize
    End Sub
    Public Sub New(AutoBlob As Boolean, BlobMinSize As Integer, InternID As String)
        MyBase.New(InternID)
        Me.BlobAutoUseReceive = AutoBlob
        Me.BlobSwitchLevel = BlobMinSize
    End Sub
    Public Sub New(AutoBlob As Boolean, BlobMinSize As Integer, GenInternID As Boolean)
        MyBase.New(GenInternID)
        Me.BlobAutoUseReceive = AutoBlob
        Me.BlobSwitchLevel = BlobMinSize
    End Sub

    ''' <summary>
    ''' *** Zugriff auf die Eigenschaft '_MethodEnum'. Die Eigenschaft enthält den Wert der HTTP-Anforderung. ***
    ''' Zu den zulässigen Werten gehören GET, HEAD, POST und TRACE.
    ''' </summary>
    ''' <value>THE_HTTPMETHOD</value>
    ''' <returns>For method definitions see http://www.ietf.org/rfc/rfc2616.</returns>
    ''' <remarks>to call ex.: Request.Method = [Enum] KsHttpMethods.Get</remarks>
    Public Property Method() As KsHttpMethods
        Get
            Return _MethodEnum
        End Get
        Set(ByVal value As KsHttpMethods)
            _MethodEnum = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the upper-case enum name, e.g. Get gives "GET"; Unknown and unlisted values give "".
    ''' </summary>
    Public Function GetMethodString() As String
        Select Case _MethodEnum
            Case KsHttpMethods.Connect : Return KsHttpMethods.Connect.ToString.ToUpper
            Case KsHttpMethods.Delete : Return KsHttpMethods.Delete.ToString.ToUpper
            Case KsHttpMethods.Get : Return KsHttpMethods.Get.ToString.ToUpper
            Case KsHttpMethods.Head : Return KsHttpMethods.Head.ToString.ToUpper
            Case KsHttpMethods.Options : Return KsHttpMethods.Options.ToString.ToUpper
            Case KsHttpMethods.Post : Return KsHttpMethods.Post.ToString.ToUpper
            Case KsHttpMethods.Put : Return KsHttpMethods.Put.ToString.ToUpper
            Case KsHttpMethods.Trace : Return KsHttpMethods.Trace.ToString.ToUpper
            Case KsHttpMethods.Unknown : Return String.Empty
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Gibt nach dem Serialisieren der Headerzeile den Methodenname zurück, welcher dort in der Anfrage stand.
    ''' </summary>
    Public ReadOnly Property GetParsedMethod() As String
        Get
            Return _ParsedMethod
        End Get
    End Property

    ''' <summary>
    ''' *** Zugriff auf die Eigenschaft '_Protocol'. Die Eigenschaft enthält den Wert der HTTP-Protokollversion. ***
    ''' Zu den zulässigen Werten gehören "HTTP/1.0" and "HTTP/1.1".
    ''' </summary>
    ''' <value></value>
    ''' <returns>THE_PROTOKOLL</returns>
    ''' <remarks></remarks>
    Public Property Protocol() As String
        Get
            Return _Protocol
        End Get
        Set(ByVal value As String)
            ' Null becomes "" and surrounding spaces are removed; an empty value makes
            ' ToTransportData return no bytes.
            _Protocol = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' *** Zugriff auf die Eigenschaft '_URI'. Die Eigenschaft enthält den absoluten URI dieser HTTP-Anforderung. ***
    ''' </summary>
    ''' <value>THE_URI</value>
    ''' <returns>This property generally represents the requested resource.</returns>
    ''' <remarks></remarks>
    Public Property URI() As String
        Get
            Return _URI
        End Get
        Set(ByVal value As String)
            ' Null becomes "" and surrounding spaces are removed; an empty value makes
            ' ToTransportData return no bytes.
            _URI = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' *** Zugriff auf den Header der HTTP-Anforderung für den Host. ***
    ''' This property represents the requested remote Host.
    ''' </summary>
    Public Property Host As String
        Get
            Return Headers(KsHttpHeaderFields.ReqHost)
        End Get
        Set(value As String)
            Headers(KsHttpHeaderFields.ReqHost) = value
        End Set
    End Property

    ''' <summary>
    ''' Zugriff auf die Eigenschaft '_Requestheading'. Easy access property for Request headers via Enum
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns the string value of the REQUEST heading parameter Enum</returns>
    ''' <remarks>to call ex.: Dim ContentLength As String = Request.Headers(KsHttpHeaderFields.EntContentLength)</remarks>
    Default Public Shadows Property Headers(ByVal Header As KsHttpHeaderFields) As String
        Get
            ' The base indexer is keyed by the enum's integer value; any exception reads as "".
            Try
                Return MyBase.HeaderValue(CInt(Header))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
        Set(ByVal value As String)
            Try
                ' Null becomes "" and the value is trimmed; a failing set is ignored.
                MyBase.HeaderValue(CInt(Header)) = (String.Empty & value).Trim

            Catch ex As Exception
            End Try
        End Set
    End Property

    ' the request url from client - used for proxy function
    Public Property TotalRequestURL() As String
        Get
            Return _RequestString
        End Get
        Set(ByVal value As String)
            ' Holds the full URL as a client sends it to a proxy; the GetXxxOfTotReqStr functions
            ' read it.
            _RequestString = (String.Empty & value).Trim
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Length of the body to send: the blob size when a blob holds the content, else the bytes in
    ''' memory.
    ''' </summary>
    Private Function GetContentLength() As Long
        If _BlobIsUsed Then Return Math.Max(GetBlobSize(), 0L)
        Return _ContentData.Length
    End Function

#Region " public member of Interface KsHttpMessageBase "

    ''' <summary>
    ''' Returns an empty array when method is Unknown, URI or protocol is empty, or anything throws.
    ''' </summary>
    Public Overrides Function ToTransportData() As Byte()
        Try
            If _MethodEnum = KsHttpMethods.Unknown Then
                Return New Byte() {}
            End If

            If URI.Length = 0 Then
                Return New Byte() {}
            End If

            If Protocol.Length = 0 Then
                'If he polls HTTP/1.1 is set 
                Return New Byte() {}
            End If

            Dim LocalTransportedHeader As New System.Text.StringBuilder()

            LocalTransportedHeader.AppendLine(KsHttpHelpers.GetHttpMethod(_MethodEnum) & " " & _URI & " " & _Protocol)
            ' corresponds with the first http_request Line

            ' generate rest of the http header
            Dim strReturn As String = String.Empty

            Me.ContentLength64 = Me.GetContentLength

            ' A chunked Transfer-Encoding clears Content-Length, so both are never written
            ' together.
            If Me(KsHttpHeaderFields.GenTransferEncoding).ToLower.Contains("chunked") Then
                Me(KsHttpHeaderFields.EntContentLength) = String.Empty
            End If

            ' Keep-Alive header values are built only when none was set explicitly; with max and
            ' timeout both 0, keep-alive is taken out of Connection instead.
            If Me.HaederContainsHasKeepAlive Then
                ' if has keep alive

                If String.IsNullOrEmpty(Me(KsHttpHeaderFields.GenKeepAlive)) Then
                    If Me.KeepAliveMaxRequests = 0 And Me.KeepAliveTimeout = 0 Then
                        Me.RemoveKeepAliveFromConnection()
                    Else
                        Dim insert = String.Empty

                        If Me.KeepAliveMaxRequests > 0 Then
                            insert = "max=" & KeepAliveMaxRequests.ToString
                        End If

                        If Me.KeepAliveTimeout > 0 Then
                            insert = insert & ", timeout=" & KeepAliveTimeout.ToString
                        End If

                        ' Trimming ',' and ' ' from the start covers timeout alone: ", timeout=30"
                        ' becomes "timeout=30"; max=5 with timeout=30 gives "max=5, timeout=30".
                        insert = insert.TrimStart(", ".ToCharArray)

                        ' write to header
                        Me(KsHttpHeaderFields.GenKeepAlive) = insert
                    End If ' if has set keep alive options

                End If

            Else
                ' if not has keep alive
                If Not (String.IsNullOrEmpty(Me(KsHttpHeaderFields.GenKeepAlive))) Then

                    Dim LocalConn As String = Me(KsHttpHeaderFields.GenConnection)
                    LocalConn = LocalConn & ", Keep-Alive"

                    Me(KsHttpHeaderFields.GenConnection) = LocalConn.Trim(", ".ToCharArray)
                End If

            End If

            ' Header indexes 0 to 50 inclusive are written in index order; empty lines are
            ' skipped.
            For i As Integer = 0 To 50
                strReturn = GetHeaderLine(i, False)
                If strReturn.Length > 0 Then
                    LocalTransportedHeader.AppendLine(strReturn)
                End If
            Next

            ' AppendLine uses Environment.NewLine; this empty line ends the header block before
            ' the body.
            LocalTransportedHeader.AppendLine()

            Dim oms As New System.IO.MemoryStream
            Dim BuildData As Byte() = _Enc.GetBytes(LocalTransportedHeader.ToString)
            oms.Write(BuildData, 0, BuildData.Length)

            Dim intRead As Integer = 0
            ' Upper bound 1024*1024-1-3 gives a buffer of 1,048,573 bytes, since a VB array bound
            ' is the last index.
            Dim rData(1024 * 1024 - 1 - 3) As Byte ' the 3 Byte is for headcode in CLASS_Tcph from INTRN_server or CLIENT

            _ContentData.Position = 0

            ' Rewinding the body to position 0 means every call sends the body from the start; the
            ' loop stops at the first read shorter than the buffer.
            Do
                intRead = _ContentData.Read(rData, 0, rData.Length)
                oms.Write(rData, 0, intRead)

                If intRead < rData.Length Then Exit Do

            Loop

            Return oms.ToArray

        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    Public Overloads Function ToTransportData(OnlyHeader As Boolean) As Byte()
        Try
            If _MethodEnum = KsHttpMethods.Unknown Then
                Return New Byte() {}
            End If

            If URI.Length = 0 Then
                Return New Byte() {}
            End If

            If Protocol.Length = 0 Then
                'If he polls HTTP/1.1 is set 
                Return New Byte() {}
            End If

            Dim LocalTransportedHeader As New System.Text.StringBuilder()

            LocalTransportedHeader.AppendLine(KsHttpHelpers.GetHttpMethod(_MethodEnum) & " " & _URI & " " & _Protocol)
            ' corresponds with the first http_request Line

            ' generate rest of the http header
            Dim strReturn As String = String.Empty

            ' Unlike the parameterless overload, this one neither refreshes ContentLength64 nor
            ' clears Content-Length for chunked transfer.
            If Me.HaederContainsHasKeepAlive Then
                ' if has keep alive

                If String.IsNullOrEmpty(Me(KsHttpHeaderFields.GenKeepAlive)) Then
                    If Me.KeepAliveMaxRequests = 0 And Me.KeepAliveTimeout = 0 Then
                        Me.RemoveKeepAliveFromConnection()
                    Else
                        Dim insert = String.Empty

                        If Me.KeepAliveMaxRequests > 0 Then
                            insert = "max=" & KeepAliveMaxRequests.ToString
                        End If

                        If Me.KeepAliveTimeout > 0 Then
                            insert = insert & ", timeout=" & KeepAliveTimeout.ToString
                        End If

                        insert = insert.TrimStart(", ".ToCharArray)

                        ' write to header
                        Me(KsHttpHeaderFields.GenKeepAlive) = insert
                    End If ' if has set keep alive options

                End If

            Else
                ' if not has keep alive
                If Not (String.IsNullOrEmpty(Me(KsHttpHeaderFields.GenKeepAlive))) Then

                    Dim LocalConn As String = Me(KsHttpHeaderFields.GenConnection)
                    LocalConn = LocalConn & ", Keep-Alive"

                    Me(KsHttpHeaderFields.GenConnection) = LocalConn.Trim(", ".ToCharArray)
                End If

            End If

            For i As Integer = 0 To 50
                strReturn = GetHeaderLine(i, False)
                If strReturn.Length > 0 Then
                    LocalTransportedHeader.AppendLine(strReturn)
                End If
            Next

            LocalTransportedHeader.AppendLine()

            ' With OnlyHeader the body stream is neither read nor repositioned.
            If Not OnlyHeader Then
                ' Abarbeiten der Header
                Dim oms As New System.IO.MemoryStream
                Dim BuildData As Byte() = _Enc.GetBytes(LocalTransportedHeader.ToString)
                oms.Write(BuildData, 0, BuildData.Length)

                Dim intRead As Integer = 0
                Dim rData(1024 * 1024 - 1 - 3) As Byte ' the 3 Byte is for headcode in CLASS_Tcph from INTRN_server or CLIENT

                _ContentData.Position = 0

                Do
                    intRead = _ContentData.Read(rData, 0, rData.Length)
                    oms.Write(rData, 0, intRead)

                    If intRead < rData.Length Then Exit Do

                Loop

                Return oms.ToArray

            Else
                Return _Enc.GetBytes(LocalTransportedHeader.ToString)

            End If

        Catch ex As Exception
            Return New Byte() {}
        End Try

    End Function

#End Region

#Region " protected member "

    Protected Overrides Function ParseHeader(ByVal Data As String) As Boolean

        Try
            Dim ret As Boolean = True

            Dim oms As New System.IO.MemoryStream(_Enc.GetBytes(Data))
            Dim oread As New System.IO.StreamReader(oms, _Enc)

            Dim oLine As String = Nothing
            Dim _sLine As Boolean = False
            Dim strReq As String = String.Empty

            ' Erste zeile Übernehmen
            Do
                ' Zeile einlesen
                oLine = oread.ReadLine()

                ' Only the first non-blank line is the request line; every other line, including
                ' blank lines before it and the final Nothing (which becomes ""), goes to
                ' SetHeaderLine.
                If (String.Empty & oLine).Trim.Length > 0 And Not (_sLine) Then
                    strReq = (String.Empty & oLine).Trim
                    _sLine = True

                Else
                    'nachfolgende Zeilen einordnen
                    SetHeaderLine(String.Empty & "" & oLine)

                End If

                ' Leerzeile ?
                If oLine Is Nothing Then Exit Do
                '----------------------------------

            Loop

            ' The request line is split on single spaces, so "GET /a HTTP/1.1" gives three parts;
            ' fewer than three throws, the catch returns False, and method and headers set so far
            ' stay in place.
            Dim fetLine() As String = strReq.Split(" ".ToCharArray()(0))

            _ParsedMethod = fetLine(0)
            _MethodEnum = KsHttpMethods.Unknown
            ' Matching is case-insensitive against GetHttpMethod(1..8); no match leaves Unknown,
            ' while _ParsedMethod keeps the text as received.
            For i As Integer = 1 To 8
                If fetLine(0).ToUpper.Trim.Equals(KsHttpHelpers.GetHttpMethod(i)) Then
                    _MethodEnum = CType(i, KsHttpMethods)
                    Exit For
                End If

            Next

            _URI = (String.Empty & fetLine(1)).Trim
            _Protocol = (String.Empty & fetLine(2)).Trim

            Return ret

        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

#Region " additional public methods "

    ''' <summary>
    ''' Für REQUEST.TotalRequestURL, gibt den HOST RequestString als String zurück, welcher im RequestURL übergeben worden ist.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetServerOfTotReqStr() As String
        Try
            Dim retString As String = String.Empty

            If _RequestString.Length = 0 Then Return String.Empty

            If _RequestString.ToLower.StartsWith("http://") Then
                retString = _RequestString.Substring(7, _RequestString.Length - 7)

            ElseIf _RequestString.ToLower.StartsWith("https://") Then
                retString = _RequestString.Substring(8, _RequestString.Length - 8)

            Else
                retString = _RequestString

            End If

            Dim iPos As Integer = retString.IndexOf("/")
            If iPos > -1 Then
                retString = retString.Substring(0, iPos)

            End If

            iPos = retString.IndexOf(":")
            If iPos > -1 Then
                retString = retString.Substring(0, iPos)

            End If

            Return retString

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Für REQUEST.TotalRequestURL, gibt die HOST RequestPortnummer als Zahl zurück, welche im RequestURL übergeben worden ist.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPortOfTotReqStr() As Integer
        Try
            Dim retString As String = String.Empty

            Dim retPort As Integer = 80

            If _RequestString.Length = 0 Then Return retPort

            If _RequestString.ToLower.StartsWith("http://") Then
                retString = _RequestString.Substring(7, _RequestString.Length - 7)
                retPort = 80

            ElseIf _RequestString.ToLower.StartsWith("https://") Then
                retString = _RequestString.Substring(8, _RequestString.Length - 8)
                retPort = 443

            Else
                retString = _RequestString

            End If

            Dim iPos As Integer = retString.IndexOf("/")
            If iPos > -1 Then
                retString = retString.Substring(0, iPos)

            End If

            iPos = retString.IndexOf(":")
            If iPos > -1 Then
                Dim numString As String = retString.Substring(iPos + 1, retString.Length - (iPos + 1))
                Dim parsedPort As Integer
                ' A non-numeric port keeps the scheme default.
                If Integer.TryParse(numString, parsedPort) Then
                    retPort = parsedPort
                End If

            End If

            Return retPort

        Catch ex As Exception
            ' 0 is returned only on an exception, never from parsing.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Für REQUEST.TotalRequestURL, gibt den kompletten HOST Endpoint als String zurück, welcher im RequestURL übergeben worden ist.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEndPointOfTotReqStr() As String
        Try
            Return GetServerOfTotReqStr() & ":" & GetPortOfTotReqStr()
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Gibt den passenden URI der Request als String zurück, auch wenn er in der TotalRequestURL (oder RequestString) auf einem anderen richtigen Server: x liegt.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUriOfTotReqStr() As String
        Try
            Dim retString As String = String.Empty

            If _RequestString.Length = 0 Then Return String.Empty

            If _RequestString.ToLower.StartsWith("http://") Then
                retString = _RequestString.Substring(7, _RequestString.Length - 7)

            ElseIf _RequestString.ToLower.StartsWith("https://") Then
                retString = _RequestString.Substring(8, _RequestString.Length - 8)

            Else
                retString = _RequestString

            End If

            Dim iPos As Integer = retString.IndexOf("/")
            Dim uPos As Integer = retString.IndexOf("?")

            If iPos > -1 Then

                If uPos < 0 Then
                    retString = retString.Substring(iPos, retString.Length - iPos)
                Else
                    ' A "?" before the first "/" makes the length negative, and the catch returns
                    ' "".
                    retString = retString.Substring(iPos, uPos - iPos)
                End If

            Else
                retString = String.Empty

            End If

            Return retString

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' For this REQUEST.TotalRequestURL Gibt als eine String-Variable die Parameter des Neben dem angeforderten URI zurück gegeben wurden.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParamStrOfTotReqStr() As String
        Try
            Dim retString As String = String.Empty

            If _RequestString.Length = 0 Then Return String.Empty

            If _RequestString.ToLower.StartsWith("http://") Then
                retString = _RequestString.Substring(7, _RequestString.Length - 7)

            ElseIf _RequestString.ToLower.StartsWith("https://") Then
                retString = _RequestString.Substring(8, _RequestString.Length - 8)

            Else
                retString = _RequestString

            End If

            Dim iPos As Integer = retString.IndexOf("?")
            If iPos < 0 Then
                retString = String.Empty

            Else
                retString = retString.Substring(iPos + 1, retString.Length - (iPos + 1))

            End If

            Return retString

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Deep copy by a binary serialize and deserialize round trip; returns Nothing if any part
    ''' fails to serialize.
    ''' </summary>
    Public Function MyClone() As KsHttpRequest
        Try
            Dim OversBinFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim OverSerializeStream As New System.IO.MemoryStream
            OversBinFormatter.Serialize(OverSerializeStream, Me)
            OverSerializeStream.Position = 0

            Return CType(OversBinFormatter.Deserialize(OverSerializeStream), KsHttpRequest)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#End Region

End Class
End Namespace
