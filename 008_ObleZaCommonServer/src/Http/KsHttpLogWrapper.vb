Namespace Http
''' <summary>
''' Wrapper-Deklaration
''' </summary>
Public Class KsHttpLogWrapper
    ''' <summary>
    ''' When this is Nothing, logging is off and every Add method returns False without doing
    ''' anything.
    ''' </summary>
    Private _Logger As IKsHttpLogger
    ''' <summary>
    ''' Empty constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor with logger
    ''' </summary>
    ''' <param name="Logger">IHTTPLogger </param>
    Public Sub New(ByVal Logger As IKsHttpLogger)
        ' The wrapper only holds the reference and has no Dispose, so the caller keeps ownership
        ' of the logger.
        _Logger = Logger
    End Sub
#Region "IHttpLogger"
    ''' <summary>
    ''' The property is write-only, so the logger can be swapped or set to Nothing after
    ''' construction but cannot be read back.
    ''' </summary>
    Public WriteOnly Property Logger() As IKsHttpLogger
        Set(ByVal value As IKsHttpLogger)
            _Logger = value
        End Set
    End Property

    ''' <summary>
    ''' Adds a data protocol entry (for debugging)
    ''' </summary>
    ''' <param name="Request">HttpRequest</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddDataEntry(ByVal Request As KsHttpRequest) As Boolean
        ' If _Logger is Nothing, the function result is never assigned and keeps its default,
        ' False.
        Try
            If _Logger IsNot Nothing Then
                AddDataEntry = _Logger.AddDataEntry(Request)
            End If
        Catch ex As Exception
            ' Exceptions from the logger are swallowed here, so logging failures do not reach the
            ' caller's request handling.
            AddDataEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a data protocol entry (for debugging)
    ''' </summary>
    ''' <param name="Response">HttpResponse</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddDataEntry(ByVal Response As KsHttpResponse) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddDataEntry = _Logger.AddDataEntry(Response)
            End If
        Catch ex As Exception
            AddDataEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trace protocol entry (for debugging)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddTraceEntry(ByVal Data As String) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddTraceEntry = _Logger.AddTraceEntry(Data)
            End If
        Catch ex As Exception
            AddTraceEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Request">HttpRequest</param>
    Public Function AddTraficEntry(ByVal Request As KsHttpRequest) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddTraficEntry = _Logger.AddTraficEntry(Request)
            End If
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a combined trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Request">HttpRequest</param>
    Public Function AddTraficEntry(ByVal Request As KsHttpRequest, ByVal Response As KsHttpResponse) As Boolean
        ' This follows the same pattern as the other methods: one guarded call, returning False
        ' when no logger is set or it throws.
        Try
            If _Logger IsNot Nothing Then
                AddTraficEntry = _Logger.AddTraficEntry(Request, Response)
            End If
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Response">HttpResponse</param>
    Public Function AddTraficEntry(ByVal Response As KsHttpResponse) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddTraficEntry = _Logger.AddTraficEntry(Response)
            End If
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Data">Message-Data as string</param>
    Public Function AddTraficEntry(ByVal Data As String) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddTraficEntry = _Logger.AddTraficEntry(Data)
            End If
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a user protocol entry (user login/logout)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Data">Message-Data as string</param>
    Public Function AddUserEntry(ByVal Data As String) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddUserEntry = _Logger.AddUserEntry(Data)
            End If
        Catch ex As Exception
            AddUserEntry = False
        End Try
    End Function

#End Region

End Class
End Namespace
