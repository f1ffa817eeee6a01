Imports ObleZa.Net.Data.Http

Namespace Clients.HTTP

#Region "Delegaten für die Event-Behandlung."

    ''' <summary>
    ''' Stellt die Delegate-Signatue für den Event-Handler HttpClientEvent dar.
    ''' </summary>
    ''' <param name="Sender">DEr Sender der Events.</param>
    ''' <param name="State">Die aktuelle Verbindungs-Zustands-Information.</param>
    ''' <remarks></remarks>
    Public Delegate Sub KsHttpClientConnStateDelegate(ByVal Sender As Object, ByVal State As KsHttpConnStates)

    ''' <summary>
    ''' Definiert die Signatur einer Methode, die die Daten für eine Ping-Anfrage erzeugt.
    ''' </summary>
    ''' <param name="Request">Die zu füllende Anfrage.</param>
    ''' <returns>Gibt True zurück, wenn die Anfrage erzeugt wurde.</returns>
    Public Delegate Function KsHttpClientPingDataGeneratorDelegate(ByRef Request As KsHttpRequest) As Boolean

    ''' <summary>
    ''' Stellt die Delegate-Signatur für Zustandsänderungen des Clients dar.
    ''' </summary>
    ''' <param name="Sender">Der Sender des Events.</param>
    ''' <param name="E">Die Event-Argumente.</param>
    Public Delegate Sub KsHttpClientStateChangedEventHandler(ByVal Sender As Object, ByRef E As KsHttpClientStateChangedEventArgs)


#End Region '"Delegaten für die Event-Behandlung."

End Namespace
