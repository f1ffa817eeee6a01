Imports System.Net.Security
Imports System.Net.Sockets

Namespace HTTPv2

    ''' <summary>
    ''' One TCP client connection, optionally over SSL, for the HTTP clients. The calls do not
    ''' throw: they return False and keep the exception in LastException.
    ''' </summary>
    Public Class KsTcpConn
        Implements IDisposable

        Private _Client As TcpClient = Nothing
        Private _Stream As IO.Stream = Nothing
        Private _Host As String = String.Empty
        Private _Port As Integer = 0
        Private _SSL As Boolean = False
        Private _LastException As Exception = Nothing
        Private _TotalBytesSent As Long = 0
        Private _IsDisposed As Boolean = False

        ''' <summary>Receive timeout in milliseconds.</summary>
        Public Property ReceiveTimeOut As Integer = 5000
        ''' <summary>Send timeout in milliseconds.</summary>
        Public Property SendTimeOut As Integer = 5000

        Public ReadOnly Property Host() As String
            Get
                Return _Host
            End Get
        End Property

        Public ReadOnly Property Port() As Integer
            Get
                Return _Port
            End Get
        End Property

        Public ReadOnly Property SSL() As Boolean
            Get
                Return _SSL
            End Get
        End Property

        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return Not _Client Is Nothing AndAlso _Client.Connected
            End Get
        End Property

        Public ReadOnly Property HasException() As Boolean
            Get
                Return Not _LastException Is Nothing
            End Get
        End Property

        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastException
            End Get
        End Property

        Public ReadOnly Property TotalBytesSent() As Long
            Get
                Return _TotalBytesSent
            End Get
        End Property

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property

        Public Function Connect(ByVal Host As String, ByVal Port As Integer, ByVal UseSSL As Boolean) As Boolean
            Try
                Disconnect()
                _LastException = Nothing
                _Host = Host
                _Port = Port
                _SSL = UseSSL
                _Client = New TcpClient(Host, Port)
                _Client.ReceiveTimeout = ReceiveTimeOut
                _Client.SendTimeout = SendTimeOut
                If UseSSL Then
                    Dim Ssl As New SslStream(_Client.GetStream, False)
                    Ssl.AuthenticateAsClient(Host)
                    _Stream = Ssl
                Else
                    _Stream = _Client.GetStream
                End If
                Return True
            Catch ex As Exception
                _LastException = ex
                Disconnect()
                Return False
            End Try
        End Function

        Public Sub Disconnect()
            Try
                If Not _Stream Is Nothing Then _Stream.Close()
                If Not _Client Is Nothing Then _Client.Close()
            Catch ex As Exception
                _LastException = ex
            Finally
                _Stream = Nothing
                _Client = Nothing
            End Try
        End Sub

        Public Function SendData(ByVal Data As Byte()) As Boolean
            Return SendData(Data, 0, Data.Length)
        End Function

        Public Function SendData(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Count As Integer) As Boolean
            Try
                _Stream.Write(Data, Offset, Count)
                _Stream.Flush()
                _TotalBytesSent += Count
                Return True
            Catch ex As Exception
                _LastException = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads what has arrived into Buffer from Offset on; Count is 0 when nothing is there.
        ''' </summary>
        Public Function ReceiveData(ByVal Buffer As Byte(), ByVal Offset As Integer, ByRef Count As Integer) As Boolean
            Try
                Count = 0
                If _Client.Available > 0 Then Count = _Stream.Read(Buffer, Offset, Buffer.Length - Offset)
                Return True
            Catch ex As Exception
                _LastException = ex
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _IsDisposed Then Disconnect()
            _IsDisposed = True
        End Sub

    End Class

End Namespace
