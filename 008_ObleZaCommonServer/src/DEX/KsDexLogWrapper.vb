Namespace DEX
''' <summary>
''' Common wrapper for an IKsDexLogger implementation.
'''   The wrapper handles the calls by redirecting them to the previously constructed implementing 
'''   class. If no instance of the encapsulated class is present, the calls are completely ignored.
'''   All encapsulated method calls are wrapped within a exceptionhandler, exceptions are ALWAYS ignored.
'''   The "encapsulation" is acchieved by a wrapper method that handles exactly ONE interface call.
''' </summary>
Public Class KsDexLogWrapper
    Implements IDisposable
    ''' <summary>
    ''' When this is Nothing, every call is ignored and returns False. The wrapper disposes this
    ''' instance in Dispose.
    ''' </summary>
    Private _Logger As IKsDexLogger
    Private disposedValue As Boolean = False        ' Dient zur Erkennung überflüssiger Aufrufe.

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    '''   Constructs a new DEXLogWrapper
    ''' </summary>
    ''' <param name="Logger">The logger to encapsulate</param>
    Public Sub New(ByVal Logger As IKsDexLogger)
        _Logger = Logger
    End Sub

#Region "IDEXLogger"
    ''' <summary>
    ''' Replacing the logger does not dispose the previous one; only the instance held at Dispose
    ''' time is disposed.
    ''' </summary>
    Public WriteOnly Property Logger() As IKsDexLogger
        Set(ByVal value As IKsDexLogger)
            _Logger = value
        End Set
    End Property
    ''' <summary>
    ''' Adds a data protocol entry (for debugging)
    ''' </summary>
    ''' <param name="Request">DEXRequest</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddDataEntry(ByVal Request As KsDexRequest) As Boolean
        Try
            ' With no logger the result is never assigned and stays False, matching the class
            ' summary that calls are ignored.
            If _Logger IsNot Nothing Then
                AddDataEntry = _Logger.AddDataEntry(Request)
            End If
        Catch ex As Exception
            ' Any exception from the logger ends here, so logging exceptions do not reach the
            ' caller.
            AddDataEntry = False
        End Try
    End Function
    ''' <summary>
    ''' Adds a data protocol entry (for debugging)
    ''' </summary>
    ''' <param name="Response">DEXResponse</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddDataEntry(ByVal Response As KsDexResponse) As Boolean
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
    ''' <param name="Request">KsDEXMessage</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddTraficEntry(ByVal Request As KsDexRequest) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddTraficEntry = _Logger.AddTraficEntry(Request)
            End If
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <param name="Request">DEXRequest</param>
    ''' <param name="Response">DEXResponse</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddTraficEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean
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
    ''' <param name="Response">KsDEXMessage</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddTraficEntry(ByVal Response As KsDexResponse) As Boolean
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
    ''' <param name="Data">Data as string</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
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
    ''' <param name="Request">KsDEXMessage</param>
    ''' <param name="Response">KsDEXMessage</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddUserEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean
        Try
            If _Logger IsNot Nothing Then
                AddUserEntry = _Logger.AddUserEntry(Request, Response)
            End If
        Catch ex As Exception
            AddUserEntry = False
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

#Region " IDisposable Support "
    ''' <summary>
    '''   Create standard-like (event log) text for user event (IKsDEXSvrLogger Interface)
    ''' </summary>
    Public Function GetEventTextUserEnty(ByVal RemEP As String, ByVal Request As KsDexRequest, ByVal Response As KsDexResponse, ByVal IsLogIn As Boolean) As String
        Try
            ' This mirrors the "-->"/"<--" user entries of KsDexLogger, prefixed with a timestamp
            ' and RemEP.
            If IsLogIn Then
                ' "/" in the format string is the culture's date separator and Now is local time,
                ' so the prefix follows the server's regional settings. The layout is day, month,
                ' four-digit year, then 24-hour time with milliseconds.
                GetEventTextUserEnty = Now.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " --> User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString & " - " & Response.ReturnMessage
            Else
                GetEventTextUserEnty = Now.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " <-- User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString & " - " & Response.ReturnMessage
            End If
        Catch ex As Exception
            ' If reading Request or Response throws, for example when one is Nothing, a line with
            ' timestamp, RemEP and the exception message is still returned, so callers always get
            ' text.
            If IsLogIn Then
                GetEventTextUserEnty = Now.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " LogIn: ""GetEventTextUserEntry-Excpt.: """ & ex.Message
            Else
                GetEventTextUserEnty = Now.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & RemEP & " LogOut: ""GetEventTextUserEntry-Excpt.: """ & ex.Message
            End If
        End Try
    End Function

    'IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call does cleanup, and the wrapped logger is disposed only when disposing
        ' is True and it implements IDisposable.
        If Not Me.disposedValue Then
            If disposing Then
                If _Logger IsNot Nothing Then
                    Try
                        ' Disposal exceptions are swallowed like logging exceptions. Disposing the
                        ' wrapper also disposes a logger that other code may still share.
                        If TypeOf _Logger Is IDisposable Then
                            Dim myDisposable As IDisposable = CType(_Logger, IDisposable)
                            myDisposable.Dispose()
                            myDisposable = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
        ' This is set even when disposing is False, so a later Dispose(True) no longer disposes
        ' the logger. _Logger is not cleared, so Add calls still forward to the disposed instance.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic bereitgestellt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben im Bereinigungscode "Dispose(ByVal disposing As Boolean)" ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

End Namespace
