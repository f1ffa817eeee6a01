' Abstract contract for server log records: any subclass must supply a timestamp, server address,
' port, server type name and duration, so code holding a QuavitoSvrLogBase reference can read
' these five values from any record.
Imports Weltenor.Common
Namespace Server.DataClasses
<QuavitoCodeInfo("Jan Beispiel", "10.03.2010", "0.1.0", LastChangeDesc:="")> _
<System.Serializable()> _
Public MustInherit Class QuavitoSvrLogBase

    Public MustOverride Property [Date]() As Date
    Public MustOverride Property ServerIP() As String
    Public MustOverride Property SvrPort() As Integer
    Public MustOverride Property SvrTypeName() As String
    Public MustOverride Property Duration() As Integer
End Class
End Namespace
