' Declares the callback signatures for HTTP chunk progress and current-data notifications, and
' their ByRef arguments let a handler pass values back to the code that raises the call.
Namespace Http

    Public Delegate Sub KsHttpChnkPrgsEventHandler(ByVal Sender As Object, ByRef e As KsHttpChnkPrgsEventArgs)
    Public Delegate Sub KsHttpChnkCnrtDataEventHandler(ByVal Sender As Object, ByRef e As KsHttpChnkCrntDataEventArgs)
    ''' <summary>
    ''' Only the Count bytes of Data starting at Offset belong to this call, and a handler that sets
    ''' Abort changes the caller's variable once it returns.
    ''' </summary>
    Public Delegate Sub KsHttpCrntDataHandler(ByVal Sender As Object, ByVal Data() As Byte, _
                                                   ByVal Offset As Integer, ByVal Count As Integer, _
                                                   ByVal DataType As String, _
                                                   ByRef Abort As Boolean)
    Public Delegate Sub KsHttpCrntPrgrHandler(ByVal Sender As Object, _
                                                   ByVal Index As Integer, _
                                                   ByVal Min As Integer, ByVal Max As Integer, _
                                                   ByVal Value As Integer, _
                                                   ByVal Message As String, ByRef Abort As Boolean)
End Namespace
