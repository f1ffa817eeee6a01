' Event data that a UI control sends to its parent: an object to work on, the action it asks for,
' an optional message-box title, text and style, and slots for a result, a parent answer,
' requested data and a default action string. DataToHandle and ActionReqToParent are read-only and
' fixed by the constructor. The other members are writable, so the handler can fill them in and
' the raiser can read them back from the same object after the event returns.
Namespace Interfaces
<TmxCodeInfo("Jan Beispiel", "2010-02-04", "0.1.2", LastChangeDesc:="CtrlDefAction hinzugefügt")> _
<Serializable()> _
Public Class TmxUICtrlMainEventArgs
  Inherits EventArgs

  Private _DataToHandle As Object
  ''' <summary>
  ''' Stays NoAction when the parameterless constructor is used, since only the two- and
  ''' five-argument constructors set it.
  ''' </summary>
  Private _ActionReqToParent As TmxUiCtrlActions = TmxUiCtrlActions.NoAction
  Private _MsgBoxTitle As String = ""
  Private _MsgBoxText As String = ""
  Private _MsgBoxStyle As MsgBoxStyle
  Private _MsgBoxRes As MsgBoxResult
  Private _ParentUCAnswer As TmxUiCtrlParentAnswer
  Private _CtrlDefAction As String = ""
  Private _RequestedData As Object = Nothing

  Sub New()
  End Sub

  Sub New(ByVal xDataToHandle As Object, ByVal xReqAction As TmxUiCtrlActions)
    _DataToHandle = xDataToHandle
    _ActionReqToParent = xReqAction
  End Sub

  Sub New(ByVal xDataToHandle As Object, _
          ByVal xReqAction As TmxUiCtrlActions, _
          ByVal xMsgBoxStyle As Microsoft.VisualBasic.MsgBoxStyle, _
          ByVal xMsgBoxTitle As String, _
          ByVal xMsgBoxText As String)
    _DataToHandle = xDataToHandle
    _ActionReqToParent = xReqAction

    ' Goes through the properties rather than the fields, so the title and text are trimmed and
    ' Nothing becomes an empty string.
    Me.MsgBoxStyle = xMsgBoxStyle
    Me.MsgBoxTitle = xMsgBoxTitle
    Me.MsgBoxText = xMsgBoxText
  End Sub

  ReadOnly Property DataToHandle() As Object
    Get
      Return _DataToHandle
    End Get
  End Property

  'Option 2 bei Project kommunik. werden Objekte als DataToHandle erwartet
  'GetData erwartet bei Value Txt
  ReadOnly Property ActionReqToParent() As TmxUiCtrlActions
    Get
      Return _ActionReqToParent
    End Get
  End Property

  Property MsgBoxTitle() As String
    Get
      ' Concatenating with an empty string turns Nothing into "" before Trim; for example "  Save?
      ' " is stored and returned as "Save?".
      Return (String.Empty & _MsgBoxTitle).Trim
    End Get
    Set(ByVal value As String)
      _MsgBoxTitle = (String.Empty & value).Trim
    End Set
  End Property


  Property MsgBoxStyle() As MsgBoxStyle
    Get
      Return _MsgBoxStyle
    End Get
    Set(ByVal value As MsgBoxStyle)
      _MsgBoxStyle = value
    End Set
  End Property

  Property MsgBoxResult() As MsgBoxResult
    Get
      Return _MsgBoxRes
    End Get
    Set(ByVal value As MsgBoxResult)
      _MsgBoxRes = value
    End Set
  End Property


  Property MsgBoxText() As String
    Get
      Return (String.Empty & _MsgBoxText).Trim
    End Get
    Set(ByVal value As String)
      _MsgBoxText = (String.Empty & value).Trim
    End Set
  End Property

  Property ParentUCAnswer() As TmxUiCtrlParentAnswer
    Get
      Return _ParentUCAnswer
    End Get
    Set(ByVal value As TmxUiCtrlParentAnswer)
      _ParentUCAnswer = value
    End Set
  End Property

  ''' <summary>
  ''' Fehlerverhalten bei Exception, Default Abbruch
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Property CtrlDefAction() As String
    Get
      Return _CtrlDefAction
    End Get
    Set(ByVal value As String)
      ' Only turns Nothing into an empty string; unlike the message-box strings, the value is not
      ' trimmed.
      _CtrlDefAction = "" & value
    End Set
  End Property

  Property RequestedData() As Object
    Get
      Return _RequestedData
    End Get
    Set(ByVal value As Object)
      _RequestedData = value
    End Set
  End Property

End Class
End Namespace
