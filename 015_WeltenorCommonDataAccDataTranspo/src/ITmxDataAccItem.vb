Public Interface ITmxDataAccItem

    ''' <summary>
    ''' Ladet die Daten Der Verbindungsliste
    ''' </summary>
    ''' <param name="DataLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function FromDataLine(ByVal DataLine As String) As Boolean

    ''' <summary>
    ''' Sichert die Daten der Verbindungsliste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ToDataLine() As String

    ''' <summary>
    ''' Sichert die Daten der Verbindungsliste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ToDataLine(ByRef IsOk As Boolean) As String

    ''' <summary>
    ''' Liefert eine neue Instanz zurück (inkl. CollectionItems)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetNewInstance() As ITmxDataAccItem

End Interface
