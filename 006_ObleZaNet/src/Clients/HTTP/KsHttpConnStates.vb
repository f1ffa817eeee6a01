Imports System

Namespace Clients.HTTP


#Region "Enumerationen zum Speichern der Client-Konfiguration."

    ''' <summary>
    ''' Gibt an, in welchem Status sich der Client befindet.
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()>
    Public Enum KsHttpConnStates

        ''' <summary>
        ''' Die Verbindung wurde initialisiert und kann nun verwendet werden.
        ''' </summary>
        Initialized = 0

        ''' <summary>
        ''' Die Verbindung ist getrennt.
        ''' </summary>
        Disconnected = 1

        ''' <summary>
        ''' Die Verbindung wird gerade aufgebaut.
        ''' </summary>
        Connecting = 2

        ''' <summary>
        ''' Die Verbindung steht.
        ''' </summary>
        Connect = 4

        ''' <summary>
        ''' Die Verbindung steht, es aktuell liegt aber keine Sendung an
        ''' und es erflgt kein empfang.
        ''' </summary>
        Idle = 8

        ''' <summary>
        ''' Der Client sendet Daten an den Server.
        ''' </summary>
        Sending = 16

        ''' <summary>
        ''' Der Client wartet auf eine Antwort des Servers.
        ''' </summary>
        WaitForAnswer = 32

        ''' <summary>
        ''' Der Client empfängt aktuell vom Server.
        ''' </summary>
        Receiving = 64


        ''' <summary>
        ''' Der Client verarbeitet gerade Daten.
        ''' </summary>
        Working = 128

        ''' <summary>
        ''' Die Verbindung wird gerade getrennt.
        ''' </summary>
        Disconnecting = 256

        ''' <summary>
        ''' Die Verbindung wird gerade freigegeben.
        ''' </summary>
        Disposing = 512

        ''' <summary>
        ''' Die Verbindung wurde freigegeben.
        ''' </summary>
        Disposed = 1024


        ''' <summary>
        ''' Stellt fest, ob eine Verbindung vorliegt.
        ''' </summary>
        IsConnected = Connect Or Idle Or Sending Or WaitForAnswer Or Receiving Or Working


    End Enum

#End Region '"Enumerationen zum Speichern der Client-Konfiguration."

End Namespace
