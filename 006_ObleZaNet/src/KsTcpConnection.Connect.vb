Option Explicit On
Option Strict On

Imports System.Net.Sockets

''' <summary>
''' Second half of KsTcpConnection: construction with its defaults, the plain connect of a
''' TcpClient bounded by ConnectingTimeOut, the connection checks and the disconnect.
''' </summary>
Partial Public Class KsTcpConnection

    Public Sub New()
        _instanceID = "[" & Guid.NewGuid.ToString & "]"
        _TcpRecBffSze = 8192
        _TcpSndBffSze = 8192
        _LingerTime = 1000
        _ReceiveTimeOut = 3000
        _SendTimeOut = 3000
        _ConnTimeOut = 3000
        _RecWaitTime = 250
        _dlgtRec = AddressOf Me.TcpReceive
        _dlgtSnd = AddressOf Me.TcpSend
    End Sub

    ''' <summary>
    ''' True while a client exists that was connected by Connect and has not been disconnected,
    ''' and the check chosen by ConnCheckType still finds it alive.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Try
            If Me.IsDisposed Or Me.IsDisposing Then Return False
            If _TcpConn Is Nothing Or Not _IsConn Then Return False
            Return Me.IsConnected2()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Check type 0: a zero-byte send probes the socket. Winsock code 10035 (would block) counts
    ''' as connected and sets SendBlock; any other socket error is passed back in NatErrCode.
    ''' </summary>
    Private Function pvtCnnChk0(ByRef NatErrCode As Int32, ByRef SendBlock As Boolean) As Boolean
        Try
            pvtCnnChk0 = False
            NatErrCode = 0
            SendBlock = False
            If _TcpConn Is Nothing Then Return False
            If Not _TcpConn.Connected Then Return False

            SyncLock _TcpConn
                Dim Blck As Boolean = _TcpConn.Client.Blocking
                Try
                    _TcpConn.Client.Send(New Byte() {}, 0, SocketFlags.None)
                    pvtCnnChk0 = True
                Catch ex As SocketException
                    If ex.NativeErrorCode = SocketError.WouldBlock Then
                        pvtCnnChk0 = True
                        SendBlock = True
                    Else
                        NatErrCode = ex.NativeErrorCode
                    End If
                Catch ex As Exception
                    pvtCnnChk0 = False
                End Try
                _TcpConn.Client.Blocking = Blck
            End SyncLock
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a new client to Host:Port. The attempt is bounded by ConnectingTimeOut; on failure
    ''' the exception is kept in LastException and Nothing is returned.
    ''' </summary>
    Private Function Connect(ByVal Host As String, ByVal Port As Int32) As TcpClient
        Dim RetConn As TcpClient = Nothing
        Try
            RetConn = New TcpClient
            RetConn.NoDelay = True
            RetConn.ReceiveTimeout = _ReceiveTimeOut
            RetConn.SendTimeout = _SendTimeOut

            Dim IASync As IAsyncResult = RetConn.Client.BeginConnect(Host, Port, Nothing, Nothing)
            If Not IASync.AsyncWaitHandle.WaitOne(_ConnTimeOut, False) Then
                Throw New ApplicationException("Can not connect in time!")
            End If
            RetConn.Client.EndConnect(IASync)

            _NwStream = Nothing
            _SslStream = Nothing
            _HasReceived = False
            _IsConn = True
            _ConnBegin = DateTime.UtcNow
            _LastTransmit = _ConnBegin
        Catch ex As Exception
            _LastExcpt = ex
            If Not RetConn Is Nothing Then
                Try
                    RetConn.Close()
                Catch
                End Try
            End If
            RetConn = Nothing
        End Try
        Return RetConn
    End Function

    ''' <summary>
    ''' Closes streams and socket. Reuse is handed to Socket.Disconnect.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Overloads Sub Disconnect(ByVal Reuse As Boolean)
        _IsConn = False
        If Not _SslStream Is Nothing Then
            Try
                _SslStream.Close()
            Catch
            End Try
            _SslStream = Nothing
        End If
        If Not _NwStream Is Nothing Then
            Try
                _NwStream.Close()
            Catch
            End Try
            _NwStream = Nothing
        End If
        If Not _TcpConn Is Nothing Then
            Try
                If _TcpConn.Connected Then
                    _TcpConn.Client.Shutdown(SocketShutdown.Both)
                    _TcpConn.Client.Disconnect(Reuse)
                End If
            Catch ex As Exception
                _LastExcpt = ex
            End Try
            Try
                _TcpConn.Close()
            Catch
            End Try
            _TcpConn = Nothing
        End If
        _HasReceived = False
    End Sub

End Class
