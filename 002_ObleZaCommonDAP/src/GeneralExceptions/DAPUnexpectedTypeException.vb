' An exception for an unexpected TLV tag or data type, thrown by DecodeData in DAPfData and
' DAPfParamter. Its constructors forward to DAPBaseException, with the parameterless one using
' BASEMSG.
Imports System.Runtime.Serialization

Namespace GeneralExceptions
<Serializable> _
Public Class DAPUnexpectedTypeException : Inherits DAPBaseException

    Private Const BASEMSG As String = "Unexpected datatype or TLV-Type (Tokken)"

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
    ''' A Nothing or empty function name gives the fixed text plus the base ToString. A
    ''' whitespace-only name is not treated as blank here, unlike the Trim check in the other two
    ''' exceptions. Otherwise the base ToString is appended only when there is an inner exception.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim strReturn As String = "Function: """ & [Function] & """ --> " & Me.Message
        If String.IsNullOrEmpty([Function]) Then
            strReturn = "Function: unknown --> Unexpected datatype or TLV-Type (Tokken)(" & MyBase.ToString() & ")"
        ElseIf Me.InnerException IsNot Nothing Then
            strReturn = strReturn & " (" & MyBase.ToString() & ")"
        End If
        Return strReturn
    End Function


End Class
End Namespace
