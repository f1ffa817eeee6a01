Namespace Http
    ''' <summary>It defines the status code for a Request Item</summary>
    ''' <remarks></remarks>
    Public Enum KsHttpRqstSqnzrItemState As Integer
        ''' <summary>This is the initial Status code of a Request Item</summary>
        Initialized = 0
        ''' <summary>The Request Item is waiting for being processed</summary>
        Waiting = 1
        ''' <summary>The Request Item is actually processed</summary>
        Processing = 2
        ''' <summary>The Request Item has been processed</summary>
        Ready = 3
        ''' <summary>The Request Item could not be processed</summary>
        Retry = 4
        ''' <summary>The Request Item could not be processed</summary>
        ReadyFailure = 5
    End Enum

End Namespace
