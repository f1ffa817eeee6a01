''' <summary>
''' Declares conversion of a command's data to a string (optionally XML) and from a string, plus a
''' data check, each with an overload that reports extra detail through a ByRef argument.
''' </summary>
Public Interface IQuavitoTexCmdDecode
	Function ToDataString(AsXml As Boolean) As String
	Function ToDataString(AsXml As Boolean, ByRef IsOk As Boolean) As String
	Function FromDataString(Data As String) As Boolean
	Function FromDataString(Data As String, ByRef Infos As String) As Boolean
	Function ChkData() As Boolean
	Function ChkData(ByRef Result As String) As Boolean
End Interface
