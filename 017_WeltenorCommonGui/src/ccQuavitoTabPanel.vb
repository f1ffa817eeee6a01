Imports System.Windows.Forms.Design

''' <summary>
''' Our probably most important control. Any mis-design leads to unusable frames,
''' expand or collapse functionality....
''' </summary>
<System.ComponentModel.Designer(GetType(ParentControlDesigner))> _
Public Class ccQuavitoTabPanel
    Inherits Panel

#Region "Definitions, Variables and Events"

    ''' <summary>
    ''' These are the lower bounds for the settable heights. Smaller values are raised to them.
    ''' </summary>
    Private Const cMINEXPANDHEIGHT As Integer = 50
    Private Const cMINCOLLAPSEDHEIGHT As Integer = 30
    Private _TabLevel As Integer = 1
    Private _IsInternal As Boolean

    ''' <summary>
    ''' Those can be modified at runtime: they will be checked and accepted if within certain navigation frames.
    ''' if not accepted, the next valid value in order will be used.
    ''' </summary>
    Private _ExpandHeight As Integer = cMINEXPANDHEIGHT
    Private _CollapsedHeight As Integer = cMINCOLLAPSEDHEIGHT
#End Region

#Region "Events and Event Handlers"

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

    End Sub

#End Region

#Region "Public Properties and Functions"


    ''' <summary>
    ''' we need the expanded height for manipulating the children
    ''' </summary>
    Public Property ExpandHeight() As Integer
        Get
            Return _ExpandHeight
        End Get
        Set(ByVal value As Integer)
            If value < cMINEXPANDHEIGHT Then
                _ExpandHeight = cMINEXPANDHEIGHT
            Else : _ExpandHeight = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' And for the same reason the collapsed height
    ''' </summary>
    Public Property CollapsedHeight() As Integer
        Get
            Return _CollapsedHeight
        End Get
        Set(ByVal value As Integer)
            If value < cMINCOLLAPSEDHEIGHT Then
                _CollapsedHeight = cMINCOLLAPSEDHEIGHT
            Else : _CollapsedHeight = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This informs us about our own tab level and defines the children tab levels
    ''' The children are of a lower value so we have to have a top level one defined 
    ''' </summary>
    Friend Property TabLevel() As Integer
        Get
            Return _TabLevel
        End Get
        Set(ByVal value As Integer)
            _TabLevel = value
        End Set
    End Property


    Private Sub ccQuavitoTabPanel_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        'we check what the user added...
        If TypeOf e.Control Is ucQuavitoTabH = False Then

            ' Anything that is not a ucQuavitoTabH is taken out again at once. ControlRemoved
            ' then runs for it as well.
            Me.Controls.Remove(e.Control)
            Exit Sub
        End If

        'is a base control: we'll check for the frame settings
        'can handle size
        Dim iRest As Integer = Me.ClientSize.Height - (Me.Controls.Count * _CollapsedHeight)
        If iRest < _ExpandHeight Then
            'no room for a new tab: let us drop it
            Me.Controls.Remove(e.Control)
            Exit Sub
        End If

        'else : we can be added: set first all collapsed
        Try
            ' Every tab, the new one included, is collapsed. A failure on one control is ignored
            ' so the others still collapse.
            For Each ctrl As Control In Me.Controls
                Try
                    CType(ctrl, ucQuavitoTabH).Expanded = False
                Catch ex As Exception

                End Try
            Next ctrl
        Catch ex As Exception

        End Try

        'our control as such is excluded : does it fit ?

        Dim NewTab As ucQuavitoTabH = e.Control

        'apply the sizing proportions
        NewTab.ExpandHeight = _ExpandHeight
        NewTab.CollapsedHeight = _CollapsedHeight
        NewTab.Left = 0
        NewTab.Width = Me.ClientSize.Width
        NewTab.Expanded = False
        'do the remainig due to the size (should be done)
        If Me.Controls.Count > 1 Then
            ' The previous control is at Count - 2. The cast holds because non-tab controls never
            ' stay in the collection.
            NewTab.Top = CType(Me.Controls.Item(Me.Controls.Count - 2), ucQuavitoTabH).Bottom
        Else : NewTab.Top = 0
        End If
        NewTab.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ' Names follow the position, so the first tab is Tab0.
        NewTab.Name = "Tab" & Me.Controls.IndexOf(e.Control).ToString()

        ' This pairs with the RemoveHandler in ControlRemoved, so a removed tab no longer restacks
        ' this panel.
        AddHandler NewTab.TmxExpandedStateChanged, AddressOf Me.EventHandlerTabExpandChange

    End Sub

    ''' <summary>
    ''' Restacks all tabs from top to bottom after a tab was expanded or collapsed
    ''' </summary>
    Private Sub EventHandlerTabExpandChange(ByVal Sender As Object, ByVal E As EventArgs)
        'This one will be called when the user clicks on a childcontrol which modifies
        'the state of that control.....
        If _IsInternal = True Then Exit Sub

        'once we get in we don't come to an end....

        Dim iTop As Integer = 0

        Try
            ' While this flag is set, nested calls return at once, so moving tabs in the loop
            ' cannot start another pass.
            _IsInternal = True
            ' Tabs are stacked in collection order with 1 pixel gaps, e.g. heights 30 and 50 give
            ' tops 0 and 31.
            For Each ctrl As Control In Me.Controls
                ctrl.Top = iTop
                iTop = ctrl.Bottom + 1
            Next ctrl

        Catch ex As Exception
        Finally
            ' The flag is reset in Finally, so an exception in the loop cannot block all later
            ' restacking.
            _IsInternal = False
        End Try

    End Sub

    ''' <summary>
    ''' Remove the expanded collapsed handler
    ''' </summary>
    ''' <remarks>
    ''' Here we only need to cancel any handling i.e. remove any handler.
    ''' </remarks>
    Private Sub ccQuavitoTabPanel_ControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs) Handles Me.ControlRemoved
        'we have to remove the handler 
        Try
            ' Non-tab controls fail the cast. That exception is ignored.
            RemoveHandler CType(e.Control, ucQuavitoTabH).TmxExpandedStateChanged, AddressOf Me.EventHandlerTabExpandChange
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
