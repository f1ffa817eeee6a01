Option Strict On
Option Explicit On
Option Compare Binary

Namespace Http2w

    ''' <summary>
    ''' Each constant is a path prefix of the form KsHttp2w/NAME/, and the trailing slash is part of
    ''' the value.
    ''' </summary>
    Public Class KsHttp2wCommands

        ''' <summary>Http command for opening a connection.</summary>
        Public Const c2wConn As String = "KsHttp2w/CONN/"

        ''' <summary>Http command to give information about disconnecting a connection.</summary>
        Public Const c2wWillReconn As String = "KsHttp2w/WILLRECONN/"

        ''' <summary>Http command to give information about reconnecting a disconnected connection.</summary>
        Public Const c2wReconn As String = "KsHttp2w/RECONN/"

        ''' <summary>Http command to give information about closing a connection.</summary>
        Public Const c2wDisConn As String = "KsHttp2w/DISCONN/"

        ''' <summary>Http command for a ping message.</summary>
        Public Const c2wPing As String = "KsHttp2w/PING/"

        ''' <summary>Http command for neutral data of the user.</summary>
        Public Const c2wData As String = "KsHttp2w/DATA/"

    End Class

End Namespace
