''' <summary>
''' A TEX data field (text, number, boolean, date, time span, tariff stages, binary) that is
''' written to and read from its data-string form and knows whether it holds a valid value.
''' </summary>
Public Interface IQuavitoTexDecoding
    Function ToDataString() As String
    Function ToDataString(ByRef IsOk As Boolean) As String
    Function FromDataString(ByVal Data As String) As Boolean
    Function FromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
    Function CheckRange(ByVal StartVal As Object, ByVal EndVal As Object, ByRef Infos As String) As Boolean
    Property IsValid() As Boolean
End Interface
