' Declares the read-only settings contract for a TCP connection: encoded credentials, an HTTP URL,
' endpoint and SSL choice, and integer timeouts, ping, reconnect, linger and buffer values.
Namespace TCP
''' <summary>
''' Connection data that supplies encoded user credentials and an HTTP URL.
''' </summary>
Public Interface IKsTcpConnData

    Overloads Function GetCodedUserAuth() As String

    Overloads Function GetCodedUserAuth(ByVal Mode As Int32) As String

    Function GetHttpURL() As String

    ''' <summary>
    ''' Consumers can only read the endpoint through this interface.
    ''' </summary>
    ReadOnly Property Host() As String

    ReadOnly Property Port() As Integer

    ReadOnly Property UseSSL() As Boolean

    ReadOnly Property ConnDuration() As Integer

    ReadOnly Property PingAuto() As Boolean

    ReadOnly Property AutoReconn() As Boolean

    ''' <summary>
    ''' Units and valid ranges are left to implementations.
    ''' </summary>
    ReadOnly Property TimeOutConnect() As Integer

    ReadOnly Property TimeOutSend() As Integer

    ReadOnly Property TimeOutReceive() As Integer

    ReadOnly Property TimeOutReceiveData() As Integer

    ReadOnly Property TimeOutPingReceive() As Integer

    ReadOnly Property TimeoutAction() As Integer

    ReadOnly Property LingerTime() As Integer

    ReadOnly Property SizeSendBuffer() As Integer

End Interface
End Namespace
