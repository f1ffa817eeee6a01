' Marker attribute for methods only; it holds no data, so only its presence matters.
Imports System.Xml.Serialization

Namespace TlvHandling

<AttributeUsage(AttributeTargets.Method)> _
<TmxCodeInfo("Hans Beispiel", "2009-12-22", "1.0.0")> _
Public Class TmxInternalToTlvAttribute
    Inherits Attribute

End Class
End Namespace
