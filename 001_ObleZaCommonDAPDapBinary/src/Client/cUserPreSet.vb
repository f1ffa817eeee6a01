' Serializable value type that only groups the program, version, client, user, instance and
' session identifiers, a timestamp and a language number.
Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary

Namespace Client
  <Serializable()> _
  Public Structure cUserPreSet
#Region "Member"
    Public ProgId As String
    Public ProgVers As String
    Public ClientID As String
    Public UserID As String
    Public InstanceID As String
    Public SessionId As String
    Public TimeStamp As KsTlvBinDateTmx
    Public LanguageID As Integer
#End Region
  End Structure
End Namespace
