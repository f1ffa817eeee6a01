''' <summary>
''' Holds a server's local IP string, integer endpoint value and SSL switch.
''' </summary>
Friend Structure ServerConfig
    Friend SvrLocalIP As String
    Friend SvrLocalEP As Integer
    Friend SvrUseSSL As Boolean
End Structure
