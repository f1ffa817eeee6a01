''' <summary>
''' Kennzeichnung für reservierte Daten.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter), QuavitoCodeInfoAttribute("Jan Beispiel", "05.01.2010", "1.0.0", LastChangeDesc:="")> _
Public Class QuavitoTfmIsFunctionDataAttribute
    Inherits Attribute
End Class

''' <summary>
''' Kennzeichnung für reservierte Daten-Darstellung.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter), QuavitoCodeInfoAttribute("Jan Beispiel", "05.01.2010", "1.0.0", LastChangeDesc:="")> _
Public Class QuavitoTfmIsFunctionDataTypeAttribute
    Inherits Attribute
End Class
