Imports System.Diagnostics
Imports System.Runtime.InteropServices.Marshal


Namespace DEX
''' <summary>
'''   Implementation of IKsDexLogger Interface
''' </summary>
Public Class KsDexLogger
    Inherits KsSvrLoggerBase
    Implements IKsDexLogger

#Region "Constructors/Destructors"
    Public Sub New(ByVal ThreadLogFile As String)
        MyBase.New(ThreadLogFile)
    End Sub

    Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFile As String)
        MyBase.New("", ThreadName, ThreadLogFile)
    End Sub
#End Region

#Region "IDEXLogger"
    ''' <summary>
    ''' Adds a data protocol entry
    ''' </summary>
    ''' <param name="Request">KsDexRequest</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddDataEntry(ByVal Request As KsDexRequest) As Boolean Implements IKsDexLogger.AddDataEntry
        Try
            ' This is only a starting value. It is replaced by the AddDataLog result, or by False
            ' if building the entry throws, for example when Request is Nothing.
            AddDataEntry = True
            ' The & operator concatenates Nothing values as empty strings, so a missing field
            ' leaves an empty slot rather than failing.
            Dim logentry As String = _
                "<== Client: " & Request.RemoteEP & _
                " // ClientSW: """ & Request.SenderType & """ - User: " & Request.UserID & _
                ", DataType: """ & Request.DataType & """, Crypt: """ & Request.DataCryption & """, DateEnc: """ & Request.DataEncoding & """, Data (B64): " & Request.RawDataB64
            AddDataEntry = AddDataLog(logentry)
        Catch ex As Exception
            AddDataEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a data protocol entry 
    ''' </summary>
    ''' <param name="Response">KSDexResponse</param>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddDataEntry(ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddDataEntry
        Try
            AddDataEntry = True
            Dim logentry As String = _
                "==> Client: " & Response.RemoteEP & _
                " // ServerSW: """ & Response.SenderType & """" & _
                ", DataType: """ & Response.DataType & """, Crypt: """ & Response.DataCryption & """, DateEnc: """ & Response.DataEncoding & """, Data (B64): " & Response.RawDataB64
            AddDataEntry = AddDataLog(logentry)
        Catch ex As Exception
            AddDataEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trace protocol entry (for debugging)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddTraceEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddTraceEntry
        Return AddTrace(Data)
    End Function


    ''' <summary>
    ''' Adds an error protocol entry
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    Public Function AddErrorEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddErrorEntry
        Return AddError(Data)
    End Function

    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Request">DEXRequest</param>
    Public Function AddTraficEntry(ByVal Request As KsDexRequest) As Boolean Implements IKsDexLogger.AddTraficEntry
        Try
            AddTraficEntry = True
            Dim logentry As String = _
                "<== Client: " & Request.RemoteEP & _
                " // ClientSW: """ & Request.SenderType & """ - User: " & Request.UserID & _
                ", Command: " & Request.Command & _
                ", RequestId: " & Request.RequestID & _
                ", HeaderCoding: " & CInt(Request.HeaderCoding).ToString

            AddTraficEntry = AddTrafic(logentry)
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function


    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Response">DEXResponse</param>
    Public Function AddTraficEntry(ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddTraficEntry
        Try
            AddTraficEntry = True
            Dim logentry As String = _
                "==> Client: " & Response.RemoteEP & _
                " // ServerSW: """ & Response.SenderType & """ - ReturnCode: " & Response.ReturnCode.ToString & _
                ", ReturnMsg.: " & Response.ReturnMessage & _
                ", RequestId: " & Response.RequestID & _
                ", HeaderCoding: " & CInt(Response.HeaderCoding).ToString

            AddTraficEntry = AddTrafic(logentry)
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a combined trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Request">DEXRequest</param>
    Public Function AddTraficEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddTraficEntry
        Try
            AddTraficEntry = True
            ' Request and response share one entry, joined by "    RESPONSE ==>". Unlike the HTTP
            ' logger there is no colon after RESPONSE, so anything reading both logs must handle
            ' both forms.
            Dim logentry As String = _
                "<== Client: " & Request.RemoteEP & _
                " // ClientSW: """ & Request.SenderType & """ - User: " & Request.UserID & _
                ", Command: " & Request.Command & _
                ", RequestId: " & Request.RequestID & _
                ", HeaderCoding: " & CInt(Request.HeaderCoding).ToString & _
                "    RESPONSE ==> Client: " & Response.RemoteEP & _
                " // ServerSW: """ & Response.SenderType & """ - ReturnCode: " & Response.ReturnCode.ToString & _
                ", ReturnMsg.: " & Response.ReturnMessage & _
                ", RequestId: " & Response.RequestID & _
                ", HeaderCoding: " & CInt(Response.HeaderCoding).ToString
            AddTraficEntry = AddTrafic(logentry)
        Catch ex As Exception
            AddTraficEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a trafic protocol entry (message flow)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Data">Message-Data as string</param>
    Public Function AddTraficEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddTraficEntry
        Return AddTrafic(Data)
    End Function

    ''' <summary>
    ''' Adds a user protocol entry (user login/logout)
    ''' </summary>
    ''' <returns>True if entry was successfully added to the logging queue, otherwise false</returns>
    ''' <param name="Request">DEXRequest</param>
    ''' <param name="Response">DEXResponse</param>
    Public Function AddUserEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean Implements IKsDexLogger.AddUserEntry
        Try
            Dim logentry As String = String.Empty
            AddUserEntry = True
            ' Only the exact commands "dex_userlogin" and "dex_userlogout" produce an entry; any
            ' other command returns False without logging.
            If Request.Command = "dex_userlogin" Then
                ' "-->" marks a login and "<--" a logout; the status is the response ReturnCode
                ' followed by its message.
                logentry = " --> User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString & " - " & Response.ReturnMessage
                ' The AddUserLog result is assigned, so True here means the entry was queued.
                AddUserEntry = AddUserLog(logentry)
            ElseIf Request.Command = "dex_userlogout" Then
                logentry = " <-- User: """ & Request.UserID & """, Status: " & Response.ReturnCode.ToString & " - " & Response.ReturnMessage
                AddUserEntry = AddUserLog(logentry)
            Else
                AddUserEntry = False
                Exit Function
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
    Public Function AddUserEntry(ByVal Data As String) As Boolean Implements IKsDexLogger.AddUserEntry
        ' Unlike the two-argument overload, the text is passed through without a command check;
        ' the AddUserLog result is returned.
        Return AddUserLog(Data)
    End Function

#End Region

End Class
End Namespace
