Namespace Clients.DEX3


#Region "Enumerationen."


    ''' <summary>
    ''' Gibt an, in welchem Status sich der Client befindet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum KsDex3ClientWorkStates

        ''' <summary>
        ''' Der Client wurde in die notwendigen Basis-Parameter initialisiert.
        ''' </summary>
        Initialised = 0

        ''' <summary>
        ''' Gerade wird eine TCPIP-Verbindung mit der Gegenstelle aufgebaut.
        ''' </summary>
        TcpConnect = 1

        ''' <summary>
        ''' Eine TCPIP-Verbindung zur Gegenstelle existiert, zudem wird eine DEX3-Verbindung zur Gegenstelle aufgebaut.
        ''' </summary>
        Dx3Connect = 2

        ''' <summary>
        ''' Der Thread verarbeitet gauerde die Bearbeitung der Ankommenden Anfragen.
        ''' </summary>
        Dx3HandleProcess = 3

        ''' <summary>
        ''' Gerade wird eine Bereitgestellte Anfrage an die Zielstelle gesendet.
        ''' </summary>
        Dx3PackageSend = 4

        ''' <summary>
        ''' Gerade wird auf eine Rückmeldung der Zielstelle gewarte, um eine gesandte Anfrage erfolgreich abzuschliessen.
        ''' </summary>
        Dx3PackageWait = 5

        ''' <summary>
        ''' Gerade werdne die Daten von der Zielstelle empfangen.
        ''' </summary>
        Dx3PackageRecv = 6

        ''' <summary>
        ''' Der Betriebs-Zustand ist undefiniert. Im fall einer Ableitung kann hier der Wert für 
        ''' eigene Code-Abschnitte abgefragt und bereitgestell werden.
        ''' </summary>
        Unspecified = 999

    End Enum


#End Region '"Enumerationen."

End Namespace
