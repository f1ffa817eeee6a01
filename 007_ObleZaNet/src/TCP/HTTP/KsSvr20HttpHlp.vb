Imports System.Runtime.CompilerServices

Namespace TCP.HTTP

  ''' <summary>
  ''' Common-2.0 Helperklasse für TCP/HTTP Anwendungen. 
  ''' Sie unterstützt die unterscheidbare Verarbeitung für Datensätze oder reine Datenstromverarbeitung per Datenverarbeitungsmodus.
  ''' </summary>
  Public Class KsSvr20HttpHlp

    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function sHttpUrlParse(URL As String, ByRef Host As String, ByRef Port As Integer,
            ByRef UseSSL As Boolean) As Boolean
      ' VB copies literals passed to ByRef parameters into temporaries, so the extra outputs are
      ' discarded. Synchronized on a shared method locks the type, so all calls to the shared
      ' overloads run one at a time.
      Return sHttpUrlParse(URL, Host, Port, UseSSL, "", "", "", "", "")
    End Function
    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port, den Pfad und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <param name="Path">Rückgabe. Der extrahierte Pfad</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function sHttpUrlParse(URL As String, ByRef Host As String, ByRef Port As Integer,
            ByRef UseSSL As Boolean, ByRef Path As String) As Boolean
      Return sHttpUrlParse(URL, Host, Port, UseSSL, Path, "", "", "", "")
    End Function
    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port, den Pfad, die Queryzeichenkette und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <param name="Path">Rückgabe. Der extrahierte Pfad</param>
    ''' <param name="Query">Rückgabe. Der extrahierten Queryteil</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function sHttpUrlParse(URL As String, ByRef Host As String, ByRef Port As Integer,
            ByRef UseSSL As Boolean, ByRef Path As String, ByRef Query As String) As Boolean
      Return sHttpUrlParse(URL, Host, Port, UseSSL, Path, Query, "", "", "")
    End Function
    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port, den Pfad, die Queryzeichenkette 
    ''' und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <param name="Path">Rückgabe. Der extrahierte Pfad</param>
    ''' <param name="Query">Rückgabe. Der extrahierten Queryteil</param>
    ''' <param name="Resource">Rückgabe. Der ggf. vorhandene Resourcebezeichner</param>
    ''' <param name="User">Rückgabe. Benutzername, falls in der URL angegeben.</param>
    ''' <param name="Pwd">Rückgabe. Kennwort, falls in der URL angegeben.</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function sHttpUrlParse(
                                       URL As String,
                                       ByRef Host As String,
                                       ByRef Port As Integer,
                                       ByRef UseSSL As Boolean,
                                       ByRef Path As String,
                                       ByRef Query As String,
                                       ByRef Resource As String,
                                       ByRef User As String,
                                       ByRef Pwd As String
                                          ) As Boolean

      Dim P1 As Integer, HostLine As String, SrvLine As String, Ok As Boolean

      Try
        Ok = True
        URL = (String.Empty & URL).Trim()

        If String.IsNullOrEmpty(URL) Then Ok = False : Exit Try

        ' The scheme match ignores case, and any scheme other than http or https returns False.
        ' The default port set here is replaced only by an explicit port that parses as an
        ' integer.
        If (True = URL.ToUpper.StartsWith("HTTP://")) Then

          UseSSL = False
          URL = URL.Substring(7)
          Port = 80

        ElseIf (True = URL.ToUpper.StartsWith("HTTPS://")) Then

          UseSSL = True
          URL = URL.Substring(8)
          Port = 443

        Else

          Ok = False : Exit Try

        End If

        ' Resource, User and Pwd, and Query when the path holds no '?', are assigned only when
        ' present. Callers must set them beforehand if they rely on their content.
        HostLine = String.Empty
        ' The fragment is removed first so that a '/', '?' or '@' inside it cannot affect the
        ' later splits.
        P1 = URL.IndexOf("#") : If (P1 > -1) Then
          Try : Resource = URL.Substring(P1 + 1) : Catch : Resource = String.Empty : End Try
          URL = URL.Substring(0, P1)
        End If

        P1 = URL.IndexOfAny(New Char() {"/"c, "?"c})
        ' P1 < 1 covers both a missing '/' or '?' and one right after the scheme. The whole rest then
        ' counts as host part, and Path defaults to "/".
        If (P1 < 1) Then
          Path = "/" : Query = String.Empty
          HostLine = URL
        Else
          HostLine = URL.Substring(0, P1)
          Path = URL.Substring(P1)
          ' Path keeps its leading '/', and only the text after the first '?' becomes Query.
          P1 = Path.IndexOf("?") : If (P1 > -1) Then
            Try : Query = Path.Substring(P1 + 1) : Catch : Query = String.Empty : End Try
            Path = Path.Substring(0, P1)
          End If
          If (Path.Length = 0) Then Path = "/"
        End If

        P1 = HostLine.IndexOf("@")
        ' P1 > 0 requires a non-empty user part. The password is split at the first ':', so it may
        ' itself contain ':'.
        If (P1 > 0) Then
          SrvLine = HostLine.Substring(0, P1)
          HostLine = HostLine.Substring(P1 + 1)

          P1 = SrvLine.IndexOf(":")
          If (P1 > 0) Then
            User = SrvLine.Substring(0, P1)
            Try : Pwd = SrvLine.Substring(P1 + 1) : Catch : Pwd = String.Empty : End Try
          Else
            User = SrvLine
          End If
        End If

        P1 = HostLine.IndexOf(":")
        ' A port that does not parse leaves the scheme default in place but is still cut off Host.
        If (P1 > 0) Then
          Dim Ports As String = HostLine.Substring(P1 + 1)
          Dim ConvPort As Integer
          If Integer.TryParse(Ports, ConvPort) Then Port = ConvPort
          Host = HostLine.Substring(0, P1)
        Else
          Host = HostLine
        End If

      Catch ExGlob As Exception

        ' Any exception yields False, and outputs assigned before it keep their values.
        Ok = False : Exit Try

      End Try


      Return Ok
    End Function

    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function HttpUrlParse(URL As String, ByRef Host As String, ByRef Port As Integer,
            ByRef UseSSL As Boolean) As Boolean
      ' These instance overloads repeat the shared parsing. Here Synchronized locks only this
      ' instance, so calls on different objects do not block each other.
      Return HttpUrlParse(URL, Host, Port, UseSSL, "", "", "", "", "")
    End Function
    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port, den Pfad und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <param name="Path">Rückgabe. Der extrahierte Pfad</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function HttpUrlParse(URL As String, ByRef Host As String, ByRef Port As Integer,
            ByRef UseSSL As Boolean, ByRef Path As String) As Boolean
      Return HttpUrlParse(URL, Host, Port, UseSSL, Path, "", "", "", "")
    End Function
    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port, den Pfad, die Queryzeichenkette und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <param name="Path">Rückgabe. Der extrahierte Pfad</param>
    ''' <param name="Query">Rückgabe. Der extrahierten Queryteil</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function HttpUrlParse(URL As String, ByRef Host As String, ByRef Port As Integer,
            ByRef UseSSL As Boolean, ByRef Path As String, ByRef Query As String) As Boolean
      Return HttpUrlParse(URL, Host, Port, UseSSL, Path, Query, "", "", "")
    End Function
    ''' <summary>
    ''' Interpretiert eine URL und ermittelt den Servername, den Port, den Pfad, die Queryzeichenkette 
    ''' und die Kennzeichnung, ob das SSL-Protokoll verwendet werden soll.
    ''' </summary>
    ''' <param name="URL">Die auszuwertende URL</param>
    ''' <param name="Host">Rückgabe. Der DNS-Name oder die IP des Hosts</param>
    ''' <param name="Port">Rückgabe. Der Port, der für die Verbindung verwendet werden soll</param>
    ''' <param name="UseSSL">Rückgabe. Kennzeichen zur Verwendung der SSL-Verbindung</param>
    ''' <param name="Path">Rückgabe. Der extrahierte Pfad</param>
    ''' <param name="Query">Rückgabe. Der extrahierten Queryteil</param>
    ''' <param name="Resource">Rückgabe. Der ggf. vorhandene Resourcebezeichner</param>
    ''' <param name="User">Rückgabe. Benutzername, falls in der URL angegeben.</param>
    ''' <param name="Pwd">Rückgabe. Kennwort, falls in der URL angegeben.</param>
    ''' <returns>True==Ok, False==Fail</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function HttpUrlParse(
                                       URL As String,
                                       ByRef Host As String,
                                       ByRef Port As Integer,
                                       ByRef UseSSL As Boolean,
                                       ByRef Path As String,
                                       ByRef Query As String,
                                       ByRef Resource As String,
                                       ByRef User As String,
                                       ByRef Pwd As String
                                          ) As Boolean

      ' The parsing steps are identical to sHttpUrlParse, and the same order and output rules
      ' apply.
      Dim P1 As Integer, HostLine As String, SrvLine As String, Ok As Boolean

      Try
        Ok = True
        URL = (String.Empty & URL).Trim()

        If String.IsNullOrEmpty(URL) Then Ok = False : Exit Try

        If (True = URL.ToUpper.StartsWith("HTTP://")) Then

          UseSSL = False
          URL = URL.Substring(7)
          Port = 80

        ElseIf (True = URL.ToUpper.StartsWith("HTTPS://")) Then

          UseSSL = True
          URL = URL.Substring(8)
          Port = 443

        Else

          Ok = False : Exit Try

        End If

        HostLine = String.Empty
        P1 = URL.IndexOf("#") : If (P1 > -1) Then
          Try : Resource = URL.Substring(P1 + 1) : Catch : Resource = String.Empty : End Try
          URL = URL.Substring(0, P1)
        End If

        P1 = URL.IndexOfAny(New Char() {"/"c, "?"c})
        If (P1 < 1) Then
          Path = "/" : Query = String.Empty
          HostLine = URL
        Else
          HostLine = URL.Substring(0, P1)
          Path = URL.Substring(P1)
          P1 = Path.IndexOf("?") : If (P1 > -1) Then
            Try : Query = Path.Substring(P1 + 1) : Catch : Query = String.Empty : End Try
            Path = Path.Substring(0, P1)
          End If
          If (Path.Length = 0) Then Path = "/"
        End If

        P1 = HostLine.IndexOf("@")
        If (P1 > 0) Then
          SrvLine = HostLine.Substring(0, P1)
          HostLine = HostLine.Substring(P1 + 1)

          P1 = SrvLine.IndexOf(":")
          If (P1 > 0) Then
            User = SrvLine.Substring(0, P1)
            Try : Pwd = SrvLine.Substring(P1 + 1) : Catch : Pwd = String.Empty : End Try
          Else
            User = SrvLine
          End If
        End If

        P1 = HostLine.IndexOf(":")
        If (P1 > 0) Then
          Dim Ports As String = HostLine.Substring(P1 + 1)
          Dim ConvPort As Integer
          If Integer.TryParse(Ports, ConvPort) Then Port = ConvPort
          Host = HostLine.Substring(0, P1)
        Else
          Host = HostLine
        End If

      Catch ExGlob As Exception

        Ok = False : Exit Try

      End Try


      Return Ok
    End Function


  End Class


End Namespace
