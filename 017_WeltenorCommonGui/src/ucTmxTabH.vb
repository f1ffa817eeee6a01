''' <summary>
''' A single accordion tab: a UserControl holding the header control hdrTmx, whose Expanded state
''' sets the panel height. DrawNew sizes the panel to _ExpandHeight when the tab is expanded and to
''' the header height when it is collapsed, so the header height serves as the collapsed height.
''' Text, TabLevel, LabelWidth, Expanded and NoEventExpand pass straight through to the header. When
''' the header reports an expand-state change, the panel resizes first and then raises
''' TmxExpandedStateChanged, so the container restacks with the new heights.
''' </summary>
<System.ComponentModel.Designer(GetType(System.Windows.Forms.Design.ParentControlDesigner))> Public Class ucTmxTabH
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
            ' The assigned color is ignored and the window background color is kept.
            MyBase.BackColor = tmxGuiColors.CtrlWindowBackground
        End Set
    End Property
    Private Const cMINEXPANDHEIGHT As Integer = 50
    Private Const cMINCOLLAPSEDHEIGHT As Integer = 30
    ''' <summary>
    ''' Holds the last size set from outside, since Resize skips the sizes that DrawNew sets.
    ''' </summary>
    Private _ExpandSize As Size 'Used to save the expand size ht..
    Private _IsInternal As Boolean = False 'Just an avoidance of reentry in resize/layout code
    Public Property MyIndex() As Integer
        Get
            Return _myIndex
        End Get
        Set(ByVal value As Integer)
            _myIndex = value
        End Set
    End Property
    Private _ExpandHeight As Integer = cMINEXPANDHEIGHT
    Public Property ExpandHeight() As Integer
        Get
            Return _ExpandHeight
        End Get
        Set(ByVal value As Integer)
            ' Values under 50 are raised to 50; the container sets this to its leftover height.
            If value < cMINEXPANDHEIGHT Then
                _ExpandHeight = cMINEXPANDHEIGHT
            Else
                _ExpandHeight = value
            End If
        End Set
    End Property
    Private _CollapsedHeight As Integer = cMINCOLLAPSEDHEIGHT
    Public Property CollapsedHeight() As Integer
        Get
            ' The collapsed height is stored as the header's height, and a value under 30 is
            ' stored as 30.
            Return Me.hdrTmx.Height
        End Get
        Set(ByVal value As Integer)
            If value < cMINCOLLAPSEDHEIGHT Then
                Me.hdrTmx.Height = cMINCOLLAPSEDHEIGHT
            Else
                Me.hdrTmx.Height = value
            End If
        End Set
    End Property
    Public Property TabLevel() As Integer
        Get
            Return Me.hdrTmx.TabLevel
        End Get
        Set(ByVal value As Integer)
            Me.hdrTmx.TabLevel = value
        End Set
    End Property
    Public Property LabelWidth() As Integer
        Get
            Return Me.hdrTmx.LabelWidth
        End Get
        Set(ByVal value As Integer)
            Me.hdrTmx.LabelWidth = value
        End Set
    End Property
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return Me.hdrTmx.Text
        End Get
        Set(ByVal value As String)
            Me.hdrTmx.Text = value
        End Set
    End Property
    Public Property Expanded() As Boolean
        Get
            Return Me.hdrTmx.Expanded
        End Get
        Set(ByVal value As Boolean)
            Me.hdrTmx.Expanded = value
        End Set
    End Property
    Friend Property NoEventExpand() As Boolean
        Get
            Return Me.hdrTmx.NoEventExpand
        End Get
        Set(ByVal value As Boolean)
            Me.hdrTmx.NoEventExpand = value
            ' Setting this also redraws, so the panel height follows whatever state the header
            ' takes.
            Me.DrawNew()
        End Set
    End Property
    Private _myIndex As Integer = 0
    Private Sub ucTmxTabH_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
    End Sub
    Private Sub ucTmxTabH_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
    End Sub
    Public Event TmxExpandedStateChanged As QuavitoGuiBaseEventHandler
    Private Sub hdrTmx_TmxExpandedStateChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles hdrTmx.QuavitoExpandedStateChanged
        ' The panel resizes before the event is raised, so handlers see it at its new height.
        Me.DrawNew()
        RaiseEvent TmxExpandedStateChanged(Me, New System.EventArgs)
    End Sub
    Private Sub ucTmxTabH_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
    End Sub
    Private Sub ucTmxTabH_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Programmatic height changes set _IsInternal and are not recorded.
        If Not _IsInternal Then _ExpandSize = Me.Size
    End Sub
    ''' <summary>
    ''' Sets the height from the header state, for example an ExpandHeight of 210 when expanded or a
    ''' header height of 30 when collapsed, then repaints the header and the panel at once.
    ''' </summary>
    Public Sub DrawNew()
        'THIS IS AN AFTERMATH FROM THE ABBORTED TAB RESIZE PROGRAM- BUT MIGHT be perfectly OK here
        If Me.hdrTmx.Expanded Then
            Try
                _IsInternal = True
                'Changed as I suspect the old top set was to minimize a visual flb... (very old code)
                'since the container has changed the top-values for the tabs, but the very old anchoring... ?
                Me.Height = _ExpandHeight
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        Else
            Try
                _IsInternal = True
                Me.Height = Me.hdrTmx.Height
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        End If
        Me.hdrTmx.Invalidate()
        Me.Refresh()
    End Sub
End Class
