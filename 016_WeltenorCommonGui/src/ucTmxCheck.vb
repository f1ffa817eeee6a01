' A user control that works as a check box or option button and is drawn entirely from background
' images plus a caption painted on top. Six image fields hold the normal, hover and action
' pictures for the unchecked and checked states. SetImage picks one of them from the Checked state
' and the latest mouse or focus event. TmxDisplayMode either loads a built-in image set through
' SetImageByMode or becomes UserDefined once an image property is assigned. The Checked setter
' unchecks sibling option boxes, raises TmxCheckChanged with a flag that tells clicks apart from
' code changes, and then redraws.
Imports Weltenor.Common

Public Class ucTmxCheck
    Inherits System.Windows.Forms.UserControl
    Implements ITmxGuiBaseMemberOld

    ''' <summary>
    ''' Raised only when the Checked value actually changes; the event args carry the new state and
    ''' whether the change came from code (True) or from a mouse click (False).
    ''' </summary>
    Public Event TmxCheckChanged As TmxCheckChangedHander
    ''' <summary>
    ''' Raised for the Ctrl+W, Ctrl+Z and Ctrl+B shortcuts handled in the KeyDown handler.
    ''' </summary>
    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent

    ''' <summary>
    ''' All six images start as the help resource until a display mode or an image property replaces
    ''' them.
    ''' </summary>
    Private _ImageNormal As Image = My.Resources.help
    Private _ImageHoover As Image = My.Resources.help
    Private _ImageAction As Image = My.Resources.help

    Private _CheckImageNorm As Image = My.Resources.help
    Private _CheckImageHoov As Image = My.Resources.help
    Private _CheckImageActn As Image = My.Resources.help

    Private _Text As String = String.Empty
    Private _TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    Private _Checked As Boolean = False
    Private _IsOptionBox As Boolean = True
    Private _TextColor As Color = Color.Silver

    ''' <summary>
    ''' Unknown is the only mode in which the image setters switch the control to UserDefined. Once
    ''' a built-in mode is set, the image setters ignore their values.
    ''' </summary>
    Private _DisplMode As TmxBtnChkDisplayModes = TmxBtnChkDisplayModes.Unknown

    Private _FunctionID As Int32 = -1
    Private _FunctionDesc As String = String.Empty

    ''' <summary>
    ''' Left True except while a mouse click is being handled, so TmxCheckChanged can report whether
    ''' a change was user driven; the Checked setter resets it to True after every assignment.
    ''' </summary>
    Private _InternalAction As Boolean = True

#Region "Public Properties"

    Public Property TmxFunctionID() As Int32
        Get
            Return _FunctionID
        End Get
        Set(ByVal value As Int32)
            ' Values below -1 are clamped, so for example -5 is stored as -1.
            If value < -1 Then
                _FunctionID = -1
            Else
                _FunctionID = value
            End If
        End Set
    End Property

    Public Property TmxFunctionDescription() As String
        Get
            Return _FunctionDesc
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so a
            ' null value stores empty text instead of throwing.
            _FunctionDesc = (String.Empty & value).Trim
        End Set
    End Property

    Public Property TmxImageNormal() As Image
        Get
            Return _ImageNormal
        End Get
        Set(ByVal value As Image)
            ' Images are accepted only in Unknown or UserDefined mode, and the first accepted
            ' image locks the mode to UserDefined. Only this setter refreshes the background at
            ' once; the other images show up on the next SetImage call.
            If (_DisplMode = TmxBtnChkDisplayModes.Unknown) Or (_DisplMode = TmxBtnChkDisplayModes.UserDefined) Then
                _DisplMode = TmxBtnChkDisplayModes.UserDefined

                _ImageNormal = value

                ' A Nothing image is stored but not applied, so the previous background stays
                ' visible until the next state or mouse change.
                If Not (_ImageNormal Is Nothing) Then
                    SetImage(MouseAction.NoAction)
                End If
            End If
        End Set
    End Property

    Public Property TmxImageHoover() As Image
        Get
            Return _ImageHoover
        End Get
        Set(ByVal value As Image)
            If (_DisplMode = TmxBtnChkDisplayModes.Unknown) Or (_DisplMode = TmxBtnChkDisplayModes.UserDefined) Then
                _DisplMode = TmxBtnChkDisplayModes.UserDefined

                _ImageHoover = value
            End If
        End Set
    End Property

    Public Property TmxImageAction() As Image
        Get
            Return _ImageAction
        End Get
        Set(ByVal value As Image)
            If (_DisplMode = TmxBtnChkDisplayModes.Unknown) Or (_DisplMode = TmxBtnChkDisplayModes.UserDefined) Then
                _DisplMode = TmxBtnChkDisplayModes.UserDefined

                _ImageAction = value
            End If
        End Set
    End Property

    Public Property TmxCheckedImageNormal() As Image
        Get
            Return _CheckImageNorm
        End Get
        Set(ByVal value As Image)
            If (_DisplMode = TmxBtnChkDisplayModes.Unknown) Or (_DisplMode = TmxBtnChkDisplayModes.UserDefined) Then
                _DisplMode = TmxBtnChkDisplayModes.UserDefined

                _CheckImageNorm = value
            End If
        End Set
    End Property

    Public Property TmxCheckedImageHoover() As Image
        Get
            Return _CheckImageHoov
        End Get
        Set(ByVal value As Image)
            If (_DisplMode = TmxBtnChkDisplayModes.Unknown) Or (_DisplMode = TmxBtnChkDisplayModes.UserDefined) Then
                _DisplMode = TmxBtnChkDisplayModes.UserDefined

                _CheckImageHoov = value
            End If

        End Set
    End Property

    Public Property TmxCheckedImageAction() As Image
        Get
            Return _CheckImageActn
        End Get
        Set(ByVal value As Image)
            If (_DisplMode = TmxBtnChkDisplayModes.Unknown) Or (_DisplMode = TmxBtnChkDisplayModes.UserDefined) Then
                _DisplMode = TmxBtnChkDisplayModes.UserDefined

                _CheckImageActn = value
            End If
        End Set
    End Property

    Public Property TmxText() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string; Invalidate makes the Paint handler redraw the
            ' caption.
            _Text = String.Empty & value
            Me.Invalidate()
        End Set
    End Property

    Public Property TextAlign() As ContentAlignment
        Get
            Return _TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            _TextAlign = value
            Me.Invalidate()
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return _TextColor
        End Get
        Set(ByVal value As Color)
            _TextColor = value
            Me.Invalidate()
        End Set
    End Property

    Shadows Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            ' Checking an option box unchecks every other ucTmxCheck in the same parent that is
            ' also an option box. Plain check boxes among the siblings are left alone. If Parent
            ' is Nothing, the exception is swallowed and only this control changes.
            If (value = True) And (_IsOptionBox = True) Then
                Try
                    For Each C As Control In Me.Parent.Controls
                        If TypeOf C Is ucTmxCheck Then
                            Dim TmxC As ucTmxCheck = DirectCast(C, ucTmxCheck)
                            If (Not (ReferenceEquals(TmxC, Me))) And (TmxC.TmxIsOptionBox = True) Then
                                ' The sibling runs its own setter, so it raises its own
                                ' TmxCheckChanged only if it was checked, and it reports the
                                ' change as internal because its own flag is True.
                                TmxC.Checked = False
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If

            Try
                ' The event fires only on a real change. Assigning the same value again raises
                ' nothing but still resets the image below.
                If ((value <> _Checked)) Then
                    _Checked = value
                    RaiseEvent TmxCheckChanged(Me, New TmxCheckChangedEventArgs(_Checked, _InternalAction))
                End If
            Catch ex As Exception

            End Try
            ' Restores the default so that a later assignment from code is reported as internal,
            ' even if a click handler left the flag False.
            _InternalAction = True
            ' After any assignment the background returns to the normal image of the new state,
            ' even if the mouse is still over the control.
            SetImage(MouseAction.NoAction)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so new controls behave as option buttons until this is set to False.
    ''' </summary>
    Public Property TmxIsOptionBox() As Boolean
        Get
            Return _IsOptionBox
        End Get
        Set(ByVal value As Boolean)
            _IsOptionBox = value
        End Set
    End Property

    Public Property TmxDisplayMode() As TmxBtnChkDisplayModes
        Get
            Return _DisplMode
        End Get
        Set(ByVal value As TmxBtnChkDisplayModes)
            ' Only a real mode change reloads images. Switching to UserDefined keeps the current
            ' images, while switching to a built-in mode overwrites any images set by the user.
            If Not (value = _DisplMode) Then
                _DisplMode = value
                SetImageByMode(_DisplMode)
                SetImage(MouseAction.NoAction)
            End If
        End Set
    End Property


#End Region

#Region "Local Events"

    ''' <summary>
    ''' Keyboard focus shows the hover image, and losing focus goes back to the normal image through
    ''' the MouseUp case.
    ''' </summary>
    Private Sub ucTmxCheck_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        SetImage(MouseAction.MouseHoover)
    End Sub

    Private Sub ucTmxCheck_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        SetImage(MouseAction.MouseUp)
    End Sub

    ''' <summary>
    ''' Applies the image set of the mode in effect when the control loads; for UserDefined the
    ''' images assigned through the properties are kept.
    ''' </summary>
    Private Sub TmxCheck_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetImageByMode(_DisplMode)
        SetImage(MouseAction.NoAction)
    End Sub

    ''' <summary>
    ''' The flag is cleared around the Checked assignment so that the resulting TmxCheckChanged
    ''' reports a user action. An option box that is already checked ignores the click and raises
    ''' nothing, so a click can never leave a group with nothing selected; a plain check box toggles
    ''' on every click.
    ''' </summary>
    Private Sub TmxCheck_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        _InternalAction = False
        If _IsOptionBox Then
            If Not (Me.Checked) Then
                Me.Checked = Not (Me.Checked)
            End If
        Else
            Me.Checked = Not (Me.Checked)
        End If
        _InternalAction = True

    End Sub

    Private Sub TmxCheck_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        SetImage(MouseAction.MouseDown)
    End Sub

    Private Sub TmxCheck_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        SetImage(MouseAction.MouseEnter)
    End Sub

    Private Sub TmxCheck_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
        SetImage(MouseAction.MouseHoover)
    End Sub

    Private Sub TmxCheck_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        SetImage(MouseAction.MouseLeave)
    End Sub

    Private Sub TmxCheck_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        SetImage(MouseAction.MouseUp)
    End Sub


    ''' <summary>
    ''' Maps the Checked state and the mouse action to one of the six images. MouseDown uses the
    ''' action image, MouseEnter and MouseHoover use the hover image, and MouseLeave, MouseUp and
    ''' NoAction use the normal image. Refresh repaints at once so the caption is drawn over the new
    ''' background. Returns False if anything throws; the callers ignore the result.
    ''' </summary>
    Private Function SetImage(ByVal Action As MouseAction) As Boolean
        Try
            If Checked Then
                Select Case Action
                    Case MouseAction.MouseDown
                        Me.BackgroundImage = _CheckImageActn

                    Case MouseAction.MouseEnter
                        Me.BackgroundImage = _CheckImageHoov

                    Case MouseAction.MouseHoover
                        Me.BackgroundImage = _CheckImageHoov

                    Case MouseAction.MouseLeave
                        Me.BackgroundImage = _CheckImageNorm

                    Case MouseAction.MouseUp
                        Me.BackgroundImage = _CheckImageNorm

                    Case MouseAction.NoAction
                        Me.BackgroundImage = _CheckImageNorm
                End Select
            Else
                Select Case Action
                    Case MouseAction.MouseDown
                        Me.BackgroundImage = _ImageAction

                    Case MouseAction.MouseEnter
                        Me.BackgroundImage = _ImageHoover

                    Case MouseAction.MouseHoover
                        Me.BackgroundImage = _ImageHoover

                    Case MouseAction.MouseLeave
                        Me.BackgroundImage = _ImageNormal

                    Case MouseAction.MouseUp
                        Me.BackgroundImage = _ImageNormal

                    Case MouseAction.NoAction
                        Me.BackgroundImage = _ImageNormal
                End Select
            End If

            With Me
                .BackgroundImageLayout = ImageLayout.Stretch
                .Refresh()
            End With

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Mouse or focus events that SetImage translates into an image choice.
    ''' </summary>
    Private Enum MouseAction As Int32
        NoAction = 0
        MouseEnter = 1
        MouseLeave = 2
        MouseHoover = 3
        MouseDown = 4
        MouseUp = 5
    End Enum

    ''' <summary>
    ''' Draws the caption on top of the background image. For the two button-arrow modes, the
    ''' margins are fractions of the client size that shrink the text area. For example, BtnArrDwn
    ''' on a 123 by 93 control gives top about 4, bottom about 27 and left and right about 2, which
    ''' leaves a text rectangle of 119 by 62 at (2, 4).
    ''' </summary>
    Private Sub TmxCheck_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim G As Graphics = e.Graphics

        Dim B As Brush = New SolidBrush(_TextColor)

        Dim MarginH As Single = 0.0F
        Dim MarginL As Single = 0.0F
        Dim MarginR As Single = 0.0F
        Dim MarginB As Single = 0.0F

        Select Case _DisplMode
            Case TmxBtnChkDisplayModes.BtnArrDwn
                MarginH = Me.ClientRectangle.Height * 0.043010753F
                MarginB = Me.ClientRectangle.Height * 0.29032257F
                MarginL = Me.ClientRectangle.Width * 0.016260162F
                MarginR = Me.ClientRectangle.Width * 0.016260162F

            Case TmxBtnChkDisplayModes.BtnArrRight
                MarginH = Me.ClientRectangle.Height * 0.056338027F
                MarginB = Me.ClientRectangle.Height * 0.056338027F
                MarginL = Me.ClientRectangle.Width * 0.02097902F
                MarginR = Me.ClientRectangle.Width * 0.15384616F

            ' These cases have empty bodies, and Select Case does not fall through, so they keep
            ' the zero margins just like Case Else and the caption uses the whole client area.
            Case TmxBtnChkDisplayModes.Unknown
            Case TmxBtnChkDisplayModes.UserDefined
            Case TmxBtnChkDisplayModes.Button

            Case Else
                MarginH = 0
                MarginL = 0
                MarginR = 0
                MarginB = 0

        End Select

        ' Width and height subtract both opposing margins, so the rectangle stays inside the
        ' client area.
        Dim Rec As New RectangleF(MarginL, MarginH, Me.ClientRectangle.Width - (MarginL + MarginR), Me.ClientRectangle.Height - (MarginB + MarginH))

        ' The caption is placed inside Rec as set by TextAlign.
        Dim SF As StringFormat = New QuavitoCciPblcDrawHlep().GetFormatClass(_TextAlign)

        ' The brush and the string format are created for each paint and disposed right after
        ' drawing.
        G.DrawString(_Text, Me.Font, B, Rec, SF)
        SF.Dispose()
        B.Dispose()
    End Sub

    ''' <summary>
    ''' The left and right arrow modes use the same images whether checked or unchecked, so the
    ''' checked state cannot be seen there. The two button-arrow modes load a separate set for the
    ''' checked state. Unknown and any unlisted mode, including Button, fall back to the help image.
    ''' Exceptions are swallowed, so images assigned before a failure stay in place.
    ''' </summary>
    Private Sub SetImageByMode(ByVal Mode As TmxBtnChkDisplayModes)
        Try
            Select Case Mode
                Case TmxBtnChkDisplayModes.ArrowLeft
                    _CheckImageActn = My.Resources.Arrow_Left_Actn
                    _CheckImageHoov = My.Resources.Arrow_Left_Hovr
                    _CheckImageNorm = My.Resources.Arrow_Left_Norm

                    _ImageAction = My.Resources.Arrow_Left_Actn
                    _ImageHoover = My.Resources.Arrow_Left_Hovr
                    _ImageNormal = My.Resources.Arrow_Left_Norm

                Case TmxBtnChkDisplayModes.ArrowRight
                    _CheckImageActn = My.Resources.Arrow_Right_Actn
                    _CheckImageHoov = My.Resources.Arrow_Right_Hovr
                    _CheckImageNorm = My.Resources.Arrow_Right_Norm

                    _ImageAction = My.Resources.Arrow_Right_Actn
                    _ImageHoover = My.Resources.Arrow_Right_Hovr
                    _ImageNormal = My.Resources.Arrow_Right_Norm

                Case TmxBtnChkDisplayModes.BtnArrDwn
                    _CheckImageActn = My.Resources.BtnArr_Grn_Dwn_Actn
                    _CheckImageHoov = My.Resources.BtnArr_Grn_Dwn_Hovr
                    _CheckImageNorm = My.Resources.BtnArr_Grn_Dwn_Norm

                    _ImageAction = My.Resources.BtnArr_Blk_Dwn_Actn
                    _ImageHoover = My.Resources.BtnArr_Blk_Dwn_Hovr
                    _ImageNormal = My.Resources.BtnArr_Blk_Dwn_Norm

                Case TmxBtnChkDisplayModes.BtnArrRight
                    _CheckImageActn = My.Resources.BtnArr_Grn_Right_Actn
                    _CheckImageHoov = My.Resources.BtnArr_Grn_Right_Hovr
                    _CheckImageNorm = My.Resources.BtnArr_Grn_Right_Norm

                    _ImageAction = My.Resources.BtnArr_Blk_Right_Actn
                    _ImageHoover = My.Resources.BtnArr_Blk_Right_Hovr
                    _ImageNormal = My.Resources.BtnArr_Blk_Right_Norm

                Case TmxBtnChkDisplayModes.Unknown
                    _CheckImageActn = My.Resources.help
                    _CheckImageHoov = My.Resources.help
                    _CheckImageNorm = My.Resources.help

                    _ImageAction = My.Resources.help
                    _ImageHoover = My.Resources.help
                    _ImageNormal = My.Resources.help

                ' The empty body leaves the user-supplied images untouched, because VB does not
                ' fall through into Case Else.
                Case TmxBtnChkDisplayModes.UserDefined
                Case Else
                    _CheckImageActn = My.Resources.help
                    _CheckImageHoov = My.Resources.help
                    _CheckImageNorm = My.Resources.help

                    _ImageAction = My.Resources.help
                    _ImageHoover = My.Resources.help
                    _ImageNormal = My.Resources.help

            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' With Control held, W raises a next-step request, Z a previous-step request and B a close
    ''' request. SuppressKeyPress keeps those keystrokes from producing further key events. Other
    ''' Ctrl combinations and keys pressed without Ctrl pass through unchanged.
    ''' </summary>
    Private Sub ucTmxCheck_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepNextRequst))

                Case Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepPrevRequst))

                Case Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.CloseRequest))

                Case Else
                    e.SuppressKeyPress = False
            End Select

        End If
    End Sub

#End Region

    
End Class
