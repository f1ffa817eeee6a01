' A user control that keeps its background fixed to the shared window color and re-raises clicks
' on its OK button as its own event, with itself as sender.
Imports Weltenor.Common.Base
Imports Weltenor.Common.Gui
Public Class ucChldNwSetts
#Region "Ctrl Events"
    Public Event QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)
#End Region
#Region "Ctor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub
#End Region
#Region "Propertys"
    ''' <summary>
    ''' The setter discards every value, so the color assigned through MyBase in the constructor
    ''' stays in place.
    ''' </summary>
    Public Overrides Property BackColor As System.Drawing.Color
        Get
            Return MyBase.BackColor()
        End Get
        Set(ByVal value As System.Drawing.Color)

        End Set
    End Property
#End Region
#Region "Gui Action Elements"
    Private Sub quavitoBtnOK_QuavitoCtrlEvent(Sender As Object, e As QuavitoGuiCommonEventArgs) Handles quavitoBtnOK.QuavitoCtrlEvent
        ' The button's own event args are not passed on; listeners always get an on-click event of
        ' the older args type.
        RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.QuavitoEventOnClick))
    End Sub
#End Region

End Class
