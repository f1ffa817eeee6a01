Namespace TCP
''' <summary>
''' Connection data that supplies encoded user credentials and an HTTP URL.
''' </summary>
Public Interface IKsTcpConnData

    Overloads Function GetCodedUserAuth() As String

    Overloads Function GetCodedUserAuth(ByVal Mode As Int32) As String

    Function GetHttpURL() As String

End Interface
End Namespace
