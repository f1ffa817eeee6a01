' An exception for a client data package whose structure is wrong. Its constructors forward to
' DAPBaseException, with the parameterless one using BASEMSG, and ToString adds the function name,
' the inner exception and the stack trace.
Imports System.Runtime.Serialization

Namespace GeneralExceptions
<Serializable> _
Public Class DAPPackageStructureException : Inherits DAPBaseException

    Private Const BASEMSG As String = "The structure of the client-data-package isn't correct"

    Public Sub New()
        MyBase.New(BASEMSG)
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
        MyBase.New(Message, InnerException)
    End Sub

    Public Sub New(ByVal Message As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
    End Sub

    Public Sub New(ByVal Message As String, ByVal [Function] As String, ByVal InnerException As System.Exception)
        MyBase.New(Message, [Function], InnerException)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Appends the inner exception's ToString after " ---&gt; " and the stack trace on a new line.
    ''' StackTrace is Nothing for an exception that was never thrown, so that part is then skipped.
    ''' A blank function name replaces everything with the fixed text plus the base ToString.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim strReturn As String = "Function: """ & [Function] & """ --> " & Me.Message
        If InnerException IsNot Nothing Then strReturn &= " ---> " & InnerException.ToString()
        If StackTrace IsNot Nothing Then strReturn &= Environment.NewLine & StackTrace
        If [Function].Trim.Length = 0 Then
            strReturn = "Function: unknown --> The structure of the client-data-package isn't correct(" & MyBase.ToString() & ")"
        End If
        Return strReturn
    End Function

End Class
End Namespace
