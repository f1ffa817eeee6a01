' Event data holding an object for a refresh and a parent answer value, both plain read-write
' properties; the object can also be passed to the constructor, and the parameterless constructor
' leaves it Nothing.
Namespace Interfaces
<TmxCodeInfo("Jan Beispiel", "2009-12-27", "0.1.0", LastChangeDesc:="")> _
<Serializable()> _
Public Class TmxUICtrlRefreshEventArgs
  Inherits EventArgs

  'Data as object
  Private _RefreshObject As Object
  Private _ParentUCAnswer As TmxUiCtrlParentAnswer

  Sub New()
    MyBase.New()
  End Sub

  Sub New(ByVal xRefreshObject As Object)
    MyBase.New()

    _RefreshObject = xRefreshObject
  End Sub

  Property RefreshObject() As Object
    Get
      Return _RefreshObject
    End Get
    Set(ByVal value As Object)
      _RefreshObject = value
    End Set
  End Property

  Property RarentUCAnswer() As TmxUiCtrlParentAnswer
    Get
      Return _ParentUCAnswer
    End Get
    Set(ByVal value As TmxUiCtrlParentAnswer)
      _ParentUCAnswer = value
    End Set
  End Property


End Class
End Namespace
