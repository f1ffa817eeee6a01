' Protocol choices. NotSet is 0, and the following members count upward from 1.
Namespace TCP
Public Enum KsTcpTlsTypes As Integer
    NotSet = 0
    Automatic
    [Default]
    SSL2
    SSL3
    TLS
    TLS11
    TLS12
    TLS13

End Enum
End Namespace
