Namespace General

  ''' <summary>
  ''' Attribut zum Kennzeichnen der Startmethode
  ''' </summary>
  <AttributeUsage(System.AttributeTargets.Class Or _
                  System.AttributeTargets.Method Or _
                  System.AttributeTargets.Property Or _
                  System.AttributeTargets.Field, _
                  AllowMultiple:=False, _
                  Inherited:=True)> _
<TmxCodeInfo("Max Beispiel", "2009-12-21", "1.0.0")> _
  Public Class TmxGenHashObjMainHandleAttribute
    Inherits Attribute


  End Class
End Namespace
