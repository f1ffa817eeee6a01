' Turns HTTP requests and responses into one-line text entries and passes them to the inherited
' KsSvrLoggerBase methods, one per log kind: data, trafic, trace, error and user. The request and
' response overloads build the text from endpoint, header and content properties, while the string
' overloads pass text through unchanged. Each building overload returns the base method's result
' and turns any exception raised while building or queuing into False. A caller such as
' KsHttpLogWrapper therefore gets a Boolean instead of an exception.
Imports System.Runtime.InteropServices.Marshal
Imports System.Text


Namespace Http
Public Class KsHTTPLogger
    Inherits KsSvrLoggerBase
    Implements IKsHttpLogger

#Region "Members"
    Private Const CODEPAGE As Integer = 1252
    Private _Enc As UTF8Encoding = New UTF8Encoding()
#End Region

#Region "Constructors/Descructors"
    Public Sub New(ByVal ThreadLogFile As String)
        MyBase.New(ThreadLogFile)
    End Sub

    ''' <summary>
    ''' The base receives an empty string as its first argument, with the thread name and log file
    ''' after it.
    ''' </summary>
    Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFile As String)
        MyBase.New("", ThreadName, ThreadLogFile)
    End Sub
#End Region

#Region "IHttpLogger"
    ''' <summary>
    ''' "&lt;==" marks the client-to-server direction, and the User-Agent header names the client
    ''' software. The body is written through InternalContentBase64 in its Base64 form.
    ''' </summary>
    Public Function AddDataEntry(ByVal Request As KsHttpRequest) As Boolean Implements IKsHttpLogger.AddDataEntry
        Try
            ' True is only a starting value; it is overwritten by the AddDataLog result, or by
            ' False when a property access throws, for example when Request is Nothing.
            AddDataEntry = True
            Dim logentry As String = _
                "<== Client: " & Request.RemoteEP & _
                " // ClientSW.: """ & Request.Headers(KsHttpHeaderFields.HEADER_USERAGENT) & """" & _
                " - ContentType: """ & Request.ContentType & """, ContentEncoding: """ & Request.ContentEncoding & """, Data (Base64): " & Request.InternalContentBase64
            AddDataEntry = AddDataLog(logentry)
        Catch ex As Exception
            AddDataEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the request overload, using "==&gt;" for server-to-client and the Server header in
    ''' place of User-Agent.
    ''' </summary>
    Public Function AddDataEntry(ByVal Response As KsHttpResponse) As Boolean Implements IKsHttpLogger.AddDataEntry
        Try
            AddDataEntry = True
            Dim logentry As String = _
                "==> Client: " & Response.RemoteEP & _
                " // Server-SW.: """ & Response.Headers(KsHttpHeaderFields.HEADER_SERVER) & """" & _
                " - ContentType: """ & Response.ContentType & """, ContentEncoding: """ & Response.ContentEncoding & """, Data (Base64): " & Response.InternalContentBase64
            AddDataEntry = AddDataLog(logentry)
        Catch ex As Exception
            AddDataEntry = False
        End Try
    End Function

    ''' <summary>
    ''' There is no Try here, so an exception from AddTrace reaches the caller, unlike in the
    ''' formatting overloads.
    ''' </summary>
    Public Function AddTraceEntry(ByVal Data As String) As Boolean Implements IKsHttpLogger.AddTraceEntry
        Return AddTrace(Data)
    End Function

    Public Function AddErrorEntry(ByVal Data As String) As Boolean Implements IKsHttpLogger.AddErrorEntry
        Return AddError(Data)
    End Function

    ''' <summary>
    ''' A trafic entry records host, URI, method, content length and content type, but not the body,
    ''' which only data entries carry.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Request As KsHttpRequest) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Try
            AddTraficEntry = True
            Dim logentry As String = _
                "<== Client: " & Request.RemoteEP & _
                " // ClientSW.: """ & Request.Headers(KsHttpHeaderFields.HEADER_USERAGENT) & """" & _
                " - Host: """ & Request.Host & """, URI: """ & Request.URI & """, Method: """ & Request.Method.ToString & _
                    """, ContentLen: " & Request.ContentLength.ToString & ", ContentType: """ & Request.ContentType & """"
            AddTraficEntry = AddTrafic(logentry)
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' StatusCode is concatenated directly, while ContentLength goes through ToString.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Response As KsHttpResponse) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Try
            AddTraficEntry = True
            Dim logentry As String = _
                "==> Client: " & Response.RemoteEP & _
                " // Server-SW.: """ & Response.Headers(KsHttpHeaderFields.HEADER_SERVER) & """" & _
                " - StatusCode: " & Response.StatusCode & ", StatusMessage: """ & Response.StatusMsg & _
                    """, ContentLen: " & Response.ContentLength.ToString & ", ContentType: """ & Response.ContentType & """"
            AddTraficEntry = AddTrafic(logentry)
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Joins the request and response texts with "    RESPONSE:" so that one AddTrafic call records
    ''' the pair. If either argument is Nothing, nothing is queued and False is returned.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Request As KsHttpRequest, ByVal Response As KsHttpResponse) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Try
            AddTraficEntry = True
            Dim logentry As String = _
                "<== Client: " & Request.RemoteEP & _
                " // ClientSW.: """ & Request.Headers(KsHttpHeaderFields.HEADER_USERAGENT) & """" & _
                " - Host: """ & Request.Host & """, URI: """ & Request.URI & """, Method: """ & Request.Method.ToString & _
                    """, ContentLen: " & Request.ContentLength.ToString & ", ContentType: """ & Request.ContentType & """" & _
                "    RESPONSE: ==> Client: " & Response.RemoteEP & _
                " // Server-SW.: """ & Response.Headers(KsHttpHeaderFields.HEADER_SERVER) & """" & _
                " - StatusCode: " & Response.StatusCode & ", StatusMessage: """ & Response.StatusMsg & _
                    """, ContentLen: " & Response.ContentLength.ToString & ", ContentType: """ & Response.ContentType & """"

            AddTraficEntry = AddTrafic(logentry)
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Passes text unchanged with no exception handling, like AddTraceEntry.
    ''' </summary>
    Public Function AddTraficEntry(ByVal Data As String) As Boolean Implements IKsHttpLogger.AddTraficEntry
        Return AddTrafic(Data)
    End Function

    ''' <summary>
    ''' Only a string overload exists, so no login or logout text is built here; the caller supplies
    ''' the full entry.
    ''' </summary>
    Public Function AddUserEntry(ByVal Data As String) As Boolean Implements IKsHttpLogger.AddUserEntry
        Return AddUserLog(Data)
    End Function
#End Region

End Class
End Namespace
