' Splits an HTTP or HTTPS address into host, port and SSL flag. The constructor and ParseURL fill
' the same private fields, and the read-only properties expose them. A parse error resets all four
' fields to empty, zero or False.
Namespace Data.Http
  '''<summary>Beschreift/Repräsentiert eine Http/Https URL</summary>
  Public Structure KsHttpConnData
    Private _URL As String
    Private _HOST As String
    Private _UseSSL As Boolean
    Private _Port As Integer
    ''' <summary>Konstruktor - verarbeitet die übergebene URL</summary>
    ''' <param name="URL">Die zu verarbeitende URL</param>
    Public Sub New(ByVal URL As String)
      ' The Boolean result is discarded here; callers detect failure by an empty Host and Port 0.
      ParseURL(URL)
    End Sub
    ''' <summary>Host-Namen</summary>
    Public ReadOnly Property Host() As String
      Get
        ' Concatenation returns an empty string instead of Nothing for a default structure that
        ' was never parsed.
        Return "" + _HOST
      End Get
    End Property
    ''' <summary>Port-Nummer des Servers</summary>
    Public ReadOnly Property Port() As Integer
      Get
        Return _Port
      End Get
    End Property
    ''' <summary>Gibt an ob SSL/Https verwendet wird.</summary>
    Public ReadOnly Property UseSSL() As Boolean
      Get
        Return _UseSSL
      End Get
    End Property
    ''' <summary>Die verwendete URL</summary>
    Public ReadOnly Property URL() As String
      Get
        Return "" + _URL
      End Get
    End Property
    ''' <summary>Parsed die übergebene URL und füllt den Host, Port, protocol</summary>
    ''' <param name="URL">Die zu verarbeitende URL</param>
    Public Function ParseURL(ByVal URL As String) As Boolean
      Dim xHelp As Integer
      Dim xstr As String
      Try
        ParseURL = True
        _URL = ("" & URL).Trim
        ' The check is case-insensitive; any other or missing scheme counts as plain HTTP.
        _UseSSL = _URL.ToUpper.StartsWith("HTTPS://")
        xstr = String.Empty
        xHelp = _URL.IndexOf("://")
        ' If a '/', '?' or '#' occurs before '://', that '://' belongs to a path or query, so the
        ' whole string is treated as having no scheme.
        If xHelp < 0 OrElse _URL.IndexOfAny(New Char() {"/"c, "?"c, "#"c}) < xHelp Then
          xstr = _URL
        Else : xstr = _URL.Substring(xHelp + 3)
        End If
        ' The host part ends at the first path, query or fragment delimiter.
        xHelp = xstr.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        If xHelp < 0 Then
          _HOST = xstr
        Else : _HOST = xstr.Substring(0, xHelp)
        End If
        xHelp = _HOST.IndexOf(":")
        If xHelp < 0 Then
          ' Without an explicit port, the default follows the scheme: 443 for HTTPS, 80 otherwise.
          If _UseSSL Then
            _Port = 443
          Else : _Port = 80
          End If
        Else
          ' A host part "srv:8443" gives port 8443 and host "srv"; non-numeric port text throws
          ' and ends in the Catch, and values above 65535 are capped.
          _Port = Integer.Parse(_HOST.Substring(xHelp + 1))
          If _Port > 65535 Then _Port = 65535
          _HOST = _HOST.Substring(0, xHelp)
        End If
      Catch ex As Exception
        _HOST = String.Empty
        _Port = 0
        _UseSSL = False
        _URL = String.Empty
        ParseURL = False
      End Try
    End Function
  End Structure
End Namespace
