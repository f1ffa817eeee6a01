''' <summary>
''' Holds one entry from the server-list file. FromDataLine fills it from a pipe-separated line. The
''' line carries role flags, address, port, base URL, protocol, a name and a Base64-encoded remark.
''' The property setters keep the fields in shape: strings are trimmed and never Nothing, the port
''' is kept within 0 to 65535, and the online state is never negative. NwSettings creates a new
''' instance for each file line and keeps only those whose FromDataLine call returns True.
''' </summary>
Friend Class QuavitoSvrInfo
    Private _SvrBez As String = String.Empty
    Private _SvrBem As String = String.Empty
    Private _SvrIP As String = String.Empty
    Private _SvrPort As Integer = 0
    Private _SvrProtocoll As String = String.Empty
    Private _SvrBaseURL As String = String.Empty
    Private _SvrIsGateWay As Boolean = False
    Private _SvrIsNameSvr As Boolean = False
    Private _SvrIsUpdate As Boolean = False
    Private _SvrIsTIMGtw As Boolean = False
    Private _SvrIsDbSvr As Boolean = False
    ''' <summary>
    ''' FromDataLine never changes this value, so every parsed entry starts with IsOnline set to 8.
    ''' </summary>
    Private _OnlineState As Integer = 8

    Friend Property SvrBez() As String
        Get
            Return _SvrBez
        End Get
        Set(ByVal value As String)
            _SvrBez = (String.Empty + value).Trim
        End Set
    End Property
    Friend Property SvrBem() As String
        Get
            Return _SvrBem
        End Get
        Set(ByVal value As String)
            _SvrBem = (String.Empty + value).Trim
        End Set
    End Property
    Friend Property SvrIp() As String
        Get
            Return _SvrIP
        End Get
        Set(ByVal value As String)
            _SvrIP = (String.Empty + value).Trim
        End Set
    End Property
    Friend Property SvrPort() As Integer
        Get
            Return _SvrPort
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 become 0 and values above 65535 become 65535. For example, 70000 is
            ' stored as 65535 and -5 as 0.
            Select Case value
                Case Is < 1 : _SvrPort = 0
                Case Is > 65535 : _SvrPort = 65535
                Case Else : _SvrPort = value
            End Select
        End Set
    End Property

    Friend Property SvrProtocoll() As String
        Get
            Return _SvrProtocoll
        End Get
        Set(ByVal value As String)
            _SvrProtocoll = (String.Empty + value).Trim
        End Set
    End Property

    Friend Property SvrBaseURL() As String
        Get
            Return _SvrBaseURL
        End Get
        Set(ByVal value As String)
            _SvrBaseURL = (String.Empty + value).Trim
        End Set
    End Property

    Friend Property IsGateway() As Boolean
        Get
            Return _SvrIsGateWay
        End Get
        Set(ByVal value As Boolean)
            _SvrIsGateWay = value
        End Set
    End Property
    Friend Property IsNameServer() As Boolean
        Get
            Return _SvrIsNameSvr
        End Get
        Set(ByVal value As Boolean)
            _SvrIsNameSvr = value
        End Set
    End Property
    Friend Property IsUpdateServer() As Boolean
        Get
            Return _SvrIsUpdate
        End Get
        Set(ByVal value As Boolean)
            _SvrIsUpdate = value
        End Set
    End Property
    Friend Property IsTimGateway() As Boolean
        Get
            Return _SvrIsTIMGtw
        End Get
        Set(ByVal value As Boolean)
            _SvrIsTIMGtw = value
        End Set
    End Property
    Friend Property IsDbSvr() As Boolean
        Get
            Return _SvrIsDbSvr
        End Get
        Set(ByVal value As Boolean)
            _SvrIsDbSvr = value
        End Set
    End Property

    Friend Property IsOnline() As Integer
        Get
            Return _OnlineState
        End Get
        Set(ByVal value As Integer)
            ' Negative states are raised to 0, with no upper limit.
            If value < 0 Then value = 0
            _OnlineState = value
        End Set
    End Property

#Region "Methoden"
    Friend Function FromDataLine(ByVal Data As String) As Boolean
        Dim mSuccess As Boolean = True
        Dim sLn As String
        ' Concatenating with String.Empty turns Nothing into an empty string, so the Nothing that
        ' ends a file read is rejected as an empty line.
        sLn = (String.Empty + Data).Trim
        If sLn.Length = 0 Then
            mSuccess = False
        ElseIf sLn.StartsWith("'") Or sLn.ToLower.StartsWith("rem ") Then
            mSuccess = False
        Else
            Dim s() As String = Nothing
            Try
                s = sLn.Split("|".ToCharArray)
                ' A line needs exactly seven fields, which means six separators. With any other
                ' count, nothing is assigned and the result is False.
                If s.Length <> 7 Then
                    mSuccess = False
                    Exit Function
                End If
                ' The roles are found by searching the lower-cased first field for tokens that end
                ' in a semicolon. For example, "TNS;TUS;" sets IsNameServer and IsUpdateServer,
                ' while "tns" without the semicolon sets nothing.
                s(0) = s(0).ToLower
                _SvrIsDbSvr = s(0).IndexOf("tdb;") > -1
                _SvrIsGateWay = s(0).IndexOf("tdg;") > -1
                _SvrIsNameSvr = s(0).IndexOf("tns;") > -1
                _SvrIsTIMGtw = s(0).IndexOf("ttg;") > -1
                _SvrIsUpdate = s(0).IndexOf("tus;") > -1
                SvrIp = s(1)
                ' A property passed to a ByRef parameter is written back through its setter, so
                ' the parsed port is clamped. For example, "70000" gives 65535, and text that is
                ' not a number gives 0.
                If Not (Integer.TryParse(s(2), SvrPort)) Then SvrPort = 0
                SvrBaseURL = s(3)
                SvrProtocoll = s(4)
                SvrBez = s(5)
                Try
                    ' The remark is Base64 for UTF-16 little-endian text. An invalid encoding does
                    ' not reject the line; it stores "???" instead.
                    SvrBem = (New System.Text.UnicodeEncoding).GetString(System.Convert.FromBase64String(s(6)))
                Catch ex As Exception
                    SvrBem = "???"
                End Try

            Catch ex As Exception
                mSuccess = False
            End Try
        End If
        Return mSuccess
    End Function
#End Region ' Methoden
End Class
