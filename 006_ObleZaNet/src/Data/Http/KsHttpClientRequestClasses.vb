Namespace Data.Http

#Region "Delegaten."

    ''' <summary>
    ''' Stellt die Delegate-Signatur für die Übergabe aktueller Chunk-Daten dar.
    ''' </summary>
    Public Delegate Sub KsHttpChnkCnrtDataEventHandler(ByVal Sender As Object, ByRef e As KsHttpChnkCrntDataEventArgs)

    ''' <summary>
    ''' Stellt die Delegate-Signatur für den Fortschritt der Chunk-Verarbeitung dar.
    ''' </summary>
    Public Delegate Sub KsHttpChnkPrgsEventHandler(ByVal Sender As Object, ByRef e As KsHttpChnkPrgsEventArgs)

    ''' <summary>
    ''' Stellt die Delegate-Signatur für die Übergabe aktueller Daten dar.
    ''' </summary>
    Public Delegate Sub KsHttpCrntDataHandler(ByVal Sender As Object, ByVal Data() As Byte, ByVal Offset As Integer,
                                              ByVal Count As Integer, ByVal DataType As String, ByRef Abort As Boolean)

    ''' <summary>
    ''' Stellt die Delegate-Signatur für Fortschrittsmeldungen dar.
    ''' </summary>
    Public Delegate Sub KsHttpCrntPrgrHandler(ByVal Sender As Object, ByVal Index As Integer, ByVal Min As Integer,
                                              ByVal Max As Integer, ByVal Value As Integer, ByVal Message As String,
                                              ByRef Abort As Boolean)

    ''' <summary>
    ''' Stellt die Delegate-Signatur für Fortschrittsmeldungen mit 64-Bit-Werten dar.
    ''' </summary>
    Public Delegate Sub KsHttpCrntPrgrHandler64(ByVal Sender As Object, ByVal Index As Integer, ByVal Min As Long,
                                                ByVal Max As Long, ByVal Value As Long, ByVal Message As String,
                                                ByRef Abort As Boolean)

    ''' <summary>
    ''' Definiert die Signatur einer Methode, die nach Abschluss einer Anfrage aufgerufen wird.
    ''' </summary>
    Public Delegate Function KsHttpRequestReady2Delegate(ByVal Request As KsHttpRequest, ByVal Response As KsHttpResponse,
                                                         ByVal HandleExcpt As Exception) As Boolean

    ''' <summary>
    ''' Definiert die Signatur einer Methode, die nach Abschluss einer Anfrage aufgerufen wird.
    ''' </summary>
    Public Delegate Function KsHttpRequestReadyDelegate(ByVal Response As KsHttpResponse,
                                                        ByVal HandleExcpt As Exception) As Boolean

#End Region '"Delegaten."

End Namespace
