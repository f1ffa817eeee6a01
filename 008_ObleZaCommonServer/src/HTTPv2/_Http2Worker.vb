' Defines a socket-level HTTP worker and the factory that gives it accepted TCP connections. The
' worker's contract has no socket members; instead the host injects delegates to send bytes,
' receive bytes, check whether to stop and get the remote endpoint text. The factory is started
' and stopped, reports its readiness, state and connection count, and takes each new TcpClient
' through CreateWorker together with an SSL flag.
Imports ObleZa.Common.Server.Http

Namespace HTTPv2
Public Delegate Function StrngDlgte() As String
Public Delegate Function TcpSender(Data() As Byte, Offset As Integer, Count As Integer) As Boolean
Public Delegate Function TcpReceiver(ByRef Data() As Byte, Offset As Integer, ByRef Received As Integer) As Boolean
Public Delegate Function BoolDlgte() As Boolean


Public Interface IKsHttp2Worker
    WriteOnly Property Logger() As IKsHttpLogger
    WriteOnly Property Settings() As KsSvrHttpSvrConfig

    WriteOnly Property TcpSender() As TcpSender
    WriteOnly Property TcpReceiver() As TcpReceiver
    WriteOnly Property StopWorker() As BoolDlgte
    WriteOnly Property TcpRemEP() As StrngDlgte

    ''' <summary>
    ''' HandleRequest returns two things through ByRef flags: whether a response has already been
    ''' sent and whether the connection should close. NetStream is also ByRef, so the worker can
    ''' replace the stream the caller holds.
    ''' </summary>
    Function HandleRequest(ByVal Request As ObleZa.Common.Server.Http.KsHttpRequest, ByRef NetStream As IO.Stream, ByRef RespSent As Boolean, ByRef CloseConn As Boolean) As Boolean


    ReadOnly Property IsDisposing() As Boolean
    ReadOnly Property IsDisposed() As Boolean
    ReadOnly Property IsWorking() As Boolean


    Sub Dispose()

End Interface
Public Interface IKsHttp2WorkerFactory
    WriteOnly Property Logger() As IKsHttpLogger
    WriteOnly Property Settings() As KsSvrHttpSvrConfig

    ReadOnly Property IsReady() As Boolean

    ReadOnly Property IsDisposing() As Boolean
    ReadOnly Property IsDisposed() As Boolean
    ReadOnly Property IsWorking() As Boolean

    ReadOnly Property ConnCount() As Integer

    Function Start() As Boolean
    Function [Stop]() As Boolean

    Sub Dispose()

    Function CreateWorker(ByVal TcpClient As Net.Sockets.TcpClient, ByVal UseSSL As Boolean) As Boolean


End Interface

End Namespace
