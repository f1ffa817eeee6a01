' Declares what a tab-navigable control exposes so a shared handler can route focus: forward and
' backward keys, its position in the tab order and an ID. It raises NextControl and accepts
' forwarded keys through ProcessNextKey.
Imports System.Windows.Forms
Imports System.ComponentModel

Public Interface IKsControlHandler

    Event NextControl As NextControlEventHander

    <Category("OBLEZA")> _
    <Description("Legt die Tasten fest, mit denen zum nächsten Steuerelement gesprungen werden soll.")> _
    Property NextControlKeys As Keys()

    <Category("OBLEZA")> _
    <Description("Legt die Tasten fest, mit denen zum vorherigen Steuerelement gesprungen werden soll.")> _
    Property PrevControlKeys As Keys()

    <Category("OBLEZA")> _
    <Description("Legt fest, ob das Steuerelement in der Tabreihenfolge das Erste oder Letzte ist bzw. in der Mitte steht")> _
    Property ControlTabState As KsCtrlTabStates

    <Category("OBLEZA")> _
    <Description("Identifizierungskey für das Steuerelement für spätere dynamische Anwendungen")> _
    Property ControlID As String

    ''' <summary>
    ''' NextControlState calls this on a parent control when a child at the edge of a container
    ''' passes the key upward.
    ''' </summary>
    Sub ProcessNextKey(e As NextControlEventArgs)

End Interface
