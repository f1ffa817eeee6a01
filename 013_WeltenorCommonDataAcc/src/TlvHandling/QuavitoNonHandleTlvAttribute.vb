Namespace TlvHandling

    ''' <summary>
    ''' Ein Marker ohne Daten: das so gekennzeichnete Feld bzw. die Eigenschaft wird von TmxTlvHandler
    ''' nicht in die TLV-Struktur übernommen, auch wenn sie ein TmxHandleTlv-Attribut trägt.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property)> _
    Public Class QuavitoNonHandleTlvAttribute
        Inherits Attribute

    End Class
End Namespace
