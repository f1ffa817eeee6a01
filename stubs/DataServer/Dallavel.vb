' DataServer stand-in (not the product's server), area "Dallavel": the DALLAVEL API that 020's TmxDallavel talks
' to, over plain HTTP on 127.0.0.1 (its own port: --api-port, 25580 by default), in the same process and on the
' same data as the DEX side.

Public Module Dallavel

    ''' <summary>Starts the API's listener on 127.0.0.1:Port.</summary>
    Public Sub Start(ByVal Port As Integer)
    End Sub

    ''' <summary>Stops the listener.</summary>
    Public Sub [Stop]()
    End Sub

End Module
