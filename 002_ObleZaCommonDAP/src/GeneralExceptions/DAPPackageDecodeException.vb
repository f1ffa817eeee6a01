' An exception raised when decoding a DAP package fails, for instance when a TLV_Factory read
' reports failure. Every constructor forwards its arguments to DAPBaseException, and ToString puts
' the function name in front of the message.
Imports System.Runtime.Serialization

Namespace GeneralExceptions
<Serializable> _
Public Class DAPPackageDecodeException : Inherits DAPBaseException

    Private Const BASEMSG As String = "Unexpacted exception or a function delivered a returnvalue that indicates a failure"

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
    ''' Gives Function: "F" --&gt; message, and adds the base ToString in parentheses only when
    ''' there is an inner exception. A blank or whitespace-only function name replaces all of this
    ''' with the fixed text plus the base ToString.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim strReturn As String = "Function: """ & [Function] & """ --> " & Me.Message
        If Me.InnerException IsNot Nothing Then strReturn &= " (" & MyBase.ToString() & ")"
        If [Function].Trim.Length = 0 Then
            strReturn = "Function: unknown --> Unexpacted exception or a function delivered a returnvalue that indicates a failure(" & MyBase.ToString() & ")"
        End If
        Return strReturn
    End Function

End Class
End Namespace
