''' <summary>
''' Arranges ucTmxTabH children as a vertical accordion in which each tab sits directly below the
''' previous one, collapsed tabs take CollapsedHeight and an expanded tab takes the height left
''' over. Me_ControlAdded accepts only tabs that still leave at least ExpandHeight free, then gives
''' every tab that leftover height, collapses them all, and places, names and indexes the new tab
''' before subscribing to its expand event. EventHandlerTabExpandChange restacks the tabs and forces
''' the others closed when one changes state, and raises TabExpanded for an expand. Removal
''' reindexes and restacks, and Layout grows the container when it is too short. _IsInternal stops
''' these handlers from re-entering each other while they move and resize tabs.
''' </summary>
<System.ComponentModel.Designer(GetType(System.Windows.Forms.Design.ParentControlDesigner))> Public Class ucTmxTabContainer
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyBase.BackColor = tmxGuiColors.CtrlWindowBackground
    End Sub
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Any assigned color is ignored and the window background color is kept.
            MyBase.BackColor = tmxGuiColors.CtrlWindowBackground
        End Set
    End Property
    'Some Constants...
    Private Const cMINEXPANDHEIGHT As Integer = 50
    Private Const cMINCOLLAPSEDHEIGHT As Integer = 30
    'The sub-classed Property for the exp e and collapse height of the tabs
    Private _TabLevel As Integer = 1
    Private _IsInternal As Boolean 'Used to control internal layout events
    Private _CtrlInternal As Boolean 'Has to do with the control add method
    '''Public Properties...
    Private _ExpandHeight As Integer = cMINEXPANDHEIGHT
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ExpandHeight() As Integer
        Get
            Return _ExpandHeight
        End Get
        Set(ByVal value As Integer)
            ' Clamped to a floor, so 20 becomes 50; CollapsedHeight is clamped the same way to 30.
            If value < cMINEXPANDHEIGHT Then
                _ExpandHeight = cMINEXPANDHEIGHT
            Else
                _ExpandHeight = value
            End If
        End Set
    End Property
    Private _CollapsedHeight As Integer = cMINCOLLAPSEDHEIGHT
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property CollapsedHeight() As Integer
        Get
            Return _CollapsedHeight
        End Get
        Set(ByVal value As Integer)
            If value < cMINCOLLAPSEDHEIGHT Then
                _CollapsedHeight = cMINCOLLAPSEDHEIGHT
            Else
                _CollapsedHeight = value
            End If
        End Set
    End Property
    Private _LabelWidth As Integer = 150
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property LabelWidth() As Integer
        Get
            Return _LabelWidth
        End Get
        Set(ByVal value As Integer)
            _LabelWidth = value
        End Set
    End Property
    Public Function GetTab(ByVal Index As Integer) As ucTmxTabH
        Try
            ' Returns Nothing when Index is out of range or the child is not a tab, since both
            ' cases throw into the Catch.
            Return DirectCast(MyBase.Controls(Index), ucTmxTabH)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetSelectedTab() As ucTmxTabH
        Try
            ' Returns the first expanded tab in child order, or Nothing when none is expanded.
            GetSelectedTab = Nothing
            For Each TmpCtrl As Control In MyBase.Controls
                If DirectCast(TmpCtrl, ucTmxTabH).Expanded Then
                    Return DirectCast(TmpCtrl, ucTmxTabH)
                End If
            Next
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetSelectedTabIndex() As Integer
        Try
            ' -1 means no tab is expanded or a child could not be read as a tab.
            GetSelectedTabIndex = -1
            For Each TmpCtrl As Control In MyBase.Controls
                If DirectCast(TmpCtrl, ucTmxTabH).Expanded Then
                    Return MyBase.Controls.IndexOf(TmpCtrl)
                End If
            Next
        Catch ex As Exception
            Return -1
        End Try
    End Function
    Friend Property TabLevel() As Integer
        Get
            Return _TabLevel
        End Get
        Set(ByVal value As Integer)
            _TabLevel = value
        End Set
    End Property
    Private Sub Me_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        If Not _CtrlInternal Then
            If TypeOf e.Control Is ucTmxTabH Then
                ' Controls.Count already includes the new tab here. For example, a client height
                ' of 300 with three tabs of 30 leaves 300 - 90 = 210 for the expanded one, while
                ' 150 with four tabs leaves 30, which is below the minimum of 50, so the tab is
                ' removed.
                Dim TempHeight As Integer = Me.ClientSize.Height - (Me.Controls.Count * _CollapsedHeight)
                If TempHeight < _ExpandHeight Then
                    Me.Controls.Remove(e.Control) 'Outta-Here You device.....
                Else
                    'Adjust ALL EXISTING tabs to the new TOTAL height
                    Dim TmpTab As ucTmxTabH
                    Try
                        ' Every tab, including the new one, gets the new leftover height and is
                        ' collapsed, so no tab keeps an expand height from before the add.
                        For Each TmpCtrl As Control In Me.Controls
                            Try
                                TmpTab = DirectCast(TmpCtrl, ucTmxTabH)
                                'THERE IS AND ISSUE HERE WHERE THE EXPAND SECTION CAUSES A RESIZE
                                TmpTab.ExpandHeight = TempHeight
                                TmpTab.CollapsedHeight = _CollapsedHeight
                                TmpTab.Expanded = False
                                TmpTab = Nothing
                            Catch ex As Exception
                            End Try

                        Next
                    Catch ex As Exception
                    End Try
                    'And Adjust the newly added tab(s)...
                    ''AND HERE  WAS THE OTHER FLB... THE .... Y COOR WAS NOT CORRECTLY DONE
                    Dim TheTab As ucTmxTabH = DirectCast(e.Control, ucTmxTabH)
                    TheTab.ExpandHeight = TempHeight
                    TheTab.CollapsedHeight = _CollapsedHeight
                    TheTab.Left = 0
                    TheTab.Width = Me.ClientSize.Width
                    TheTab.Expanded = False
                    If Me.Controls.Count > 1 Then
                        ' The second-to-last child is the tab added before this one, so the new
                        ' tab starts at its bottom edge.
                        Dim TmpAnchorTab As Control = Me.Controls(Me.Controls.Count - 2)
                        TheTab.Location = New Point(0, TmpAnchorTab.Top + TmpAnchorTab.Height)
                    Else
                        TheTab.Location = New Point(0, 0)
                    End If
                    TheTab.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
                    TheTab.Name = "Tab" & MyBase.Controls.IndexOf(e.Control).ToString
                    ' Name and MyIndex both follow the position in Controls, which is also the
                    ' stacking order.
                    TheTab.MyIndex = MyBase.Controls.IndexOf(e.Control)
                    AddHandler TheTab.TmxExpandedStateChanged, AddressOf EventHandlerTabExpandChange
                    TheTab = Nothing
                    Try
                        ' The guard stops the expand handler and Layout from restacking while this
                        ' loop sets Top and Expanded.
                        _IsInternal = True
                        Dim TmpYCoor As Integer = 0
                        For Each TmpCtrl As Control In Me.Controls
                            ' Each Top is the running sum of the heights above it; heights of 30,
                            ' 30 and 30 give tops of 0, 30 and 60.
                            TmpCtrl.Top = TmpYCoor
                            TmpYCoor = TmpCtrl.Top + TmpCtrl.Height
                            DirectCast(TmpCtrl, ucTmxTabH).Expanded = False
                        Next
                    Catch ex As Exception
                    Finally
                        _IsInternal = False
                    End Try

                End If
            Else
                Me.Controls.Remove(e.Control) 'Remove it....
            End If
        End If
    End Sub
    Private Sub EventHandlerTabExpandChange(ByVal Sender As Object, ByVal E As System.EventArgs)
        If Not _IsInternal Then
            Try
                'This event is fired when an existing tab collapse/expand event is raised
                Dim TmpTab As ucTmxTabH = Nothing
                ' The sender is captured before the loop, so TabExpanded is raised only when the
                ' sender ends up expanded and not on a collapse.
                If DirectCast(Sender, ucTmxTabH).Expanded Then
                    TmpTab = DirectCast(Sender, ucTmxTabH)
                End If
                _IsInternal = True
                Dim TmpYCoor As Integer = 0
                For Each TmpCtrl As Control In Me.Controls
                    TmpCtrl.Top = TmpYCoor
                    TmpYCoor = TmpCtrl.Top + TmpCtrl.Height
                    ' Every tab except the sender goes through NoEventExpand, whose setter also
                    ' redraws that tab at its new height.
                    If Not TmpCtrl.Equals(Sender) Then
                        DirectCast(TmpCtrl, ucTmxTabH).NoEventExpand = False 'Force others closed
                    End If
                Next
                If TmpTab IsNot Nothing Then
                    'RaiseEvent-Forget... May be usefull later...
                    RaiseEvent TabExpanded(Me, New TmxCcTabEventArgs(TmpTab, True))
                End If
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub
    Public Event TabExpanded As QuavitoCcTabEventHandler 'Used for single detailed event handling.
    Private Sub ucTmxTabContainer_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        Try
            ' Detaches the handler added on insert so a removed tab no longer drives this
            ' container.
            RemoveHandler DirectCast(e.Control, ucTmxTabH).TmxExpandedStateChanged, AddressOf EventHandlerTabExpandChange
            'Reset the tab index
            For Each TmpCtrl As Control In Me.Controls
                ' Indexes are renumbered so that MyIndex again matches the order left after the
                ' removal.
                DirectCast(TmpCtrl, ucTmxTabH).MyIndex = MyBase.Controls.IndexOf(TmpCtrl)
            Next
            'ReCalc the ypos...
            Try
                _IsInternal = True
                Dim TmpYCoor As Integer = 0
                For Each TmpCtrl As Control In Me.Controls
                    TmpCtrl.Top = TmpYCoor
                    TmpYCoor = TmpCtrl.Top + TmpCtrl.Height
                Next
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ucTmxTabContainer_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Layout can be raised while another handler holds the guard, so the flag is cleared at
        ' the end only if this call set it, and the outer handler keeps its protection.
        Dim WasInternal As Boolean = _IsInternal
        Try
            If Not _IsInternal Then 'We are called from an internal state adjust - no further effort needed here
                _IsInternal = True 'Set to avoid jerky flb when changing the form size... (controls expanding to show their e extents)
                Dim TempHeight As Integer = Me.ClientSize.Height - (Me.Controls.Count * _CollapsedHeight)
                If TempHeight < _ExpandHeight Then
                    ' Grows the control to fit all collapsed headers plus one expanded tab, for
                    ' example 3 × 30 + 50 = 140.
                    Me.Height = (Me.Controls.Count * _CollapsedHeight) + _ExpandHeight
                End If
                Dim TmpYCoor As Integer = 0
                For Each CtrlTab As Control In Me.Controls
                    CtrlTab.Top = TmpYCoor
                    TmpYCoor = CtrlTab.Top + CtrlTab.Height
                    ' Each tab recomputes its height from its own Expanded state as it is placed.
                    DirectCast(CtrlTab, ucTmxTabH).DrawNew()
                Next
                ' A second pass redraws every tab again after all tops are set.
                For Each TabCtrl As Control In Me.Controls
                    DirectCast(TabCtrl, ucTmxTabH).DrawNew()
                Next
                'Not Needed?!? Must be terminated due to the EndInit AutoScaleContainer flb...
                Me.Invalidate()
            End If
        Catch ex As Exception
        Finally
            If Not WasInternal Then _IsInternal = False
        End Try
    End Sub
End Class
