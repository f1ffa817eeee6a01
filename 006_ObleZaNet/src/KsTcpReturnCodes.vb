''' <summary>
''' Return codes of the TCP clients (KsSvrTcpClient.ReturnCode). A running transfer holds
''' Accepted; anything else is a failure code or the HTTP status that ended it.
''' </summary>
Public Enum KsTcpReturnCodes As Integer
    Accepted = 0
End Enum
