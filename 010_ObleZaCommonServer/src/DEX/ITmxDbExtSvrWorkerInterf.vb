Imports System.Data.SqlClient

Namespace DEX

    ' ACHTUNG: Um eine Implmentierung in VBA zu erlauben, sollte im Setter ggf. Object verwendet werden.
    '          Dies aber bitte dann evtl. Dokumentieren...
    '
    Public Interface ITmxDbExtSvrWorkerInterf

        ' Der Logger für den Workder... Logging...
        WriteOnly Property Logger() As Object

        ' Die Datenbankverbindung des Hosts...
        Property DbConn() As Object

        ' In der Workfunction wird die Verbindung zur DB ggf. wieder aufgebaut (TimeOut) oder reconnected
        ' In diesem Fallr muss die Information des Wiederaufbaus der DB-verbindung nach Aussen gegeben werden können... (_MustRsetvSetCon-Flag)
        '
        ReadOnly Property DbConnReconnected() As Boolean

        ''' <summary>
        ''' Overloads differ in which host objects are passed. After any call, check
        ''' DbConnReconnected.
        ''' </summary>
        Function WorkFunction(ByVal Request As KsDexRequest) As KsDexResponse
        Function WorkFunction(ByVal Request As KsDexRequest, ByVal DbConn As Object) As KsDexResponse
        ''' <summary>
        ''' DbConn and Logger are typed Object, so the worker casts them itself.
        ''' </summary>
        Function WorkFunction(ByVal Request As KsDexRequest, ByVal DbConn As Object, ByVal Logger As Object) As KsDexResponse

        ' Die generische WorkFunction() bekommt alle Parameter als Array-of-Objects...
        Function WorkFunction(ByVal Request As KsDexRequest, ByVal Params() As Object) As KsDexResponse

        ' Status Abfrage ob in WorkFunction() eine Exception...
        ReadOnly Property HasException() As Boolean
        ''' <summary>
        ''' Read this after WorkFunction when HasException is True.
        ''' </summary>
        ReadOnly Property LastException() As Exception

    End Interface

End Namespace
