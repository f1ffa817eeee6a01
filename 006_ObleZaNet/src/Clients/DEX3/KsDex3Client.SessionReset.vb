Namespace Clients.DEX3
    ''' <summary>
    ''' Second half of KsDex3Client: dropping the DEX3 session state once the TCP link is lost.
    ''' </summary>
    Partial Public Class KsDex3Client

        ''' <summary>
        ''' Forgets the connect response and the server state, so the next call has to connect
        ''' again (Dx3Connect) before packages can be sent.
        ''' </summary>
        Private Sub Dx3Clear()
            Me._Dx3DataConn = Nothing
            Me._Dx3ServerIsReady = False
            Me._Dx3PingSecsRemain = 0
            Me._Dx3WorkState = KsDex3ClientWorkStates.Initialised
        End Sub

    End Class
End Namespace
