''' <summary>
''' Definiert den Schnittstellenvertrag zwischen einem Netzwerk-Datenaustausch-Protokoll 
''' und der Netzwerk-Schicht.
''' </summary>
''' <param name="Data">Die Daten im Verlauf der funktion.</param>
''' <returns>Gibt True zurück, wenn die Prüfung erfolgreich war.</returns>
''' <remarks></remarks>
Public Delegate Function KsTcpClientCheckConnSendDelegate(ByVal Data() As Byte, ByVal Offset As Integer,
                                                          ByVal Count As Integer) As Boolean


''' <summary>
''' Definiert die Signatur einer Methode zum Empfangen von Daten
''' sofern eine Verbindung getsete werden soll.
''' </summary>
''' <param name="Data">Die Daten im Verlauf der funktion.</param>
''' <param name="Offset">Der offstet ab dem Bytes empfangen werden.</param>
''' <param name="Received">Anzahl der empfangenen Bytes.</param>
''' <returns>Gibt True zurück, wenn die Prüfung erfolgreich war.</returns>
''' <remarks></remarks>
Public Delegate Function KsTcpClientCheckConnRecvDelegate(ByRef Data() As Byte, ByVal Offset As Integer,
                                                          ByRef Received As Integer) As Boolean


''' <summary>
''' Definiert den Schnittstellenvertrag zwischen einem Netzwerk-Datenaustausch-Protokoll 
''' und der Netzwerk-Schicht.
''' </summary>
''' <returns>Gibt True zurück, wenn die Prüfung erfolgreich war.</returns>
''' <remarks></remarks>
Public Delegate Function KsTcpClientCheckConnectionDelegate(ByVal SendDlgt As KsTcpClientCheckConnSendDelegate,
                                                            ByVal RecvDlgt As KsTcpClientCheckConnRecvDelegate,
                                                            ByRef Except As Exception) As Boolean

''' <summary>
''' Stellt die Delegate-Signatur für das Verbindungs-Event eines TCP-Clients dar.
''' </summary>
''' <param name="Sender">Der Sender des Events.</param>
''' <param name="E">Die Event-Argumente.</param>
Public Delegate Sub KsTcpClientConnectEvent(ByVal Sender As Object, ByRef E As KsTcpConnectEventArgs)

''' <summary>
''' Gibt den Zustand eines Sockets an.
''' </summary>
Public Enum KsTcpSocketStates

    ''' <summary>
    ''' Values are grouped by phase: 0 and 1 before any connection, 10 to 12 from opening to
    ''' connected, and 20 and 21 while closing. 990 and 999 cover disposal and failure. New
    ''' members belong in the matching group so the numbers keep reflecting the phase.
    ''' </summary>
    NoSocket = 0
    SocketInit = 1
    Opening = 10
    Opened = 11
    Connected = 12
    Closing = 20
    Disconnect = 21
    Disposing = 990
    [Error] = 999

End Enum
