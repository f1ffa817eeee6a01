' Factory contract that returns new server connections through a ByRef argument, optionally for a
' context item, and keeps last-exception state and a settable logger.
Imports ObleZa.Common20.Logging.Server

Namespace Data.DB
Public Interface IKsDbConnFactory
    Function CreateNewConnection(ByRef NewConn As IKsDbServerConnection) As Boolean
    Function CreateNewConnection(ByVal Context As KsDbContextItem, ByRef NewConn As IKsDbServerConnection) As Boolean
    ReadOnly Property LastException() As Exception
    ReadOnly Property HasException() As Boolean
    Property LogEngine() As KsSvrLoggerBase
End Interface
End Namespace
