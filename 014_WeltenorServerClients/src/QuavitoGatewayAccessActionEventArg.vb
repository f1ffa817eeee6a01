''' <summary>
''' Carries the action text of a gateway access to the handlers of TmxGtwAccAction (the status
''' line shows Action). The Boolean form is sent when the access has ended: it clears the text.
''' </summary>
Public Class QuavitoGatewayAccessActionEventArg
    Inherits EventArgs

    Private _Action As String = String.Empty

    Public Sub New(ByVal Action As String)
        _Action = String.Empty & Action
    End Sub

    Public Sub New(ByVal Finished As Boolean)
        If Finished Then _Action = String.Empty
    End Sub

    Public ReadOnly Property Action() As String
        Get
            Return _Action
        End Get
    End Property
End Class
