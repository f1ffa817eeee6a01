' Holds one server entry and fills it from a pipe-separated text line. FromDataLine trims the line
' and skips blank or comment lines. It splits the rest into seven fields and derives the role
' flags from tokens in the first field. The remaining fields go through the property setters, so
' every string is trimmed and the port is clamped. The last field holds Base64 text that is
' decoded into the remark.
Imports System.Text
Friend Class QuavitoSvrInfo

#Region "Properties"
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
    ''' Starts at 8; the IsOnline setter only raises negative values to 0 and otherwise keeps
    ''' whatever it is given.
    ''' </summary>
    Private _OnlineState As Integer = 8

    Friend Property SvrBez() As String
        Get
            Return _SvrBez
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the field is never Nothing; the other string setters work the same way.
            _SvrBez = (String.Empty & value).Trim
        End Set
    End Property

    Friend Property SvrBem() As String
        Get
            Return _SvrBem
        End Get
        Set(ByVal value As String)
            _SvrBem = (String.Empty & value).Trim
        End Set
    End Property

    Friend Property SvrIp() As String
        Get
            Return _SvrIP
        End Get
        Set(ByVal value As String)
            _SvrIP = (String.Empty & value).Trim
        End Set
    End Property

    Friend Property SvrPort() As Integer
        Get
            Return _SvrPort
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 become 0 and values above 65535 become 65535, e.g. -5 gives 0 and
            ' 70000 gives 65535.
            Select Case value
                Case Is < 1
                    _SvrPort = 0
                Case Is > 65535
                    _SvrPort = 65535
                Case Else
                    _SvrPort = value
            End Select
        End Set
    End Property

    Friend Property SvrProtocoll() As String
        Get
            Return _SvrProtocoll
        End Get
        Set(ByVal value As String)
            _SvrProtocoll = (String.Empty & value).Trim
        End Set
    End Property

    Friend Property SvrBaseURL() As String
        Get
            Return _SvrBaseURL
        End Get
        Set(ByVal value As String)
            _SvrBaseURL = (String.Empty & value).Trim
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
            If value < 0 Then value = 0
            _OnlineState = value
        End Set
    End Property
#End Region

#Region "Factory-Funcs"

    Friend Function FromDataLine(ByVal Data As String) As Boolean
        ' ----------------------------------------------------------------
        ' Datum...: März 2011
        ' ----------------------------------------------------------------
        Dim _Return As Boolean = True
        ' Returns True only when a seven-field line was parsed. Blank lines, lines starting with
        ' an apostrophe or with "rem " in any letter case, wrong field counts and caught
        ' exceptions give False. A wrong field count leaves every field unchanged.
        Data = (String.Empty & Data).Trim

        If Data.Length = 0 Then
            _Return = False
        Else
            If Data.StartsWith("'") Or Data.ToLower.StartsWith("rem ") Then
                _Return = False
            Else
                Dim xFeld As String()
                xFeld = Nothing
                Try
                    ' Splitting on "|" must yield exactly seven fields: role tokens, address,
                    ' port, base URL, protocol, name and Base64 remark; a "|" inside any value
                    ' changes the count and rejects the line.
                    xFeld = Data.Split("|".ToCharArray)
                    If xFeld.Length <> 7 Then
                        _Return = False
                    Else
                        xFeld(0) = xFeld(0).ToLower

                        ' Roles are matched as substrings of the lower-cased first field, each
                        ' token including its semicolon, so "TDB;tns;" sets IsDbSvr and
                        ' IsNameServer and clears the other three flags.
                        _SvrIsDbSvr = xFeld(0).IndexOf("tdb;") > -1
                        _SvrIsGateWay = xFeld(0).IndexOf("tdg;") > -1
                        _SvrIsNameSvr = xFeld(0).IndexOf("tns;") > -1
                        _SvrIsTIMGtw = xFeld(0).IndexOf("ttg;") > -1
                        _SvrIsUpdate = xFeld(0).IndexOf("tus;") > -1
                        SvrIp = xFeld(1)
                        ' SvrPort is passed ByRef, so the parsed number goes through the setter's
                        ' clamp; a failed parse yields 0, e.g. "99999" ends as 65535 and "80a" as
                        ' 0.
                        If Not Integer.TryParse(xFeld(2), SvrPort) Then
                            SvrPort = 0
                        End If
                        SvrBaseURL = xFeld(3)
                        SvrProtocoll = xFeld(4)
                        SvrBez = xFeld(5)
                        Try
                            ' The remark is decoded as UTF-16 little-endian text; invalid Base64
                            ' leaves "???" instead of failing the whole line.
                            SvrBem = New UnicodeEncoding().GetString(Convert.FromBase64String(xFeld(6)))
                        Catch ex As Exception
                            SvrBem = "???"
                        End Try
                    End If
                Catch ex As Exception
                    _Return = False
                End Try
            End If
        End If

        Return _Return
    End Function

#End Region

End Class
