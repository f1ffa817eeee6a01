''' <summary>
''' Base level header class of a tab panel. Everything is supplied with reasonable values. This class
''' is only used in the construct of a Expanding/Collapsing tabpanel
''' </summary>
Public Class ccQuavitoTabHeader
    Inherits Control

#Region "Private Definitions and Variables"

    ''' <summary>
    ''' vars and constraints
    ''' </summary>
    Private Const cLABELMINWIDTH As Integer = 50
    Private Const cITEMMINHEIGHT As Integer = 10
    Private _RectTxt As Rectangle
    Private _RectArr As Rectangle
    Private _OldHeight As Integer = 0
    Private _drwHlp As New quavitoCciItemDraw
    Private _drwRct As New ccQuavitoDrawRndRect
    Private _CtrlState As QuavitoCcControlStates = QuavitoCcControlStates.Normal
    Private _ColumnSpace As Integer = 15
    Private _TabLevel As Integer = 1
    Private _LabelWidth As Integer = 120
    Private _IsExpanded As Boolean = True

#End Region

#Region "Private Events and Handlers (NO external events should be connected to them !!!)"

    ''' <summary>
    ''' The user requested the header to be expanded/collapsed
    ''' </summary>
    Private Sub Internal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        ' The click flips the field directly instead of going through Expanded, so the state
        ' always toggles and this handler raises the event itself.
        _IsExpanded = Not _IsExpanded
        Dim grf As Graphics = Nothing
        Try
            grf = CreateGraphics()
            Call RecalcSizes()
            Call DrawItem(grf)
        Catch ex As Exception
        Finally
            Try
                If grf Is Nothing = False Then grf.Dispose()
            Catch ex As Exception
            End Try
        End Try
        ' This is raised outside the try, so listeners learn the new state even when the immediate
        ' repaint failed.
        RaiseEvent QuavitoExpandedStateChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' We have visually to change !
    ''' </summary>
    Private Sub Internal_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Passing Nothing makes DrawItem create and release its own graphics, since mouse handlers
        ' have none.
        _CtrlState = QuavitoCcControlStates.Active
        Call DrawItem(Nothing)
    End Sub

    ''' <summary>
    ''' Mouse has left our client area. we harmonize that in normal status
    ''' </summary>
    Private Sub Internal_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        _CtrlState = QuavitoCcControlStates.Normal
        Call DrawItem(Nothing)
    End Sub

    ''' <summary>
    ''' We want a hoovered state...
    ''' </summary>
    Private Sub Internal_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Hover is only taken while no button is held, so the pressed look from MouseDown stays
        ' during a drag. The state check below avoids a repaint on every mouse move.
        If e.Button = Windows.Forms.MouseButtons.None Then
            If _CtrlState <> QuavitoCcControlStates.Hoverd Then
                _CtrlState = QuavitoCcControlStates.Hoverd
                Call DrawItem(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' We are not active anymore...
    ''' </summary>
    Private Sub Internal_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Releasing inside the control returns to hover. Releasing outside it, after the mouse
        ' left while pressed, returns to normal.
        If Me.ClientRectangle.Contains(e.Location) Then
            _CtrlState = QuavitoCcControlStates.Hoverd
        Else
            _CtrlState = QuavitoCcControlStates.Normal
        End If
        Call DrawItem(Nothing)
    End Sub

    ''' <summary>
    ''' Notify parent that we have a height change (will only happen if our frame adjusts us or the average height
    ''' recalc is called
    ''' </summary>
    Private Sub ccQuavitoTabHeader_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Only a real height change is reported. Width changes from the parent stretching the
        ' header raise nothing.
        If _OldHeight <> Me.Height Then
            _OldHeight = Me.Height
            RaiseEvent QuavitoHeaderHeightChanged(Me, New EventArgs)
        End If
    End Sub

#End Region

#Region "Internal Properties and Methods"

    Public Event QuavitoExpandedStateChanged As QuavitoGuiBaseEventHandler
    Public Event QuavitoHeaderHeightChanged As QuavitoGuiBaseEventHandler

    ''' <summary>
    ''' Need controlling of background color for custom theming....
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            ' The assigned value is discarded. The header always shows the theme window
            ' background, so colours set by the designer or a caller have no effect.
            MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
        End Set
    End Property

    ''' <summary>
    ''' Obey our tab level: used for arithmetic calcs concerning column space
    ''' </summary>
    Friend Property TabLevel() As Integer
        Get
            Return _TabLevel
        End Get
        Set(ByVal value As Integer)
            ' There is no range check. The value multiplies ColumnSpace to give the indent in
            ' RecalcSizes, e.g. level 2 with ColumnSpace 15 indents the text by 30 pixels.
            _TabLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Amount of column space we spend for our arrow
    ''' </summary>
    Public Property ColumnSpace() As Integer
        Get
            Return _ColumnSpace
        End Get
        Set(ByVal value As Integer)
            _ColumnSpace = (value)
            ' Negative values are clamped to 0, which puts the text at the left edge.
            If _ColumnSpace < 0 Then _ColumnSpace = 0
        End Set
    End Property

    ''' <summary>
    ''' Is our header in expanded state ? Default yes
    ''' </summary>
    Public Property Expanded() As Boolean
        Get
            Return _IsExpanded
        End Get
        Set(ByVal value As Boolean)
            ' Setting the current value does nothing: no recalculation, no repaint and no event.
            If value = _IsExpanded Then Exit Property
            _IsExpanded = value
            Call RecalcSizes()
            'recalculate rects
            Call DrawItem(Nothing)
            'do repaint
            RaiseEvent QuavitoExpandedStateChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Need a quite way  of expanding /collapsing as the parent control
    ''' is expanded by the parent panel
    ''' </summary>
    Friend Property NoEventExpand() As Boolean
        Get
            Return _IsExpanded
        End Get
        Set(ByVal value As Boolean)
            ' This works like Expanded but raises no QuavitoExpandedStateChanged, for changes
            ' made by the parent that must not be reported back to it.
            If value = _IsExpanded Then Exit Property
            _IsExpanded = value
            Call RecalcSizes()
            'recalculate rects
            Call DrawItem(Nothing)
            'do repaint
        End Set
    End Property

    ''' <summary>
    ''' This is for later skinning: Width of text label used in some themes
    ''' We define a minimum width of our label to be able to fulfill our 
    ''' call center companies looking. A too short label is no good looking control
    ''' </summary>
    Public Property LabelWidth() As Integer
        Get
            Return _LabelWidth
        End Get
        Set(ByVal value As Integer)
            ' Widths under 50 are raised to 50. The arrow position follows this width.
            If value < cLABELMINWIDTH Then
                _LabelWidth = cLABELMINWIDTH
            Else : _LabelWidth = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Caption of the header: visible in the designer and repainted on change
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
      <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' Refresh repaints at once, so the new caption shows without waiting for the next
            ' paint cycle.
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' We always want to auto repaint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Rects are rebuilt on every paint because they depend on the client height, which the
        ' parent can change at any time.
        Call RecalcSizes()
        Call DrawItem(e.Graphics)
    End Sub

#End Region

    ''' <summary>
    ''' Standard constructor. We inherit from control for the fact that the child panel determines our exact width
    ''' We only can determine our height in order to keep up a constant item height
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.Font = New Font("Arial", 10, FontStyle.Bold)
        ' The default height is 20. _OldHeight is set afterwards, so later resizes are compared
        ' against it.
        Me.Size = New Size(150, 20)
        _OldHeight = Me.Height
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground

    End Sub

#Region " Private Methods, Functions and Properties"

    ''' <summary>
    ''' Recalculates all rects, so that they follow the actual rect parameters
    ''' as selected by the user or by pre-set properties
    ''' </summary>
    Private Sub RecalcSizes()
        Try

            Try

                'arrow needs to be enclosed in 1/3 in both directions of area
                _RectArr.X = _ColumnSpace * _TabLevel + _LabelWidth + 5 'arr justified after label, 5 gap
                ' Example: a client height of 20 gives Y 5 and a 10 by 10 arrow square, centred
                ' vertically. With ColumnSpace 15, TabLevel 1 and LabelWidth 120, the arrow starts
                ' at x 140.
                _RectArr.Y = Me.ClientSize.Height * 0.25
                _RectArr.Height = Me.ClientSize.Height * 0.5
                _RectArr.Width = Me.ClientSize.Height * 0.5

                'left margin 10 pxels
                _RectTxt.X = _ColumnSpace * _TabLevel
                ' The text rect covers the same middle half of the height, running from the indent
                ' across LabelWidth.
                _RectTxt.Y = Me.ClientSize.Height * 0.25
                _RectTxt.Height = Me.ClientSize.Height * 0.5
                _RectTxt.Width = _LabelWidth
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The element is completely repainted on any visual change, focus change. Take
    ''' the most from the render method :)
    ''' </summary>
    ''' <param name="grf">graphics to paint on; created and released here if not given</param>
    Private Sub DrawItem(ByVal grf As Graphics)
        ' Only a graphics created here is disposed. The one passed from OnPaint belongs to the
        ' caller.
        Dim bKllGraph As Boolean = False 'used for killing if not given
        Dim brshHighlight As Brush = Nothing

        'Solid brush
        Dim brshCaption As Brush = Nothing
        Dim clrHighLight As Color, clrNormal As Color
        Dim clrCaption As Color

        Try


            'uses 1 + 3 as top and bottom li
            If grf Is Nothing Then
                grf = Me.CreateGraphics()
                bKllGraph = True
            End If
            Dim pnePrnt As New Pen(quavitoGuiColors.CtrlItemListSepLine, 2)


            With Me.ClientRectangle()
                ' The 2 pixel separator lines sit at the top and bottom edges. The fill rect below
                ' is inset by 2 at each end so it stays between them, e.g. height 20 gives a fill
                ' 16 high starting at y 2.
                grf.DrawLine(pnePrnt, .X, .Y + 1, .Right, .Y + 1)
                grf.DrawLine(pnePrnt, .X, .Bottom - 1, .Right, .Bottom - 1)
            End With

            Dim Rect As New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y + 2, Me.ClientRectangle.Width, Me.ClientRectangle.Height - 4)
            pnePrnt.Dispose()
            clrCaption = quavitoGuiColors.CtrlItemListFontHeader

            Select Case _CtrlState
                Case QuavitoCcControlStates.Active
                    clrHighLight = quavitoGuiColors.GetButtonColors(QuavitoCciButtonTypes.Normal).ButtonActvEnd
                    clrNormal = quavitoGuiColors.GetButtonColors(QuavitoCciButtonTypes.Normal).ButtonActvStart
                Case QuavitoCcControlStates.Focused
                    clrHighLight = quavitoGuiColors.GetButtonColors(QuavitoCciButtonTypes.Moving).ButtonNormEnd
                    clrNormal = quavitoGuiColors.GetButtonColors(QuavitoCciButtonTypes.Moving).ButtonNormStart
                Case QuavitoCcControlStates.Hoverd
                    clrHighLight = quavitoGuiColors.CtrlItemListLineSelected
                    clrNormal = quavitoGuiColors.CtrlItemListLineSelected
                Case QuavitoCcControlStates.Normal
                    clrHighLight = quavitoGuiColors.CtrlItemListHeaderEnd
                    clrNormal = quavitoGuiColors.CtrlItemListHeaderStart
            End Select
            'Draw our vertical gradient
            brshHighlight = New Drawing2D.LinearGradientBrush(Rect, clrNormal, clrHighLight, Drawing2D.LinearGradientMode.Vertical)

            _drwRct.RctAngl = Rect
            _drwRct.FillRect(grf, brshHighlight)
            brshHighlight.Dispose()

            'and paint the content
            'Text and text color

            Dim frmt As StringFormat = _drwHlp.GetFormatClass(ContentAlignment.MiddleLeft)
            ' NoWrap keeps the caption on one line. Text wider than the label rect is clipped to
            ' it.
            frmt.FormatFlags = frmt.FormatFlags Or Drawing.StringFormatFlags.NoWrap
            brshCaption = New SolidBrush(clrCaption)
            grf.DrawString(Me.Text, Me.Font, brshCaption, _RectTxt, frmt)
            brshCaption.Dispose()

            'and draw our arrow
            If _IsExpanded = True Then
                _drwHlp.tmxDrawArrow(grf, _RectArr, quavitoCciDirection.Up, clrCaption, Nothing, Nothing)
            Else
                _drwHlp.tmxDrawArrow(grf, _RectArr, quavitoCciDirection.Down, clrCaption, Nothing, Nothing)
            End If

        Catch ex As Exception
        Finally
            'we release our resources
            Try
                ' Each release sits in its own nested Finally, so a failing dispose still lets the
                ' others run.
                If bKllGraph Then
                    If grf Is Nothing = False Then grf.Dispose()
                End If
            Finally
                Try
                    If brshCaption Is Nothing = False Then brshCaption.Dispose()
                Finally
                    If brshHighlight Is Nothing = False Then brshHighlight.Dispose()
                End Try
            End Try
        End Try

    End Sub

#End Region

End Class
