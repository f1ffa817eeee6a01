' Defines an attribute holding one integer given at construction, allowed once per class, method,
' property or field, inherited by subclasses, and read back through lfdNr.
Namespace General

  ''' <summary>
  ''' Attribut zum Sortieren von Methoden und Eigenschaften
  ''' </summary>
  <AttributeUsage(System.AttributeTargets.Class Or _
                  System.AttributeTargets.Method Or _
                  System.AttributeTargets.Property Or _
                  System.AttributeTargets.Field, _
                  AllowMultiple:=False, _
                  Inherited:=True)> _
<TmxCodeInfo("Max Beispiel", "2009-12-21", "1.0.0")> _
  Public Class TmxGenHashHandleAttribute
    Inherits Attribute

    Private _lfdNr As Int32

    ''' <summary>
    ''' The number can only be set here; lfdNr has no setter, so it always returns the constructor's
    ''' value.
    ''' </summary>
    Sub New(ByVal Nr As Integer)
      _lfdNr = Nr
    End Sub

    ''' <summary>Laufende Nummer</summary>
    Public ReadOnly Property lfdNr() As Integer
      Get
        Return _lfdNr
      End Get
    End Property

  End Class
End Namespace
