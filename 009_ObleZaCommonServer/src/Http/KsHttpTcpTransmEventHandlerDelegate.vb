Imports ObleZa.Common.Server.Http

Namespace Http

    ''' <summary>It defines the Event hanlder for Data Transmission Operation Events</summary>
    ''' <param name="Sender">The instance of the class which thrown the Event</param>
    ''' <param name="e">The collection of arguments for the Event</param>
    Public Delegate Sub KsHttpTcpTransmEventHandler(ByVal Sender As Object, ByRef e As KsHttpTcpTransmEventArgs)

End Namespace
