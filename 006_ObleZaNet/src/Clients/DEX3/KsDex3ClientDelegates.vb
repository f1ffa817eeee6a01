Imports ObleZa.Net.Data.Dex3

Namespace Clients.DEX3

#Region "Delegaten für die Event-Behandlung."

    ''' <summary>
    ''' Definiert ien Code-Abschnitt, um zu prüfen ob das Programm überhaupt in einen bestimmten Zustand
    ''' überführt werden kann.
    ''' </summary>
    ''' <param name="ThreadParams">Die Aktuellen Parameter des Controlling-Threads.</param>
    ''' <returns>Gibt True zurück, wenn das Programm starten, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Delegate Function KsDex3ClientPrcReadyDelegate(ByRef ThreadParams As KsDex3ClientThreadParams) As Boolean

    ''' <summary>
    ''' Stellt die Delegate-Signatur für Fortschrittsmeldungen des Clients dar.
    ''' </summary>
    ''' <param name="Sender">Der Sender des Events.</param>
    ''' <param name="E">Die Fortschrittsinformationen.</param>
    Public Delegate Sub KsDexClientProgressEventHandler(ByVal Sender As Object, ByRef E As KsDx3ProgressEventArgs)


#End Region '"Delegaten für die Event-Behandlung."


End Namespace
