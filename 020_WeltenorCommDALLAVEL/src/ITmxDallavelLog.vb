''' <summary>
''' Logs a Request/Response string pair with a Boolean result, and exposes GetKey and Formated.
''' </summary>
Public Interface ITmxDallavelLog
    Function LogRequest(Request As String, Response As String) As Boolean

    ReadOnly Property GetKey As String

    Property Formated As Boolean

End Interface
