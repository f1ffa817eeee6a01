Imports System.Net.Sockets
Imports System.Net

Namespace Clients.NTP
''' <summary>
''' Stellt den Client für die "Einfache Netzwerkzeit" dar.
''' </summary>
Public Class KsNtpClient
    ' Ntp-Konstanten:
    Private Const NTP_PORT As Int32 = 123
    ''' <summary>
    ''' Request and reply are both 48 bytes. The same buffer is sent and is then overwritten by the
    ''' reply.
    ''' </summary>
    Private Const NTP_PAKETSIZE As Int32 = 48
    ''' <summary>
    ''' Start of the transmit timestamp: 4 bytes of whole seconds, then 4 bytes of fraction, most
    ''' significant byte first.
    ''' </summary>
    Private Const NTP_TRANSMIT_TS_OFFSET As Int32 = 40

    ' NtpServer-Konstante:
    Public Const DEFAULT_NTP_SERVER As String = "de.pool.ntp.org"

    ' Member:
    Private ReadOnly _BaseDateTime As DateTime
    Private _SendTimeOut As Int32
    Private _RecTimeOut As Int32
    Private _DefaultNtpSvr As String
    Private _ReqTime As TimeSpan
    Private _LastExcpt As Exception
    Private _TimeCorrection As Boolean

#Region "Member"

    ''' <summary>
    ''' Liefert oder setzt den Wert der ReceiveTimeout-Eigenschaft eines Sockets.
    ''' </summary>
    ''' <value>Fomeinheit: Millisekunden (Angabe von 0 deaktiviert die Eigenschaft)</value>
    ''' <returns>Fomeinheit: Millisekunden (Angabe von 0 deaktiviert die Eigenschaft)</returns>
    ''' <remarks>Diese Eigenschaft ordnet auszugebende Daten zu eingehende Daten zu.</remarks>
    ''' <see cref="System.Net.Sockets.Socket.ReceiveTimeout"/>
    Public Property TimeoutReceive() As Int32
        Get
            Return _RecTimeOut
        End Get
        Set(ByVal value As Int32)
            ' Negative values are stored as 0, and the socket then waits without a time limit.
            If value < 0 Then value = 0
            _RecTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Liefert oder setzt den Wert der SendTimeout-Eigenschaft eines Sockets.
    ''' </summary>
    ''' <value>Fomeinheit: Millisekunden (Angabe von 0 deaktiviert die Eigenschaft)</value>
    ''' <returns>Fomeinheit: Millisekunden (Angabe von 0 deaktiviert die Eigenschaft)</returns>
    ''' <remarks>Diese Eigenschaft ordnet eingehende Daten zu ausgegebenen Daten zu. </remarks>
    ''' <see cref="System.Net.Sockets.Socket.SendTimeout"/>
    Public Property TimeoutSend() As Int32
        Get
            Return _SendTimeOut
        End Get
        Set(ByVal value As Int32)
            If value < 0 Then value = 0
            _SendTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Schalter, der angibt, ob die halbe Requestzeit zur Netzwerkzeit addiert werden soll.
    ''' </summary>
    ''' <value>True: Netzwerkzeit um halbe Requestdauer erhöhen; False: Zeiterfassung 1 : 1</value>
    ''' <returns>True: Netzwerkzeit um halbe Requestdauer erhöhen; False: Zeiterfassung 1 : 1</returns>
    ''' <remarks>Empfohlen ist der Status "True". Der Fehler sollte aber unter normalen Umständen vernachlässigbar sein.</remarks>
    Public Property TimeCorrection() As Boolean
        Get
            Return _TimeCorrection
        End Get
        Set(ByVal value As Boolean)
            _TimeCorrection = value
        End Set
    End Property

    ''' <summary>
    ''' Die Dauer des letzten Requests.
    ''' </summary>
    ''' <value>Einheit: Millisekunden</value>
    ''' <returns>Einheit: Millisekunden</returns>
    ''' <remarks>Dieser Wert wird gesetzt, sobald ein Request ausgeführt wurde. Bei erstmaliger Erzeugung der 
    ''' KsNtpClient-Instanz hat der Wert "0" (Null).</remarks>
    Public ReadOnly Property LastRequestDuration() As Int32
        Get
            ' Clamped so that CInt cannot overflow on very long requests.
            If _ReqTime.TotalMilliseconds > Int32.MaxValue Then Return Int32.MaxValue
            Return CInt(_ReqTime.TotalMilliseconds)
        End Get
    End Property

    ''' <summary>
    ''' Liefert einen Wert, der angibt, ob bei letzten Request eine Exception ausgelöst wurde.
    ''' </summary>
    ''' <value>True: Exception bei letztem Request ausgelöst; False: Keine Ausnahme bei letztem Request</value>
    ''' <returns>True: Exception bei letztem Request ausgelöst; False: Keine Ausnahme bei letztem Request</returns>
    ''' <remarks>Wird immer zurückgesetzt, sobald ein neuer Request gemacht wird.</remarks>
    Public ReadOnly Property HasLastException() As Boolean
        Get
            Return Not _LastExcpt Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Liefert die letzte aufgetretene Exception.
    ''' </summary>
    ''' <value>Exception, die bei letztem Request ausgelöst wurde</value>
    ''' <returns>Exception, die bei letztem Request ausgelöst wurde</returns>
    ''' <remarks>Nur bei gesetzter Member-Variable "HasLastException" erfüllt.</remarks>
    Public ReadOnly Property LastException() As Exception
        Get
            Return _LastExcpt
        End Get
    End Property

    ''' <summary>
    ''' Die Bezeichnung des standardmäßig verwendeten Network-Time-Servers.
    ''' </summary>
    ''' <value>Bei Angabe von "String.Empty" wird "de.pool.ntp.org" automatisch zugewiesen.</value>
    ''' <returns>Bei Angabe von "String.Empty" wird "de.pool.ntp.org" automatisch zugewiesen.</returns>
    Public Property StandardNtpServer() As String
        Get
            ' Laden:
            Return _DefaultNtpSvr
        End Get
        Set(ByVal value As String)
            ' Speichern:
            _DefaultNtpSvr = (String.Empty & value).Trim()
            ' The concatenation above turns Nothing into an empty string, so Nothing, empty and
            ' blank values all fall back to the default server.
            If String.IsNullOrEmpty(_DefaultNtpSvr) Then
                _DefaultNtpSvr = DEFAULT_NTP_SERVER
            End If
        End Set
    End Property

#End Region
#Region "Methoden/Funktionen"

#Region "Konstruktor"

    ''' <summary>
    ''' Erzeugt eine neue, jungfräuliche Instanz der Client-Klasse.
    ''' </summary>
    Public Sub New()
        ' Member Setzen:
        _SendTimeOut = 0
        _RecTimeOut = 0
        _ReqTime = New TimeSpan
        ' Timestamps are counted from this date. Its Kind is Unspecified, which ToLocalTime treats
        ' as UTC.
        _BaseDateTime = New DateTime(1900, 1, 1)
        _TimeCorrection = True ' Standardmäßig die halbe Request-Dauer zur Antwortzeit addieren!
        _DefaultNtpSvr = KsNtpClient.DEFAULT_NTP_SERVER
    End Sub

#End Region

#Region "Netzwerkzeiten"

    Public Function GetNetworkTimeUTC() As DateTime
        ' The status is passed as a temporary copy and discarded, so check HasLastException
        ' instead.
        Return Me.GetNetworkTimeUTC(False)
    End Function

    Public Function GetNetworkTimeUTC(ByRef IsOk As Boolean) As DateTime
        Return Me.GetNetworkTimeUTC(_DefaultNtpSvr, IsOk)
    End Function

    Public Function GetNetworkTimeUTC(ByVal ntpServer As String, _
                                      ByRef IsOk As Boolean) As DateTime
        Dim Result As DateTime
        ' Get Ust:
        Try
            IsOk = True
            ' Cleared before every request so that HasLastException describes only this call.
            _LastExcpt = Nothing
            Dim rq As TimeSpan = GetNetworkTimeStamp(ntpServer)
            Result = _BaseDateTime.Add(rq)
        Catch ex As Exception
            _LastExcpt = ex
            IsOk = False
        End Try
        ' On failure Result keeps the default DateTime, so callers must check IsOk.
        Return Result
    End Function

    Public Function GetNetworkTimeLocal() As DateTime
        Return Me.GetNetworkTimeLocal(False)
    End Function

    Public Function GetNetworkTimeLocal(ByRef IsOk As Boolean) As DateTime
        Dim Result As DateTime

        Try
            IsOk = True

            ' Get Lst:
            Result = Me.GetNetworkTimeLocal(_DefaultNtpSvr, IsOk)

        Catch ex As Exception
            IsOk = False
        End Try
        Return Result
    End Function

    Public Function GetNetworkTimeLocal(ByVal ntpServer As String, _
                                        ByRef IsOk As Boolean) As DateTime
        Dim result As DateTime
        result = Me.GetNetworkTimeUTC(ntpServer, IsOk)

        ' Localtime:
        result = result.ToLocalTime()
        Return result
    End Function

#End Region

#Region "Private Methoden"

    ''' <summary>
    ''' Holt die Zeit von dem standardmäßig eingestellten (oder explizit übergebener) Network-Time-Server.
    ''' </summary>
    Private Function GetNetworkTimeStamp(ByVal ntpServer As String) As TimeSpan
        Dim ntpserverip() As IPAddress

        If String.IsNullOrEmpty(ntpServer) Then
            Throw New ArgumentNullException("ntpServer", "Keine ntp-Server-Bezeichnung angegeben!")
        End If

        ' Throws for host names that cannot be resolved. The caller stores that exception in
        ' LastException.
        ntpserverip = Dns.GetHostEntry(ntpServer).AddressList
        If ntpserverip Is Nothing OrElse ntpserverip.Length = 0 Then
            Throw New ArgumentException("Die ntp-Server-Adresse """ & ntpServer & """ konnte nicht aufgelöst werden!", ntpServer)
        End If

        ' Get Ust:
        Dim rcvBuf As Byte() = New Byte(NTP_PAKETSIZE - 1) {}
        ' Header byte of the request. The remaining 47 bytes stay zero.
        rcvBuf(0) = &H1B
        ' The first resolved IPv4 address is used, because the socket is IPv4.
        Dim targetIp As IPAddress = ntpserverip(0)
        For Each addr As IPAddress In ntpserverip
            If addr.AddressFamily = AddressFamily.InterNetwork Then
                targetIp = addr
                Exit For
            End If
        Next
        Dim remoteEndPoint As IPEndPoint = New IPEndPoint(targetIp, NTP_PORT)
        Dim socket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Try


            With socket
                ' A value of 0 lets Receive block until a reply arrives.
                .ReceiveTimeout = _RecTimeOut
                .SendTimeout = _SendTimeOut

                Try
                    Dim reqStart As DateTime = DateTime.UtcNow
                    .Connect(remoteEndPoint)
                    ' Restarted after Connect, which for UDP only fixes the peer, so the measured
                    ' duration covers only Send and Receive.
                    reqStart = DateTime.UtcNow
                    .Send(rcvBuf)
                    .Receive(rcvBuf)

                    _ReqTime = DateTime.UtcNow.Subtract(reqStart)
                Catch ex As Exception
                    ' After a failed request LastRequestDuration reads 0.
                    _ReqTime = New TimeSpan
                    Throw ex
                End Try
            End With
        Finally
            If Not socket Is Nothing Then
                DirectCast(socket, IDisposable).Dispose()
            End If
        End Try
        Dim dsec As Long = 0
        Dim dfrag As Long = 0
        For i As Integer = 0 To 3
            ' Each step shifts the total left by one byte and appends the next one.
            dsec = &H100 * dsec Or (CType(rcvBuf(NTP_TRANSMIT_TS_OFFSET + i), Long))
        Next

        For i As Integer = 4 To 7
            dfrag = &H100 * dfrag Or (CType(rcvBuf(NTP_TRANSMIT_TS_OFFSET + i), Long))
        Next
        ' The fraction is in units of 1/2^32 second and is truncated to milliseconds. Example:
        ' dsec 3600 and dfrag &H80000000 give 3,600,000 + 500 = 3,600,500 ms.
        Dim resTime As Long = (dsec * 1000) + ((dfrag * 1000) \ &H100000000)
        Dim erg As TimeSpan = TimeSpan.FromTicks(resTime * TimeSpan.TicksPerMillisecond)

        ' Spargeschwindigkeit des Servers einberechnen:
        If _TimeCorrection Then
            ' Half the measured round trip: a request of 80 ms adds 40 ms to the result.
            Dim tdiff As New TimeSpan(_ReqTime.Ticks \ 2)
            erg = erg.Add(tdiff)
        End If

        Return erg
    End Function

#End Region

#End Region
End Class
End Namespace
