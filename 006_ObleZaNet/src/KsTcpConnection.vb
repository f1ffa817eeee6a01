' Wraps a TcpClient connection to one host and port, optionally with a TLS layer, and offers
' synchronized methods to connect, send and receive bytes, strings or stream slices. Connect(Host,
' Port, SSL) checks and stores the target, and the parameterless Connect then opens the client and
' applies the buffer sizes. The network stream, and the SslStream when SSL is set, are opened
' lazily by the first send or receive through OpenStreams. Each public send or receive clears
' _LastExcpt and refuses to start while _IsTransmit is set or the object is disposed or disposing;
' failures return False and leave the exception in _LastExcpt. Receives go through the delegate
' chosen by RecFunctionVers, which selects one of three read strategies, and ConnCheckType selects
' how IsConnected2 checks the link.
Option Explicit On
Option Strict On

Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Authentication
Imports System.Threading
Imports System.Runtime.CompilerServices

Partial Public Class KsTcpConnection : Implements IDisposable

#Region "Eigenschaften"
    'Common Properties
    Private _TcpConn As TcpClient     'Bestehende TCP-Client-Verbindung
    ''' <summary>
    ''' Applied to every TcpClient opened by the parameterless Connect, and pushed at once to an
    ''' existing client by the setter.
    ''' </summary>
    Private _TcpRecBffSze As Int32    'Receive Buffersize
    Private _TcpSndBffSze As Int32    'Send Buffersize
    ''' <summary>
    ''' Created lazily by OpenStreams. A Nothing value here is what makes the send and receive
    ''' routines open the streams.
    ''' </summary>
    Private _NwStream As NetworkStream 'Networkstream
    ''' <summary>
    ''' Set only when _UseSSL is True. It wraps _NwStream and is then used for every read and write
    ''' instead of it.
    ''' </summary>
    Private _SslStream As SslStream 'NetworkstreamTLS
    Private _Host As String     'Server Adresse
    Private _Port As Int32      'Server Port
    Private _UseSSL As Boolean  'Use SSL-Stream?
    Private _instanceID As String 'Instance-ID für Diagnostik

    ''' <summary>
    ''' Clamped to 0..60000 by the LingerTime setter.
    ''' </summary>
    Private _LingerTime As Int32       'LingerTime or TcpClient
    ''' <summary>
    ''' Clamped to 0..300000 and copied to the TcpClient's ReceiveTimeout whenever a client exists.
    ''' </summary>
    Private _ReceiveTimeOut As Int32   'Time to Timeout Receive-Operation
    Private _SendTimeOut As Int32      'Time to Timeout Send-Operation
    ''' <summary>
    ''' Clamped to 0..60000 by ConnectingTimeOut.
    ''' </summary>
    Private _ConnTimeOut As Int32      'Time to Timeout Connect-Operation
    ''' <summary>
    ''' Upper bound, in milliseconds, on the polling loops in the receive variants, kept within
    ''' 0..2000.
    ''' </summary>
    Private _RecWaitTime As Int32      'Milliseconds to wait for new Data coming in

    ''' <summary>
    ''' Running totals. Each successful TcpSend adds its Count, and each receive routine adds the
    ''' bytes it read.
    ''' </summary>
    Private _TotalBytesSnd As Int64 'Bytes bisher gesendet
    Private _TotalBytesRec As Int64  'Bytes bisher empfangen

    ''' <summary>
    ''' Most public operations clear this first, so it describes only the latest failed call.
    ''' </summary>
    Private _LastExcpt As Exception 'Letztes Fehler-Objekt
    Private _IsConn As Boolean      'Is connected?
    ''' <summary>
    ''' Reentrancy guard. Each public send or receive sets it for the length of the call and resets
    ''' it in Finally, and a second call made while it is set returns False at once.
    ''' </summary>
    Private _IsTransmit As Boolean  'Is Sending or Receiving
    ''' <summary>
    ''' UTC time of the last write or non-empty read. TcpReceive2 also uses it as the idle clock for
    ''' its stop condition.
    ''' </summary>
    Private _LastTransmit As DateTime 'Zeitpunkt der letzten Datenübertragung
    ''' <summary>
    ''' Once True, TcpReceive stops checking Available for non-SSL connections and switches to its
    ''' sleep-and-read loop.
    ''' </summary>
    Private _HasReceived As Boolean  'Hat Daten empfangen

    Private _RecVersion As Int32 'Funktionsversion Receive, zum Test

#Region "Delegates Receive"
    ''' <summary>
    ''' Points at TcpReceive, TcpReceive1 or TcpReceive2, and is assigned by the RecFunctionVers
    ''' setter. Every ReceiveData overload calls through it.
    ''' </summary>
    Private _dlgtRec As KsTcpClientCheckConnRecvDelegate 'Delegate:Receive
    ''' <summary>
    ''' Passed together with _dlgtRec to the custom connection check in pvtCnnChk2.
    ''' </summary>
    Private _dlgtSnd As KsTcpClientCheckConnSendDelegate
    Private _ConnBegin As DateTime 'Connection Established Time
#End Region

#Region "Nested"
    ''' <summary>
    ''' Optional caller-supplied check, invoked by pvtCnnChk2 only when ConnCheckType is 2.
    ''' </summary>
    Private _dlgtChkConn As KsTcpClientCheckConnectionDelegate 'Delegate:Check Connected
    ''' <summary>
    ''' Kept within 0..2. IsConnected2 uses it to pick pvtCnnChk0, pvtCnnChk1 (the client's
    ''' Connected flag) or pvtCnnChk2 (the delegate).
    ''' </summary>
    Private _ConnCheckType As Int32   'Send-Trick for Testing
#End Region

#End Region

#Region "Eigenschaften ReadOnly"
    ''' <summary>
    ''' Returns the local endpoint wrapped in double quotes, the quoted text nc when IsConnected is
    ''' False, or the quoted ./. if reading the endpoint throws.
    ''' </summary>
    Public ReadOnly Property DbgEPLoc() As String
        Get
            Try
                If Me.IsConnected Then Return """" & _TcpConn.Client.LocalEndPoint.ToString & """" _
                Else Return """nc"""
            Catch ex As Exception
                Return """./."""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same scheme as DbgEPLoc, applied to the remote endpoint.
    ''' </summary>
    Public ReadOnly Property DbgEPRem() As String
        Get
            Try
                If Me.IsConnected Then Return """" & _TcpConn.Client.RemoteEndPoint.ToString & """" _
                Else Return """nc"""
            Catch ex As Exception
                Return """./."""
            End Try
        End Get
    End Property

#Region "Diagnostic Test"
    ''' <summary>
    ''' Setting this rebinds _dlgtRec: 0 selects TcpReceive, 1 TcpReceive1 and 2 TcpReceive2. Any
    ''' other value falls back to TcpReceive and is stored as 0, so setting 5 and reading it back
    ''' gives 0.
    ''' </summary>
    Public Property RecFunctionVers() As Int32
        Get
            Return _RecVersion
        End Get
        Set(ByVal value As Int32)
            _RecVersion = value
            Select Case _RecVersion
                Case 0
                    _dlgtRec = AddressOf Me.TcpReceive
                Case 1
                    _dlgtRec = AddressOf Me.TcpReceive1
                Case 2
                    _dlgtRec = AddressOf Me.TcpReceive2
                Case Else
                    _dlgtRec = AddressOf Me.TcpReceive
                    _RecVersion = 0
            End Select
        End Set
    End Property
#End Region

    Public ReadOnly Property ConnBegin() As DateTime
        Get
            Return _ConnBegin
        End Get
    End Property

    ''' <summary>
    ''' Reads only the TcpClient's Connected flag, which reflects the last socket operation. With no
    ''' client, the CBool of 0 yields False.
    ''' </summary>
    Public ReadOnly Property HasConnected() As Boolean
        Get
            Return CBool(If(_TcpConn Is Nothing, 0, If(_TcpConn.Connected, 1, 0)))
        End Get
    End Property

    Public ReadOnly Property LastException() As Exception
        Get
            Return _LastExcpt
        End Get
    End Property

    Public ReadOnly Property HasException() As Boolean
        Get
            Return Not (_LastExcpt Is Nothing)
        End Get
    End Property

    Public ReadOnly Property IsTransmitting() As Boolean
        Get
            Return _IsTransmit
        End Get
    End Property

    Public ReadOnly Property LastTransmission() As DateTime
        Get
            Return _LastTransmit
        End Get
    End Property

    Public ReadOnly Property Host() As String
        Get
            Return _Host
        End Get
    End Property

    Public ReadOnly Property Port() As Int32
        Get
            Return _Port
        End Get
    End Property

    Public ReadOnly Property SSL() As Boolean
        Get
            Return _UseSSL
        End Get
    End Property

#End Region

#Region "Eigenschaften Read+Write"
    Public Property TcpReceiveBufferSize() As Int32
        Get
            Return _TcpRecBffSze
        End Get
        Set(ByVal value As Int32)
            ' Values below 8192 are raised to 8192, so 4000 becomes 8192; larger values pass
            ' through unchanged.
            If value < 8192 Then value = 8192
            _TcpRecBffSze = value
            If Not _TcpConn Is Nothing Then _TcpConn.ReceiveBufferSize = _TcpRecBffSze 'Anpassung an evtl. bestehende Verbindung
        End Set
    End Property

    Public Property TcpSendBufferSize() As Int32
        Get
            Return _TcpSndBffSze
        End Get
        Set(ByVal value As Int32)
            If value < 8192 Then value = 8192
            _TcpSndBffSze = value
            If Not _TcpConn Is Nothing Then _TcpConn.SendBufferSize = _TcpSndBffSze 'Anpassung an evtl. bestehende Verbindung
        End Set
    End Property

    Public Property LingerTime() As Int32
        Get
            Return _LingerTime
        End Get
        Set(ByVal value As Int32)
            ' Clamps into 0..60000, so -5 becomes 0 and 90000 becomes 60000.
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 60000
                    value = 60000
            End Select
            _LingerTime = value
        End Set
    End Property

    Public Property ReceiveTimeOut() As Int32
        Get
            Return _ReceiveTimeOut
        End Get
        Set(ByVal value As Int32)
            ' Clamps into 0..300000 before storing and applying the value; a TcpClient treats 0 as
            ' no timeout.
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 300000
                    value = 300000
            End Select
            _ReceiveTimeOut = value
            If Not _TcpConn Is Nothing Then _TcpConn.ReceiveTimeout = _ReceiveTimeOut
        End Set
    End Property

    Public Property SendTimeOut() As Int32
        Get
            Return _SendTimeOut
        End Get
        Set(ByVal value As Int32)
            ' Same clamp as ReceiveTimeOut, applied to the client's SendTimeout.
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 300000
                    value = 300000
            End Select
            _SendTimeOut = value
            If Not _TcpConn Is Nothing Then _TcpConn.SendTimeout = _SendTimeOut
        End Set
    End Property

    Public Property ConnectingTimeOut() As Int32
        Get
            Return _ConnTimeOut
        End Get
        Set(ByVal value As Int32)
            ' Clamped to 0..60000, so 70000 is stored as 60000.
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _ConnTimeOut = value
        End Set
    End Property

    Public Property ReceiveWaitTime() As Int32
        Get
            Return _RecWaitTime
        End Get
        Set(ByVal value As Int32)
            ' Clamped to 0..2000, so each receive polling loop waits at most about two seconds for
            ' data.
            If value < 0 Then
                value = 0
            ElseIf value > 2000 Then
                value = 2000
            End If
            _RecWaitTime = value
        End Set
    End Property


#End Region

#Region "Eigenschaften Read"
    Public ReadOnly Property TotalBytesSent() As Int64
        Get
            Return _TotalBytesSnd
        End Get
    End Property

    Public ReadOnly Property TotalBytesReceived() As Int64
        Get
            Return _TotalBytesRec
        End Get
    End Property

    Public Property ConnCheckType() As Int32
        Get
            Return _ConnCheckType
        End Get
        Set(ByVal value As Int32)
            ' Clamped to 0..2, so 7 is stored as 2 and -1 as 0.
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 2
                    value = 2
            End Select
            _ConnCheckType = value
        End Set
    End Property

    Public Property ConnCheckFunctionDelegate() As KsTcpClientCheckConnectionDelegate
        Get
            Return _dlgtChkConn
        End Get
        Set(ByVal value As KsTcpClientCheckConnectionDelegate)
            _dlgtChkConn = value
        End Set
    End Property

#End Region

#Region "Funktionen"
    ''' <summary>
    ''' Reuses the stored _Host and _Port and returns the new client's Connected flag. Streams are
    ''' not opened here; the first send or receive opens them.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function Connect() As Boolean
        Try
            Connect = True
            _LastExcpt = Nothing

            'Check ob noch verbunden
            If IsConnected Then
                ' Refuses to replace a link that IsConnected reports as open, so a caller must
                ' Disconnect before reconnecting.
                _LastExcpt = New System.ApplicationException("Connection already established!")
                Connect = False
                Exit Function
            End If
            'Connection schließen
            If Not _TcpConn Is Nothing Then Me.Disconnect()

            'Konnection neu öffnen
            _TcpConn = Me.Connect(_Host, _Port)
            ' A Nothing client counts as a failed connect without raising an exception of its own.
            If _TcpConn Is Nothing Then
                Connect = False
            Else
                ' The stored buffer sizes are applied again because each new TcpClient starts with
                ' its own defaults.
                _TcpConn.ReceiveBufferSize = _TcpRecBffSze
                _TcpConn.SendBufferSize = _TcpSndBffSze
                Connect = _TcpConn.Connected
            End If
        Catch excp As Exception
            _LastExcpt = excp
            Connect = False
        End Try
    End Function

    ''' <summary>
    ''' Checks and stores the target, then calls the parameterless Connect. Both checks always run,
    ''' so when host and port are both bad the port message wins. A bad port keeps the previous
    ''' _Port, while _Host and _UseSSL are overwritten even when the checks fail.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function Connect(ByVal Host As String, ByVal Port As Int32, ByVal SSL As Boolean) As Boolean
        Try
            _LastExcpt = Nothing
            ' Concatenating with an empty string turns a Nothing host into an empty one before
            ' Trim, so Nothing fails the next check instead of throwing.
            _Host = ("" & Host).Trim
            If String.IsNullOrEmpty(_Host) Then _LastExcpt = New System.ApplicationException("No valid host!")
            If Port < 1 Or Port > 65535 Then
                _LastExcpt = New System.ApplicationException("Port out of range!")
            Else
                _Port = Port
            End If
            _UseSSL = SSL
            If Not _LastExcpt Is Nothing Then Return False
            'Client-Verbindung initialisieren
            Connect = Me.Connect
        Catch excp As Exception
            _LastExcpt = excp
            Connect = False
        End Try
    End Function

    ''' <summary>
    ''' The shorter overloads pass 0 and False, or the caller's flag, into the three-argument form.
    ''' Of the checks, only pvtCnnChk0 receives those ByRef values.
    ''' </summary>
    Public Function IsConnected2() As Boolean
        Return IsConnected2(0, False)
    End Function

    Public Function IsConnected2(ByRef SendBlock As Boolean) As Boolean
        Return IsConnected2(0, SendBlock)
    End Function

    ''' <summary>
    ''' Dispatches on _ConnCheckType. Any exception from the chosen check is reported as not
    ''' connected rather than rethrown, and _LastExcpt is left untouched.
    ''' </summary>
    Public Function IsConnected2(ByRef NatErrCode As Int32, ByRef SendBlock As Boolean) As Boolean
        Try
            IsConnected2 = True
            Select Case _ConnCheckType
                Case 0
                    IsConnected2 = pvtCnnChk0(NatErrCode, SendBlock)

                Case 1
                    IsConnected2 = pvtCnnChk1()

                Case 2
                    IsConnected2 = pvtCnnChk2()

                Case Else
                    IsConnected2 = pvtCnnChk0(NatErrCode, SendBlock)
            End Select
        Catch ex As Exception
            IsConnected2 = False
        End Try
    End Function

#Region "Senden von Daten"
    ''' <summary>
    ''' Sends the whole array. A Nothing buffer throws on Buffer.Length, and the result is False
    ''' with the exception in _LastExcpt.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function SendData(ByVal Buffer As Byte()) As Boolean
        Try
            SendData = True
            _LastExcpt = Nothing
            ' Synchronized keeps other threads out of every synchronized member at the same time,
            ' but the monitor is reentrant. _IsTransmit is what stops the same thread from
            ' starting a second transfer inside a running one.
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            SendData = Me.TcpSend(Buffer, 0, Buffer.Length)
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            ' Resetting the guard in Finally stops it from sticking after an exception, which
            ' would otherwise block every later transfer.
            _IsTransmit = False
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function SendData(ByVal Buffer As Byte(), ByVal Offset As Int32, ByVal Count As Int32) As Boolean
        Try
            SendData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            ' Range checks on Offset and Count are left to the stream's Write, and its exception
            ' lands in _LastExcpt.
            SendData = Me.TcpSend(Buffer, Offset, Count)
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' Encodes the whole string with the given encoding and sends the bytes in a single write. A
    ''' Nothing Encoding throws and gives False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function SendData(ByVal Text As String, ByVal Encoding As System.Text.Encoding) As Boolean
        Try
            SendData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            Dim buff() As Byte = Encoding.GetBytes(Text)
            SendData = Me.TcpSend(buff, 0, buff.Length)
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' Reads up to Count bytes from the stream's current position and sends them. Sent is the
    ''' number of bytes read and is set before the send. If the send fails, the stream goes back to
    ''' where it started so the same slice can be retried; on success the position stays advanced by
    ''' Sent.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function SendData(ByRef Stream As IO.Stream, ByVal Count As Int32, ByRef Sent As Int32) As Boolean
        Dim sVon As Int64 = 0
        Try
            SendData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            sVon = Stream.Position
            ' A Count of 0 gives an empty buffer, so Read returns 0 and an empty write is sent.
            Dim buff(Count - 1) As Byte
            Dim laeng As Int32 = Stream.Read(buff, 0, Count)
            Sent = laeng
            If Not Me.TcpSend(buff, 0, laeng) Then Stream.Position = sVon : Return False
        Catch ex As Exception
            If Not Stream Is Nothing Then
                Try
                    ' The inner Try stops a failing Position setter, for example on a non-seekable
                    ' stream, from replacing the original exception.
                    Stream.Position = sVon
                Catch
                End Try
            End If
            _LastExcpt = ex
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' Like the previous overload, but seeks to Start first, so a caller can send a stream piece by
    ''' piece. For example, Start 0 with Count 4096 gives Sent 4096, and the next call uses Start
    ''' 4096. On failure the position goes back to Start.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function SendData(ByRef Stream As IO.Stream, ByVal Start As Int64, ByVal Count As Int32, ByRef Sent As Int32) As Boolean
        Try
            _LastExcpt = Nothing
            SendData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            Stream.Position = Start
            Dim buff(Count - 1) As Byte
            Dim laeng As Int32 = Stream.Read(buff, 0, Count)
            Sent = laeng
            If Not Me.TcpSend(buff, 0, laeng) Then Stream.Position = Start : Return False
        Catch ex As Exception
            _LastExcpt = ex
            If Not Stream Is Nothing Then
                Try
                    Stream.Position = Start
                Catch
                End Try
            End If
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

#End Region

#Region "Empfangen von Daten"
    ''' <summary>
    ''' Uses the incoming array only for its length, which caps the read, then replaces Buffer with
    ''' a new array exactly pszRec long. Passing a 4096-byte array when 300 bytes arrive returns a
    ''' 300-byte array. A wait that brings nothing still succeeds with 0 bytes, and Buffer becomes
    ''' empty.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ReceiveData(ByRef Buffer As Byte()) As Boolean
        Dim pszRec As Int32, tmpBuff() As Byte
        Try
            ReceiveData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            'TCP-Receive-Operation ausführen, mit ermittelten Socket-Empfangsbuffer
            tmpBuff = New Byte(Buffer.Length - 1) {}

            pszRec = 0
            If Buffer Is Nothing Then Buffer = New Byte() {}
            ' The receive routine fills tmpBuff from offset 0 and reports the byte count through
            ' pszRec.
            If _dlgtRec.Invoke(tmpBuff, 0, pszRec) Then
                'Anlage-Received-Buffer, mit eingelesenen Daten befüllen
                Buffer = New Byte(pszRec - 1) {}
                Array.Copy(tmpBuff, Buffer, pszRec)
            Else
                Return False
            End If
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' Reads straight into the caller's array at Offset, into the space from Offset to the end of
    ''' Buffer. The receive routine sets Received.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ReceiveData(ByRef Buffer As Byte(), ByVal Offset As Int32, ByRef Received As Int32) As Boolean
        Try
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            'Empfang von Daten von Tcp-Client-Verbindung
            Return _dlgtRec.Invoke(Buffer, Offset, Received)
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' MaxBytes sizes the read buffer and so caps one call. Text is assigned only on success; on
    ''' failure it keeps its previous value.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ReceiveData(ByRef Text As String, ByVal Encoding As System.Text.Encoding, ByVal MaxBytes As Int32) As Boolean
        Dim pszRec As Int32, buff() As Byte
        Try
            ReceiveData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            'TCP-Receive-Operation ausführen, mit ermittelten Socket-Empfangsbuffer
            buff = New Byte(MaxBytes - 1) {}

            pszRec = 0
            If _dlgtRec(buff, 0, pszRec) Then
                Text = Encoding.GetString(buff, 0, pszRec)
            Else
                Return False
            End If
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' Reads up to 10240 bytes and writes them at the stream's current position. The Finally then
    ''' rewinds to that position even on success, so the caller can read back what was written. sVon
    ''' starts at -1 so that the rewind is skipped when the failure came before the position was
    ''' captured.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ReceiveData(ByRef Stream As IO.Stream, ByRef Received As Int32) As Boolean
        Dim sVon As Int64 = -1
        Try
            ReceiveData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            'TcpRead
            sVon = Stream.Position
            Dim buf(10239) As Byte
            Dim laeng As Int32 = 0
            If _dlgtRec(buf, 0, laeng) Then
                Stream.Write(buf, 0, laeng)
                Received = laeng
            Else
                Return False
            End If

        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            If Not Stream Is Nothing And sVon > -1 Then
                Try
                    Stream.Position = sVon
                Catch
                End Try
            End If
            _IsTransmit = False
        End Try
    End Function

    ''' <summary>
    ''' Writes the received bytes at Start when Start is zero or more, otherwise at the current
    ''' position. The Finally then sets the position to Start; for a negative Start that setter
    ''' throws and the inner Try swallows it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ReceiveData(ByRef Stream As IO.Stream, ByVal Start As Int64, ByRef Received As Int32) As Boolean
        Try
            ReceiveData = True
            _LastExcpt = Nothing
            If _IsTransmit Or Me.IsDisposed Or Me.IsDisposing Then Return False
            _IsTransmit = True

            'TcpRead
            _LastExcpt = Nothing
            _LastExcpt = Nothing
            Dim buf(10239) As Byte
            Dim laeng As Int32 = 0
            If _dlgtRec(buf, 0, laeng) Then
                ' The seek happens only after data arrived, so a failed receive does not move the
                ' stream here; the Finally still sets the position to Start.
                If Start > -1 Then Stream.Position = Start
                Stream.Write(buf, 0, laeng)
                Received = laeng
            Else
                Return False
            End If

        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            If Not Stream Is Nothing Then
                Try
                    Stream.Position = Start
                Catch
                End Try
            End If
            _IsTransmit = False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Drops unread data on a plain connection by reading 1024-byte blocks under a 20 ms receive
    ''' timeout. It stops when a read returns fewer than 1024 bytes, a read times out, or
    ''' MaxMilliSecs has passed; 0 or less means no time limit. It returns True without reading when
    ''' there is no client, IsConnected2 is False, a TLS stream exists or no network stream is open.
    ''' </summary>
    Public Function ClearSocketReceiveBuffer(ByVal MaxMilliSecs As Integer) As Boolean
        Dim vHC As Integer = -1
        Try
            ClearSocketReceiveBuffer = True
            _LastExcpt = Nothing

            'Check
            If _TcpConn Is Nothing Then Return True
            If Not Me.IsConnected2 Then Return True
            Dim tmpStrm As IO.Stream = Nothing 'Variable ohne Dispose
            ' Reading raw bytes from under an SslStream would take encrypted records away from it,
            ' so a TLS connection is left as it is.
            If Not _SslStream Is Nothing Then
                Return True
            ElseIf Not _NwStream Is Nothing Then
                tmpStrm = _NwStream
            Else
                Return True
            End If

            ' vHC holds the original timeout for the Finally. Its start value of -1 tells the
            ' Finally whether the timeout was ever changed.
            vHC = _TcpConn.ReceiveTimeout
            _TcpConn.ReceiveTimeout = 20
            If Not tmpStrm Is Nothing Then
                'Receive Operation
                Dim buff(1023) As Byte
                Dim laeng As Int32 = 0
                Dim sE As DateTime = DateTime.UtcNow
                ' A read timeout lands in this inner Catch and ends the drain as a normal outcome,
                ' so the method still returns True.
                Try
                    Do
                        ' A full block may mean more is waiting, so only a short read ends the
                        ' loop: 300 bytes stops it, while exactly 1024 reads again.
                        laeng = tmpStrm.Read(buff, 0, buff.Length)
                        If MaxMilliSecs > 0 Then
                            Dim nE As DateTime = DateTime.UtcNow
                            If nE.Subtract(sE).TotalMilliseconds >= MaxMilliSecs Then Exit Do
                        End If
                    Loop While Not laeng < buff.Length
                Catch ex As Exception
                    'Timeout ...
                End Try
            End If
        Catch ex As Exception
            _LastExcpt = ex
            Return False
        Finally
            ' Restores the timeout even after an error, so later receives are not left with the 20
            ' ms limit.
            If vHC > -1 Then _TcpConn.ReceiveTimeout = vHC
        End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Overloads Sub Disconnect()
        Me.Disconnect(False)
    End Sub

#End Region

#Region "Private Funktionen"
#Region "Check connected"
    ''' <summary>
    ''' Check type 1: a Nothing client means not connected; otherwise the client's Connected flag is
    ''' returned.
    ''' </summary>
    Private Function pvtCnnChk1() As Boolean
        Try
            pvtCnnChk1 = True
            If _TcpConn Is Nothing Then Return False
            Return _TcpConn.Connected
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Check type 2 hands the send and receive delegates to the caller's delegate so it can probe
    ''' the link itself, and discards the exception it reports. Without a delegate it falls back to
    ''' check type 1.
    ''' </summary>
    Private Function pvtCnnChk2() As Boolean
        Try
            If _TcpConn Is Nothing Then Return False
            If _ConnCheckType = 2 And Not _dlgtChkConn Is Nothing Then
                Dim lex As Exception = Nothing
                Return _dlgtChkConn.Invoke(_dlgtSnd, _dlgtRec, lex)
            Else
                Return pvtCnnChk1()
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Gets the network stream from the client. With SSL it wraps that stream and runs the TLS
    ''' client handshake against _Host, checking the certificate through ValidateSslServerCert. The
    ''' send and receive routines call this whenever _NwStream is Nothing.
    ''' </summary>
    Private Function OpenStreams() As Boolean
        Try
            OpenStreams = True
            _LastExcpt = Nothing
            'Jetzt Networkstream ermitteln, gleichzeitig wird dieser Prozess auch als Connected bewertet
            If _TcpConn Is Nothing Then Throw New ApplicationException("Now valid ""tcpConn""-object!")
            _NwStream = _TcpConn.GetStream
            If _UseSSL Then
                'Bei SSL Eigenes Stream-Objekt instanzieren
                _SslStream = New System.Net.Security.SslStream(_NwStream, False, AddressOf Me.ValidateSslServerCert)
                ' _Host is the name checked against the server certificate, so a different name
                ' raises RemoteCertificateNameMismatch during validation.
                _SslStream.AuthenticateAsClient(_Host)
            End If
            _LastTransmit = Date.UtcNow
        Catch excp As Exception
            _LastExcpt = excp
            Return False
        End Try
    End Function

#Region "Senden und Empfangen"
    ''' <summary>
    ''' Writes and flushes through the SslStream when SSL is on, otherwise through the network
    ''' stream, opening them first when needed. Count is added to the totals only after the write
    ''' succeeded.
    ''' </summary>
    Private Function TcpSend(ByVal Data As Byte(), ByVal Offset As Int32, ByVal Count As Int32) As Boolean
        Try
            TcpSend = True
            If _NwStream Is Nothing Then
                If Not Me.OpenStreams Then Return False
            End If

            If _UseSSL Then
                _SslStream.Write(Data, Offset, Count)
                _SslStream.Flush()
            Else
                _NwStream.Write(Data, Offset, Count)
                _NwStream.Flush()
            End If

            _TotalBytesSnd += Count
            _LastTransmit = Date.UtcNow
        Catch excp As Exception
            _LastExcpt = excp
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 0. Until first data has arrived, and always with SSL, it reads only when the socket
    ''' reports bytes available, so it returns at once with 0 instead of blocking. After the first
    ''' non-SSL receive it switches to a loop that sleeps and then reads. An empty wait returns True
    ''' with Received 0.
    ''' </summary>
    Private Function TcpReceive(ByRef Data As Byte(), ByVal Offset As Int32, ByRef Received As Int32) As Boolean
        Dim dbgLc As Int32 = 0
        Try
            TcpReceive = True
            _LastExcpt = Nothing
            Received = 0
            If _NwStream Is Nothing Then
                dbgLc = 1
                If Not Me.OpenStreams Then dbgLc = 2 : Return False
            End If

            dbgLc = 3
            ' Available counts raw socket bytes, so with SSL a read is attempted only when
            ' encrypted bytes are pending on the socket.
            If Not _HasReceived Or _UseSSL Then
                dbgLc = 4
                If _TcpConn.Available > 0 Then
                    'Receive Operation
                    dbgLc = 5
                    _HasReceived = True
                    If _UseSSL Then
                        dbgLc = 6
                        ' Reads into the space from Offset to the end of Data; with a 10240-byte
                        ' array and Offset 0 that is up to 10240 bytes.
                        Received = _SslStream.Read(Data, Offset, Data.Length - Offset)
                    Else
                        dbgLc = 7
                        Received = _NwStream.Read(Data, Offset, Data.Length - Offset)
                    End If
                    dbgLc = 8
                    _TotalBytesRec += Received

                    If Received > 0 Then _LastTransmit = Date.UtcNow
                Else
                    dbgLc = 9
                    Received = 0
                End If
            Else
                'Kein received Bytes
                Dim st As DateTime = DateTime.UtcNow
                ' Each pass sleeps 10 ms and then reads, and may block up to the socket's receive
                ' timeout. The loop ends once bytes arrive or _RecWaitTime ms have passed, so with
                ' a wait time of 0 it runs exactly once.
                Do
                    Thread.Sleep(10)
                    If _UseSSL Then
                        Received = _SslStream.Read(Data, Offset, Data.Length - Offset)
                        dbgLc = 10
                    Else
                        dbgLc = 11
                        Received = _NwStream.Read(Data, Offset, Data.Length - Offset)
                    End If
                    _TotalBytesRec += Received
                Loop While Not (Received > 0 Or DateTime.UtcNow.Subtract(st).TotalMilliseconds > _RecWaitTime)

                dbgLc = 12
                If Received > 0 Then dbgLc = 13 : _LastTransmit = Date.UtcNow
            End If

        Catch ex As Exception
            Received = 0
            _LastExcpt = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 1 reads without checking Available, so the first Read blocks until data arrives, the
    ''' stream ends or the receive timeout throws. The loop repeats only while reads return 0 and
    ''' less than _RecWaitTime ms have passed since entry. Keeping only the last count is enough,
    ''' since a repeat follows only a 0-byte read.
    ''' </summary>
    Private Function TcpReceive1(ByRef Data As Byte(), ByVal Offset As Int32, ByRef Received As Int32) As Boolean
        Dim dbgLc As Int32 = 0
        Try
            TcpReceive1 = True
            _LastExcpt = Nothing
            Received = 0
            If _NwStream Is Nothing Then
                dbgLc = 1
                If Not Me.OpenStreams Then dbgLc = 2 : Return False
            End If

            dbgLc = 3

            'Kein received Bytes
            Dim st As DateTime = DateTime.UtcNow
            If _UseSSL Then
                If _SslStream.CanRead Then
                    Do
                        Received = _SslStream.Read(Data, Offset, Data.Length - Offset)
                    Loop While Not (Received > 0 Or DateTime.UtcNow.Subtract(st).TotalMilliseconds > _RecWaitTime)
                End If
            Else
                If _NwStream.CanRead Then
                    Do
                        Received = _NwStream.Read(Data, Offset, Data.Length - Offset)
                    Loop While Not (Received > 0 Or DateTime.UtcNow.Subtract(st).TotalMilliseconds > _RecWaitTime)
                End If
            End If

            _TotalBytesRec += Received
            If Received > 0 Then dbgLc = 13 : _LastTransmit = Date.UtcNow
        Catch ex As Exception
            Received = 0
            _LastExcpt = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 2 collects data in chunks, copying each into Data at a moving Offset. It stops once
    ''' StopLen bytes have arrived or no data has come for _RecWaitTime ms. Offset is ByVal, so
    ''' advancing it here does not move the caller's offset.
    ''' </summary>
    Private Function TcpReceive2(ByRef Data As Byte(), ByVal Offset As Int32, ByRef Received As Int32) As Boolean
        Dim dbgLc As Int32 = 0
        Try
            TcpReceive2 = True
            _LastExcpt = Nothing
            Received = 0
            If _NwStream Is Nothing Then
                dbgLc = 1
                If Not Me.OpenStreams Then dbgLc = 2 : Return False
            End If
            dbgLc = 3

            'Rechenvorgaben zum Einlesen
            Dim ChunkLen As Int32 = CInt((Data.Length - Offset) * 0.1)
            ' ChunkLen is a tenth of the free space in Data and StopLen is eight such chunks. For example,
            ' with 10240 bytes free from Offset 0, ChunkLen = 1024 and the loop stops once 8192 bytes
            ' have arrived. Because the last read still takes up to 1024 bytes, at most 9215 land,
            ' inside the 10240.
            Dim StopLen As Int32 = ChunkLen * 8

            ' buf holds one chunk. CInt rounds half to even, so 25 free bytes give a chunk of 2
            ' and a StopLen of 16.
            Dim buf(ChunkLen - 1) As Byte
            Dim leng As Int32 = 0

            Dim st As DateTime = DateTime.UtcNow

            If _UseSSL Then
                If _SslStream.CanRead Then
                    Do
                        leng = _SslStream.Read(buf, 0, ChunkLen)
                        Array.Copy(buf, 0, Data, Offset, leng)
                        Offset += leng
                        Received += leng
                        ' _LastTransmit doubles as the idle timer: each non-empty read refreshes
                        ' it, and an empty read sleeps 5 ms. Because the window is measured from
                        ' _LastTransmit rather than from entry, a link idle longer than
                        ' _RecWaitTime leaves after one empty read.
                        If leng > 0 Then _LastTransmit = Date.UtcNow Else Thread.Sleep(5)
                    Loop While Not (Received >= StopLen Or DateTime.UtcNow.Subtract(_LastTransmit).TotalMilliseconds > _RecWaitTime)
                End If
            Else
                If _NwStream.CanRead Then
                    Do
                        leng = _NwStream.Read(buf, 0, ChunkLen)
                        Array.Copy(buf, 0, Data, Offset, leng)
                        Offset += leng
                        Received += leng
                        If leng > 0 Then _LastTransmit = Date.UtcNow Else Thread.Sleep(5)
                    Loop While Not (Received >= StopLen Or DateTime.UtcNow.Subtract(_LastTransmit).TotalMilliseconds > _RecWaitTime)
                End If
            End If

            _TotalBytesRec += Received

            If Received > 0 Then dbgLc = 13 : _LastTransmit = Date.UtcNow
        Catch ex As Exception
            Received = 0
            _LastExcpt = ex
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Accepts the server certificate only when no SslPolicyErrors flag is set. Each of the three
    ''' flags that is present turns the result to False, and any exception also rejects the
    ''' certificate. The result decides whether AuthenticateAsClient in OpenStreams succeeds.
    ''' </summary>
    Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As X509Certificate, ByVal Chain As X509Chain, ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
        Dim tmpErrTxt As String
        Try
            _LastExcpt = Nothing
            If SslPolErr = SslPolicyErrors.None Then  '- No policy error
                Return True
            Else                                      '- Single Errorhandling
                tmpErrTxt = String.Empty
                ValidateSslServerCert = True     '- Initialisier für Fehlerbehandlung

                ' The flags are tested bitwise because several can be set at once, for example a
                ' chain error together with a name mismatch.
                If (SslPolErr And SslPolicyErrors.RemoteCertificateChainErrors) = SslPolicyErrors.RemoteCertificateChainErrors Then
                    tmpErrTxt &= "RemoteCertChainError | "
                    ValidateSslServerCert = False
                End If
                If (SslPolErr And SslPolicyErrors.RemoteCertificateNameMismatch) = SslPolicyErrors.RemoteCertificateNameMismatch Then
                    tmpErrTxt &= "RemoteCertNameMismatch | " & vbCrLf
                    ValidateSslServerCert = False
                End If
                If (SslPolErr And SslPolicyErrors.RemoteCertificateNotAvailable) = SslPolicyErrors.RemoteCertificateNotAvailable Then
                    tmpErrTxt &= "RemoteCertNotAvailable | " & vbCrLf
                    ValidateSslServerCert = False
                End If
            End If
        Catch ex As Exception
            _LastExcpt = ex
            ValidateSslServerCert = False
        End Try
    End Function

#End Region

#Region "Interface Disposable"

    ''' <summary>
    ''' Set after the first Dispose, so later calls skip Disconnect.
    ''' </summary>
    Private disposedValue As Boolean ' Doppelte Aufrufe ermitteln

    Private _Disposing As Boolean
    ''' <summary>
    ''' _Disposing is set first and is not reset, so from the first Dispose on every send and
    ''' receive returns False. Disconnect runs for both values of disposing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        _Disposing = True
        If Not Me.disposedValue Then
            Dim tmpMLog As String = "KsSvrTcpClient.Dispose" & _instanceID

            If disposing Then
            End If

            Me.Disconnect()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wurde von Visual Basic hinzugefügt, um das Dispose-Modell richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Lassen Sie diesen Code nicht in einer Überladung von Dispose(ByVal disposing As Boolean) ändern.
        Me.Dispose(True)
        ' Tells the garbage collector that no finalizer needs to run for this instance.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Turns True at the start of Dispose and stays True, so it also reads True once the object is
    ''' disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return _Disposing
        End Get
    End Property

#End Region
End Class
