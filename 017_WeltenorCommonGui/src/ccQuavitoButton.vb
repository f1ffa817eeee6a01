' Draws a rounded, gradient-filled push button with an optional drop shadow, an optional direction
' arrow and a dotted focus rectangle, and reports clicks, double clicks and Enter through
' QuavitoCtrlEvent. CalcSizes turns the client size, shadow size, arrow mode and font height into
' four layout rectangles, and it must run before DrawItem, which only reads them. Mouse handlers
' move _myState between Normal, Hoverd and Active and call DrawItem(Nothing) to repaint at once
' through CreateGraphics, while OnPaint passes in the paint Graphics. The colour set in _BtnColor
' comes from the button type, and DrawItem picks from it by state.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D

Public Class ccQuavitoButton
    Inherits System.Windows.Forms.Control


#Region "Declarations"

    ''' <summary>
    ''' These are instance fields, not constants. The shadow size feeds _ItemShaddowsize, and the
    ''' radius sets the text inset, the arrow inset and the corner rounding, so with 8 the text box
    ''' starts 8 pixels in from each side.
    ''' </summary>
    Dim cITEM_SHADDOWSIZE As Integer = 4              'Default Shaddow Size
    Dim cITEM_RADIUS As Integer = 8                   'Default Border Radius

    'Property Variables
    Dim _ButtonMode As QuavitoCciButtonTypes = QuavitoCciButtonTypes.Normal
    Dim _WithShaddow As Boolean = True
    Dim _EventOnClick As QuavitoGuiCommonEventTypes = QuavitoGuiCommonEventTypes.Normal
    Dim _IsMover As Boolean
    ''' <summary>
    ''' Every alias in QuavitoCciMoveArrow carries one of the five base values, so CalcSizes and the
    ''' arrow drawing only ever see None, Up, Down, Right or Left.
    ''' </summary>
    Dim _ArrMode As QuavitoCciMoveArrow = QuavitoCciMoveArrow.None
    Dim _FireEnterEvent As Boolean = False

    ''' <summary>
    ''' Either cITEM_SHADDOWSIZE or 0, set by QuavitoWithShaddow. CalcSizes reads this value, not
    ''' the flag.
    ''' </summary>
    Dim _ItemShaddowsize As Integer = cITEM_SHADDOWSIZE     'Put into Property if needed

    'Global Variables
    Dim _BtnColor As QuavitoCcButtonColors = quavitoGuiColors.GetButtonColors(QuavitoCciButtonTypes.Normal)
    ''' <summary>
    ''' Layout rectangles in client coordinates, filled by CalcSizes and read by DrawItem; _RectShdw
    ''' is the button rectangle shifted right and down by the shadow size.
    ''' </summary>
    Dim _RectBtn As New Rectangle
    Dim _RectShdw As New Rectangle
    Dim _RectTxt As New Rectangle
    Dim _RectArr As New Rectangle

    ''' <summary>
    ''' MouseDown sets Active, MouseMove with no button held sets Hoverd, MouseLeave sets Normal,
    ''' and MouseUp picks Hoverd or Normal by pointer position; DrawItem maps the state to colours
    ''' but ignores it while the control is disabled.
    ''' </summary>
    Dim _myState As QuavitoCcControlStates = QuavitoCcControlStates.Normal
    Dim _TextAlign As System.Drawing.ContentAlignment = ContentAlignment.MiddleCenter
    Dim _drwHlp As New quavitoCciItemDraw
    ''' <summary>
    ''' One rounded-rectangle drawer serves both the shadow and the button, so DrawItem must assign
    ''' RctAngl before each FillRect call.
    ''' </summary>
    Dim _drwRct As New ccQuavitoDrawRndRect

    Dim _DrawFocusRect As Boolean = True

#End Region

    'Eventdeclarations
    Public Event QuavitoCtrlEvent As QuavitoGuiCommonEventHandler
    Public Event QuavitoEnterPressed As QuavitoCcCtrlKeyEventHandler
    'Arrowmodes

    'Constructor
    Sub New()
        Me.InitializeComponent()

        With Me
            .MinimumSize = New Size(24, 24)

            .Height = 32
            .Width = 150

            .BackColor = System.Drawing.SystemColors.Control
            .Font = New Drawing.Font("Arial", 12, FontStyle.Regular)

        End With

        ' Runs after the size is set so the rectangles match the 150 by 32 default; setting Height
        ' and Width already raises Resize, but before a handle exists that handler only
        ' recalculates.
        CalcSizes()

    End Sub

#Region "Properties"
    Public Property FireEnterEvent() As Boolean
        Get
            Return _FireEnterEvent
        End Get
        Set(ByVal Value As Boolean)
            _FireEnterEvent = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            ' Refresh repaints synchronously, so the new caption shows before the setter returns.
            Refresh()
        End Set
    End Property

    Public Property QuavitoButtonType() As QuavitoCciButtonTypes
        Get
            Return _ButtonMode
        End Get
        Set(ByVal Value As QuavitoCciButtonTypes)
            ' Assigning the current type returns early, so the colour set is not reloaded.
            If Value = _ButtonMode Then Exit Property

            _ButtonMode = Value
            _BtnColor = quavitoGuiColors.GetButtonColors(_ButtonMode)
            ' The shadow gradient starts from the current background colour, so the shadow fades
            ' in from the surface behind it; OnPaint later copies the parent's BackColor, but this
            ' start colour is only taken again when the type changes.
            _BtnColor.ButtonShadowStart = Me.BackColor
            Me.Invalidate()
        End Set

    End Property

    Public Property QuavitoEventOnClick() As QuavitoGuiCommonEventTypes
        Get
            Return _EventOnClick
        End Get
        Set(ByVal Value As QuavitoGuiCommonEventTypes)
            _EventOnClick = Value
        End Set
    End Property

    Public Property QuavitoIsMover() As Boolean
        Get
            Return _IsMover
        End Get
        Set(ByVal Value As Boolean)
            _IsMover = Value
        End Set
    End Property

    Public Property QuavitoWithShaddow() As Boolean
        Get
            Return _WithShaddow
        End Get
        Set(ByVal Value As Boolean)
            ' The size is set before the change test, so assigning the current value still brings
            ' _ItemShaddowsize in line with the flag; only a real change recalculates the layout
            ' and repaints.
            If Value Then
                _ItemShaddowsize = cITEM_SHADDOWSIZE
            Else
                _ItemShaddowsize = 0
            End If
            If Not Value = _WithShaddow Then
                _WithShaddow = Value
                ' With the shadow off, _RectBtn grows to the full client size, because CalcSizes
                ' subtracts _ItemShaddowsize, which is now 0.
                CalcSizes()
                Me.Invalidate()
            End If
        End Set

    End Property
    'Determinates if and with size a mover arrow will be displayed 
    Public Enum QuavitoCciMoveArrow
        None
        Up
        Down
        Right
        Left
        ' The other names the screens give the arrow modes.
        NoArrow = None
        Non = None
        None_ = None
        Auto = None
        ArrowNone = None
        MoveNone = None
        MoveNothing = None
        MoveArrowNone = None
        Mover_off = None
        CciMove_None = None
        QuavitoCciNONE = None
        QuavitoCciNoMove = None
        QuavitoCci_arrowNone = None
        quavitoArrowNone = None
        cciNoArrow = None
        cmaWithoutArrow = None
        ctmxcmaNone = None
        cMoveNone = None
        mvNon = None
        amvNone = None
        tmaNone = None
        toNone = None
        uamtNoArrow = None
        VUp = Up
        amvUp = Up
        VDown = Down
        amvDown = Down
        ArrowRight = Right
        RightArrow = Right
        ArrowLeft = Left
        LeftArrow = Left
    End Enum

    Public Property QuavitoArrowMode() As QuavitoCciMoveArrow
        Get
            Return _ArrMode
        End Get
        Set(ByVal Value As QuavitoCciMoveArrow)
            ' Recalculates and repaints on every assignment, even an unchanged one, since the
            ' arrow mode decides how the text rectangle is cut.
            _ArrMode = Value

            CalcSizes()
            Me.Invalidate()

        End Set

    End Property

    'show if the button is the focused control
    Public Property QuavitoDrawFocusRect() As Boolean
        Get
            Return _DrawFocusRect
        End Get
        Set(ByVal Value As Boolean)
            ' Only DrawItem reads this; no repaint is forced here, so the change shows on the next
            ' draw.
            _DrawFocusRect = Value
        End Set
    End Property


    Public Property TextAlign() As System.Drawing.ContentAlignment
        Get
            Return _TextAlign
        End Get
        Set(ByVal Value As Drawing.ContentAlignment)
            _TextAlign = Value
            Me.Invalidate()
        End Set
    End Property

#End Region


#Region "Methods"
    ''' <summary>
    ''' Raises the same event as a mouse click but with MouseButtons.None, which lets handlers tell
    ''' a programmatic click from a real one.
    ''' </summary>
    Public Sub QuavitoClickExtern()
        'raise event
        RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgs(_EventOnClick, MouseButtons.None))
    End Sub
#End Region

#Region "Events"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Try
            ' Each paint adopts the parent's background colour; with no parent, reading
            ' Parent.BackColor throws and the empty Catch keeps the old colour.
            Me.BackColor = Me.Parent.BackColor
        Catch Ex As Exception
        End Try

        'fixed draw item call 
        DrawItem(e.Graphics)

    End Sub

    Private Sub ccQuavitoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
    End Sub

    Private Sub ccQuavitoButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged

        Me.Invalidate()

    End Sub

    Private Sub ccQuavitoButton_FontChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        ' Arrow sides equal Font.Height, so a font change moves both the arrow rectangle and the
        ' text rectangle.
        CalcSizes()
        Me.Invalidate()
    End Sub

    'Lost / Got Focus

    Private Sub ccQuavitoButton_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Redraws at once so that the focus rectangle appears now, and on LostFocus is painted
        ' over by the button fill.
        DrawItem(Nothing)
    End Sub
    Private Sub ccQuavitoButton_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        DrawItem(Nothing)
    End Sub

    Private Sub ccQuavitoButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        'fire event
        RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgs(_EventOnClick, e.Button))

    End Sub

    Private Sub ccQuavitoButton_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick
        'fire event
        RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgs(_EventOnClick, e.Button))

    End Sub

    Private Sub ccQuavitoButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        ' Any mouse button shows the Active colours until MouseUp or MouseLeave changes the state.
        _myState = QuavitoCcControlStates.Active
        DrawItem(Nothing)
    End Sub

    Private Sub ccQuavitoButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave

        _myState = QuavitoCcControlStates.Normal
        DrawItem(Nothing)

    End Sub

    Private Sub ccQuavitoButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        ' Only moves with no button held count as hover, so dragging after MouseDown keeps the
        ' Active look; the inner test avoids redrawing on every move while the state is already
        ' Hoverd.
        If e.Button = Windows.Forms.MouseButtons.None Then
            If _myState = QuavitoCcControlStates.Hoverd Then

            Else
                _myState = QuavitoCcControlStates.Hoverd
                DrawItem(Nothing)
            End If
        End If
    End Sub

    Private Sub ccQuavitoButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        ' After a press the pointer may be released outside the button; the state then falls back
        ' to Normal.
        If Me.ClientRectangle.Contains(e.Location) Then
            _myState = QuavitoCcControlStates.Hoverd
        Else
            _myState = QuavitoCcControlStates.Normal
        End If
        DrawItem(Nothing)
    End Sub

    Private Sub ccQuavitoButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Rects first, because DrawItem reads them. Before the handle exists (designer code) there is
        ' nothing to draw yet: under Mono, CreateGraphics there would leave the button outside its parent.
        CalcSizes()
        If IsHandleCreated Then DrawItem(Nothing)

    End Sub

    ''' <summary>
    ''' Enter raises QuavitoEnterPressed and acts as a click: Ctrl+Enter reports the Right button,
    ''' plain Enter reports Left. All other keys are ignored.
    ''' </summary>
    Private Sub ccQuavitoButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                ' Handled is set before QuavitoEnterPressed is raised, and the handler gets this
                ' same KeyEventArgs, so it can read the modifiers or reset Handled.
                e.Handled = True
                RaiseEvent QuavitoEnterPressed(Me, e)


                'raise event
                If e.Control Then
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgs(_EventOnClick, MouseButtons.Right))

                Else
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgs(_EventOnClick, MouseButtons.Left))

                End If

        End Select

    End Sub
#End Region

#Region "Private"

    ''' <summary>
    ''' Derives all four rectangles from ClientSize, _ItemShaddowsize, cITEM_RADIUS and Font.Height.
    ''' Example at 150 by 32 with a 4 pixel shadow: _RectShdw is (4,4,146,28) and _RectBtn is
    ''' (0,0,146,28); with no arrow the text box is (8,8,130,12).
    ''' </summary>
    Private Sub CalcSizes()

        With Me

            'first we calculate the basic rects (button and shaddow)
            _RectShdw.X = _ItemShaddowsize
            _RectShdw.Y = _ItemShaddowsize
            _RectShdw.Width = Me.ClientSize.Width - _ItemShaddowsize
            _RectShdw.Height = Me.ClientSize.Height - _ItemShaddowsize

            _RectBtn.X = 0
            _RectBtn.Y = 0
            _RectBtn.Width = Me.ClientSize.Width - _ItemShaddowsize
            _RectBtn.Height = Me.ClientSize.Height - _ItemShaddowsize


            ' Select Case compares values, so every alias of the enum lands in its base branch.
            Select Case _ArrMode
                Case QuavitoCciMoveArrow.None
                    'empty arrow rect
                    _RectArr.Height = 0
                    _RectArr.Width = 0
                    'calc text rect
                    _RectTxt.X = cITEM_RADIUS
                    _RectTxt.Y = cITEM_RADIUS
                    _RectTxt.Width = _RectBtn.Width - 2 * cITEM_RADIUS
                    _RectTxt.Height = _RectBtn.Height - 2 * cITEM_RADIUS


                ' Places the arrow below the text, centred. Example with a 146 by 60 button and
                ' Font.Height 19: the text is (8,8,130,25), the arrow X is (130-19)\2+8 = 63 and
                ' its Y is 8+25+1 = 34.
                Case QuavitoCciMoveArrow.Down
                    'calc arrow rect
                    _RectArr.Width = Font.Height
                    _RectArr.Height = _RectArr.Width
                    'calc text rect
                    _RectTxt.X = cITEM_RADIUS
                    _RectTxt.Y = cITEM_RADIUS
                    _RectTxt.Width = _RectBtn.Width - 2 * cITEM_RADIUS
                    _RectTxt.Height = _RectBtn.Height - 2 * cITEM_RADIUS - _RectArr.Height
                    'set arrow pos
                    _RectArr.X = (_RectTxt.Width - _RectArr.Width) \ 2 + cITEM_RADIUS
                    _RectArr.Y = _RectTxt.Bottom + 1
                ' Places the arrow on top at Y 3 and pushes the text below it; with Font.Height 19
                ' the arrow bottom is 22 and the text starts at 8+22+1 = 31. The arrow X uses the
                ' text width, so it is set after that width.
                Case QuavitoCciMoveArrow.Up
                    'calc arrow rect
                    _RectArr.Width = Font.Height
                    _RectArr.Height = _RectArr.Width
                    _RectArr.Y = 3
                    'calc text rect
                    _RectTxt.X = cITEM_RADIUS
                    _RectTxt.Y = cITEM_RADIUS + _RectArr.Bottom + 1
                    _RectTxt.Width = _RectBtn.Width - 2 * cITEM_RADIUS
                    _RectTxt.Height = _RectBtn.Height - 2 * cITEM_RADIUS - _RectArr.Height
                    'set arrow pos
                    _RectArr.X = (_RectTxt.Width - _RectArr.Width) \ 2 + cITEM_RADIUS

                ' Puts the arrow at the left edge, centred vertically in _RectBtn. With
                ' Font.Height 19 and a 146 pixel button the arrow spans X 8 to 27, and the text
                ' starts at 8+27+5 = 40 and is 146-8-40 = 98 wide.
                Case QuavitoCciMoveArrow.Left
                    'calc arrow rect
                    _RectArr.Width = Font.Height
                    _RectArr.Height = _RectArr.Width
                    'set arrow pos
                    _RectArr.X = cITEM_RADIUS
                    _RectArr.Y = (_RectBtn.Bottom - _RectBtn.Top - _RectArr.Height) \ 2
                    'calc text rect
                    _RectTxt.X = cITEM_RADIUS + _RectArr.Right + 5
                    _RectTxt.Y = cITEM_RADIUS
                    _RectTxt.Width = _RectBtn.Width - cITEM_RADIUS - _RectTxt.X
                    _RectTxt.Height = _RectBtn.Height - 2 * cITEM_RADIUS


                ' Puts the arrow at the right edge: with a 146 pixel button and Font.Height 19 its
                ' X is 146-8-19 = 119 and the text width is 146-16-19-5 = 106.
                Case QuavitoCciMoveArrow.Right
                    'calc arrow rect
                    _RectArr.Width = Font.Height
                    _RectArr.Height = _RectArr.Width
                    'set arrow pos
                    _RectArr.X = _RectBtn.Right - cITEM_RADIUS - _RectArr.Width
                    _RectArr.Y = (_RectBtn.Bottom - _RectBtn.Top - _RectArr.Height) \ 2
                    'calc text rect
                    _RectTxt.X = cITEM_RADIUS
                    _RectTxt.Y = cITEM_RADIUS
                    _RectTxt.Width = _RectBtn.Width - 2 * cITEM_RADIUS - _RectArr.Width - 5
                    _RectTxt.Height = _RectBtn.Height - 2 * cITEM_RADIUS

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Paints the whole button onto grf, or onto a Graphics from CreateGraphics when grf is
    ''' Nothing. Layers go shadow, button, text, arrow, focus rectangle, so each covers the one
    ''' before. Any exception ends the drawing silently, and the Finally chain still disposes a
    ''' Graphics created here and any brush still referenced.
    ''' </summary>
    Private Sub DrawItem(ByVal grf As Graphics)
        Dim bNoGraphics As Boolean = False
        Dim bmshBrush As Brush = Nothing
        Dim txtBrush As Brush = Nothing

        Try

            'first we'll get the correct colors.....

            Dim BCstart = _BtnColor.ButtonShadowStart
            Dim BCend = _BtnColor.ButtonShadowEnd
            Dim BCstartN As Color
            Dim BCendN As Color
            Dim FColorN As Color
            'Get current Font from control!!!
            Dim currFont As Drawing.Font = Me.Font

            ' Reapplied on every draw because the shadow fill and the button fill share _drwRct.
            _drwRct.BorderWidth = 0
            _drwRct.DrawMode = ccQuavitoDrawRndRect.QuavitoDrawMode.MixRoundAll
            _drwRct.Radius = cITEM_RADIUS

            ' A disabled control always gets the DisA colours, whatever _myState holds.
            If Me.Enabled Then
                Select Case _myState
                    Case QuavitoCcControlStates.Normal
                        BCstartN = _BtnColor.ButtonNormStart
                        BCendN = _BtnColor.ButtonNormEnd
                        FColorN = _BtnColor.FontNormal
                    Case QuavitoCcControlStates.Hoverd
                        BCstartN = _BtnColor.ButtonHvrdStart
                        BCendN = _BtnColor.ButtonHvrdEnd
                        FColorN = _BtnColor.FontHovred

                        ' Hover flips the bold style, so a regular font draws bold and a bold font
                        ' draws regular; the new Font is disposed after the text is drawn.
                        If (currFont.Bold) Then
                            currFont = New Font(currFont, currFont.Style And (Not FontStyle.Bold))
                        Else
                            currFont = New Font(currFont, currFont.Style Or FontStyle.Bold)
                        End If


                    Case QuavitoCcControlStates.Active
                        BCstartN = _BtnColor.ButtonActvStart
                        BCendN = _BtnColor.ButtonActvEnd
                        FColorN = _BtnColor.FontActive
                End Select
            Else
                BCstartN = _BtnColor.ButtonDisAStart
                BCendN = _BtnColor.ButtonDisAEnd
                FColorN = _BtnColor.FontDisAbl
            End If

            'Now we can draw the button
            If grf Is Nothing Then
                grf = Me.CreateGraphics()
                bNoGraphics = True
            End If

            'draw the Shaddow 
            If _WithShaddow Then
                ' Fills _RectShdw with the fixed shadow colours; the button fill that follows lies
                ' over it, offset up and to the left.
                bmshBrush = New LinearGradientBrush(_RectShdw, BCstart, BCend, LinearGradientMode.Vertical)
                _drwRct.RctAngl = _RectShdw
                _drwRct.FillRect(grf, bmshBrush)
                bmshBrush.Dispose()
            End If

            'draw the button itself 
            bmshBrush = New LinearGradientBrush(_RectBtn, BCstartN, BCendN, LinearGradientMode.Vertical)

            _drwRct.RctAngl = _RectBtn
            _drwRct.FillRect(grf, bmshBrush)
            bmshBrush.Dispose()

            Dim s As StringFormat
            ' The draw helper turns the alignment into a StringFormat, which positions the text
            ' inside _RectTxt.
            s = _drwHlp.GetFormatClass(_TextAlign)

            'draw text
            txtBrush = New SolidBrush(FColorN)

            grf.DrawString(Me.Text, currFont, txtBrush, _RectTxt, s)
            ' Only a Font created here for the hover style is disposed; Me.Font belongs to the
            ' control.
            If Not currFont Is Me.Font Then
                currFont.Dispose()
            End If

            txtBrush.Dispose()


            'draw arrow if neccessary
            _drwHlp.tmxDrawArrow(grf, _RectArr, _ArrMode, FColorN, Nothing, Nothing)

            'draw FocusRect
            If Me.Focused And _DrawFocusRect Then
                Dim r = _RectBtn
                Dim i As Integer
                ' Round corners give an inset of half the radius: radius 8 gives i = 4, so a 146
                ' by 28 button gets a dotted box at (4,4,138,20). CInt rounds half to even, so
                ' radius 5 gives i = 2.
                If _drwRct.Radius > 0 Then
                    'we have round corners
                    i = CInt(_drwRct.Radius / 2)
                    r.X = r.X + i
                    r.Y = r.Y + i
                    r.Width = r.Width - 2 * i
                    r.Height = r.Height - 2 * i
                Else
                    'just rectangle
                    r.X = r.X + 5
                    r.Y = r.Y + 5
                    r.Width = r.Width - 10
                    r.Height = r.Height - 10
                End If
                Dim frpn As Pen = Nothing
                Try


                    ' The dotted outline uses the text colour of the current state.
                    frpn = New Pen(FColorN)
                    frpn.DashStyle = DashStyle.Dot
                    grf.DrawRectangle(frpn, r)
                    frpn.Dispose()
                Catch ex As Exception

                End Try

            End If

        Catch ex As Exception


        Finally

            ' Nested Finally blocks let each disposal run even if an earlier one throws; the
            ' Graphics is disposed only when it was created here, never the one OnPaint passed in.
            Try
                If bNoGraphics Then
                    If Not grf Is Nothing Then
                        grf.Dispose()
                    End If
                End If
            Finally
                Try
                    If Not txtBrush Is Nothing Then
                        txtBrush.Dispose()
                    End If
                Finally
                    If Not bmshBrush Is Nothing Then
                        bmshBrush.Dispose()
                    End If

                End Try

            End Try

        End Try

    End Sub



#End Region

End Class
