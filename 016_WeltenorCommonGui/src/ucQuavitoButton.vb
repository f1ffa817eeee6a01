'------------------------------------------------------------------------------
''' <summary>
'''   Display elements an actions of a Button or an arrow.
''' </summary>
'''
''' <remarks>
''' </remarks>
'''
' Code-Status: Coding complete, test status unknown.
'------------------------------------------------------------------------------
Public Class ucQuavitoButton
  Implements IQuavitoGuiBaseMemberOld
#Region "Declarations"
  '----------------------------------------------------------------------------
  #Region "Declarations: Public Elements"
    '--------------------------------------------------------------------------
    #Region "Events"
      '----------------------------------------------------------------------
      ''' <summary>
      '''   Can be used instead of Click event to catch requests 
      '''   from left mouse button only.  
      ''' </summary>
      '''
      ''' <param name="Sender"></param>
      ''' <param name="E"></param>
      '''
      ''' <remarks>
      ''' </remarks>
      '''
      Public Event Click (ByVal Sender As Object, ByVal E As System.EventArgs)
      ''' <summary>
      ''' Raised together with Click, from MouseUp with the real mouse arguments and from
      ''' QuavitoClickExtern with made-up ones, so handlers that need the pressed button or the
      ''' position should use this event rather than Click.
      ''' </summary>
      Public Event QuavitoClickExtended(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      ''' <summary>
      ''' Implements the interface event TmxCtrlEvent; in this class it is raised only from the
      ''' KeyDown handler, for Ctrl+W, Ctrl+Z and Ctrl+B.
      ''' </summary>
      Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent
    #End Region 'Events ------------------------------------------------------
    #Region "Properties: IQuavitoGuiBaseMember"
      '----------------------------------------------------------------------
      Public Property QuavitoFunctionID() As Integer
        Get
          Return _FunctionID
        End Get
        Set(ByVal value As Integer)
          ' Any value below -1 is clamped to -1, so setting -5 stores -1, while -1, 0 and every
          ' positive value are stored as given.
          If value < -1 Then
            _FunctionID = -1
          Else
            _FunctionID = value
          End If
        End Set
      End Property

      Public Property QuavitoFunctionDescription() As String
        Get
          Return _FunctionDesc
        End Get
        Set(ByVal value As String)
          ' Concatenating with String.Empty turns Nothing into an empty string before Trim is
          ' called, so Nothing is stored as "" and "  Save " is stored as "Save".
          _FunctionDesc = (String.Empty & value).Trim()
        End Set
      End Property
    #Region "Older Elements do not use or not implement"
      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
      Public Property QuavitoIsDefault() As Boolean
        Get
          Return _IsDefault
        End Get
        Set(ByVal value As Boolean)
          ' Setting True walks every sibling in the parent's Controls and clears the flag on any
          ' other ucQuavitoButton, so at most one button per parent keeps it; setting False skips
          ' the walk, which also stops the nested set on a sibling from walking again.
          If value Then
            Dim l_Ctrl As System.Windows.Forms.Control
            Dim l_Btn As ucQuavitoButton
            ' Exceptions are swallowed, for example when Parent is Nothing, so the flag is still
            ' stored below even if no siblings could be checked.
            Try
              For Each l_Ctrl In Me.Parent.Controls
                If TypeOf l_Ctrl Is ucQuavitoButton Then
                  l_Btn = CType(l_Ctrl, ucQuavitoButton)
                  If l_Btn IsNot Me And l_Btn.QuavitoIsDefault Then
                    l_Btn.QuavitoIsDefault = False
                  End If
                End If
              Next
            Catch ex As Exception
            End Try
          End If
          ' Stored after the sibling walk in every case, whether or not the walk succeeded.
          _IsDefault = value
        End Set
      End Property

      Public Property QuavitoButtonTypeMode() As QuavitoBtnTypeModes
        Get
          Return _BtnMode
        End Get
        Set(ByVal value As QuavitoBtnTypeModes)
          ' Same scheme as QuavitoIsDefault: each non-Normal mode is kept by one button per
          ' parent, and a sibling that already holds the same mode is reset to Normal, while
          ' Normal itself may be shared by any number of buttons.
          If value <> QuavitoBtnTypeModes.Normal Then
            Dim l_Ctrl As System.Windows.Forms.Control
            Dim l_Btn As ucQuavitoButton
            Try
              For Each l_Ctrl In Me.Parent.Controls
                If TypeOf l_Ctrl Is ucQuavitoButton Then
                  l_Btn = CType(l_Ctrl, ucQuavitoButton)
                  If l_Btn IsNot Me And l_Btn.QuavitoButtonTypeMode = value Then
                    l_Btn.QuavitoButtonTypeMode = QuavitoBtnTypeModes.Normal
                  End If
                End If
              Next
            Catch ex As Exception
            End Try
          End If
          ' Stored even when the sibling walk failed inside the swallowed Try.
          _BtnMode = value
        End Set
      End Property
    #End Region '"Obsolete"'- - - - - - - - - - - - - - - - - - - - - - - -
    #End Region 'IQuavitoGuiBaseMember ---------------------------------------
    #Region "Properties"
      '----------------------------------------------------------------------
      Public Property QuavitoImageNormal() As System.Drawing.Image
        Get
          Return _ImageNormal
        End Get
        Set(ByVal value As System.Drawing.Image)
          ' Image setters are accepted only while the display mode is Unknown or UserDefined, and
          ' the first one switches the mode to UserDefined; once QuavitoDisplayMode has chosen a
          ' built-in set, these assignments are silently ignored.
          If _DisplMode = QuavitoBtnChkDisplayModes.Unknown Or _DisplMode = QuavitoBtnChkDisplayModes.UserDefined Then
            _DisplMode = QuavitoBtnChkDisplayModes.UserDefined
            _ImageNormal = value
            ' Only the normal image is shown at once; hover and action images are applied later by
            ' the focus and mouse handlers, and assigning Nothing leaves the current background in
            ' place.
            If Not _ImageNormal Is Nothing Then
              SetImage(value)
            End If
          End If
        End Set
      End Property

      Public Property QuavitoImageHoover() As System.Drawing.Image
        Get
          Return _ImageHoover
        End Get
        Set(ByVal value As System.Drawing.Image)
          If _DisplMode = QuavitoBtnChkDisplayModes.Unknown Or _DisplMode = QuavitoBtnChkDisplayModes.UserDefined Then
            _DisplMode = QuavitoBtnChkDisplayModes.UserDefined
            _ImageHoover = value
          End If
        End Set
      End Property

      Public Property QuavitoImageAction() As System.Drawing.Image
        Get
          Return _ImageAction
        End Get
        Set(ByVal value As System.Drawing.Image)
          If _DisplMode = QuavitoBtnChkDisplayModes.Unknown Or _DisplMode = QuavitoBtnChkDisplayModes.UserDefined Then
            _DisplMode = QuavitoBtnChkDisplayModes.UserDefined
            _ImageAction = value
          End If
        End Set
      End Property
      
      ''' <summary>
      '''   Text for Display elements.
      ''' </summary>
      '''
      ''' <remarks>
      ''' </remarks>
      '''
      Public Property QuavitoText() As String
        Get
          Return _Text
        End Get
        Set(ByVal value As String)
          ' Nothing is stored as an empty string; Invalidate makes the Paint handler draw the new
          ' text over the background.
          _Text = String.Empty & value
          Me.Invalidate()
        End Set
      End Property

      ''' <summary>
      '''   Display position of QuavitoText.
      ''' </summary>
      '''
      ''' <remarks>
      ''' </remarks>
      '''
      Public Property TextAlign() As System.Drawing.ContentAlignment
        Get
          Return _TextAlign
        End Get
        Set(ByVal value As System.Drawing.ContentAlignment)
          _TextAlign = value
          Me.Invalidate()
        End Set
      End Property
    #End Region 'Properties -------------------------------------------------
  #End Region 'Declarations: Public Element  -------------------------------
#End Region 'Declarations

#Region "Method: Simulate Click"
'------------------------------------------------------------------------------
    ''' <summary>
    '''   Simulate a mouse click to invoke click elements.
    ''' </summary>
    '''
'------------------------------------------------------------------------------
  Public Sub QuavitoClickExtern()
    ' Raises both click events without any mouse input and without changing the displayed image;
    ' the made-up arguments report the left button, one click, position 0,0 and wheel delta 0.
    RaiseEvent Click(Me, New System.EventArgs)
    RaiseEvent QuavitoClickExtended(Me, New System.Windows.Forms.MouseEventArgs( _
    System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
  End Sub
#End Region ' Simulate Click

#Region "Event Handler"
'------------------------------------------------------------------------------
    ''' <summary>
    '''   Redraw label if ForeColor was changed.
    ''' </summary>
    '''
    Private Sub QuavitoButton_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ForeColorChanged
        ' The Paint handler builds its text brush from ForeColor, so a color change only shows
        ' after a repaint.
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Keyboard focus shows the hover image, so a focused button looks the same as one under the
    ''' pointer; LostFocus restores the normal image.
    ''' </summary>
    Private Sub ucQuavitoButton_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        If Not _ImageHoover Is Nothing Then
            SetImage(_ImageHoover)
        End If
    End Sub

    ''' <summary>
    '''   Handle key events.
    ''' </summary>
    '''
    Private Sub ucQuavitoButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only Ctrl combinations are handled: W requests the next step, Z the previous step and B
        ' a close, and SuppressKeyPress keeps those three keys from producing a KeyPress.
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.StepNextRequst))
                Case Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.StepPrevRequst))
                Case Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.CloseRequest))
                Case Else
                ' nothing shall happen
                    e.SuppressKeyPress = False
            End Select
        End If
    End Sub

    Private Sub ucQuavitoButton_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        If Not _ImageNormal Is Nothing Then
            SetImage(_ImageNormal)
        End If
    End Sub

    ''' <summary>
    ''' The action image stays visible from mouse-down until MouseUp puts the normal image back.
    ''' </summary>
    Private Sub QuavitoButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If Not _ImageAction Is Nothing Then
            SetImage(_ImageAction)
        End If
    End Sub

    ''' <summary>
    ''' MouseEnter and MouseHover both show the hover image; MouseHover fires after the pointer
    ''' rests and sets the same image again.
    ''' </summary>
    Private Sub QuavitoButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        If Not _ImageHoover Is Nothing Then
            SetImage(_ImageHoover)
        End If
    End Sub

    Private Sub QuavitoButton_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
        If Not _ImageHoover Is Nothing Then
            SetImage(_ImageHoover)
        End If
    End Sub

    ''' <summary>
    ''' Restores the normal image when the pointer leaves, undoing the hover or action image.
    ''' </summary>
    Private Sub QuavitoButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If Not _ImageNormal Is Nothing Then
            SetImage(_ImageNormal)
        End If
    End Sub

    ''' <summary>
    ''' The normal image is restored even if the pointer is still over the control, so the hover
    ''' image returns only on the next MouseEnter or MouseHover.
    ''' </summary>
    Private Sub QuavitoButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Not _ImageNormal Is Nothing Then
            SetImage(_ImageNormal)
        End If
        ' Click is raised on every mouse-up, for any button and wherever the pointer was released.
        ' QuavitoClickExtended passes the real arguments so handlers can check the button.
        RaiseEvent Click(Me, New System.EventArgs)
        RaiseEvent QuavitoClickExtended(Me, e)
    End Sub

    ''' <summary>
    '''   Btn Image load and display
    ''' </summary>
    '''
    Private Function SetImage(ByVal Img As Drawing.Image) As Boolean
        ' The image is stretched to fill the control, and Refresh repaints at once, so the Paint
        ' handler draws the text over the new background; errors make the function return False,
        ' though no caller in this class reads the result.
        Try
            With Me
                .BackgroundImageLayout = ImageLayout.Stretch
                .BackgroundImage = Img
                .Refresh()
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region 'Event Handler

#Region "Paint Event handler"
'------------------------------------------------------------------------------
    ''' <summary>
    '''   Display Label text in the middle of client area.
    ''' </summary>
    '''
    Private Sub QuavitoButton_Paint (ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
    Handles Me.Paint
      ' Text is drawn in a rectangle inset from the client area by margins chosen per display
      ' mode; the margins are fractions of the current size, so they scale when the control is
      ' resized.
      Dim l_Graphic As System.Drawing.Graphics = e.Graphics
      Dim l_Brush As System.Drawing.Brush = New System.Drawing.SolidBrush(Me.ForeColor)
      Dim l_RectText As System.Drawing.RectangleF
      Dim l_TextAlign As StringFormat

      Dim l_Top, l_Bottom, l_Left, l_Right As Single
      l_Top = 0
      l_Bottom = 0
      l_Left = 0
      l_Right = 0
      Select Case _DisplMode
        Case = QuavitoBtnChkDisplayModes.BtnArrDwn
          ' For BtnArrDwn a control 93 pixels high gets a top inset of 93 × 0.043010753 ≈ 4 and a
          ' bottom inset of 93 × 0.29032257 ≈ 27, leaving most of the lower part free of text.
          l_Top = Me.ClientRectangle.Height * 0.043010753F ' 4
          l_Bottom = Me.ClientRectangle.Height * 0.29032257F
          l_Left = Me.ClientRectangle.Width * 0.016260162F '5
          l_Right = Me.ClientRectangle.Width * 0.016260162F '5
        Case = QuavitoBtnChkDisplayModes.BtnArrRight
          ' For BtnArrRight a control 71 high and 143 wide gets insets of 4 at top and bottom, 3
          ' on the left and 143 × 0.15384616 ≈ 22 on the right.
          l_Top = Me.ClientRectangle.Height * 0.056338027F '4
          l_Bottom = Me.ClientRectangle.Height * 0.056338027F '4
          l_Left = Me.ClientRectangle.Width * 0.02097902F '3
          l_Right = Me.ClientRectangle.Width * 0.15384616F '22
        Case = QuavitoBtnChkDisplayModes.ArrowLeft
          ' For ArrowLeft a control 58 high and 61 wide gets a top inset of 15, a bottom inset of
          ' 20 and a left inset of 61 × 0.39344263 ≈ 24, with nothing on the right.
          l_Top = Me.ClientRectangle.Height * 0.25862068F '15
          l_Bottom = Me.ClientRectangle.Height * 0.3448276F '20
          l_Left = Me.ClientRectangle.Width * 0.39344263F '24
          l_Right = 0
        Case = QuavitoBtnChkDisplayModes.ArrowRight
          ' Same values as ArrowLeft with the side inset mirrored from left to right.
          l_Top = Me.ClientRectangle.Height * 0.25862068F '15
          l_Bottom = Me.ClientRectangle.Height * 0.3448276F '20
          l_Left = 0
          l_Right = Me.ClientRectangle.Width * 0.39344263F '24
        Case QuavitoBtnChkDisplayModes.Unknown, _
          QuavitoBtnChkDisplayModes.UserDefined, _
          QuavitoBtnChkDisplayModes.Button
          ' Plain and user-defined buttons draw their text over the full client area.
          l_Top = 0
          l_Left = 0
          l_Right = 0
          l_Bottom = 0
        Case Else
          l_Top = 0
          l_Left = 0
          l_Right = 0
          l_Bottom = 0
      End Select

      ' Width and height are the client size minus both opposing insets; for BtnArrRight at 143 ×
      ' 71 the rectangle starts at 3,4 and is 118 wide and 63 high.
      l_RectText = New System.Drawing.RectangleF(l_Left, l_Top, _
      (Me.ClientRectangle.Width - (l_Left + l_Right)), (Me.ClientRectangle.Height - (l_Bottom + l_Top)))

      ' The text is always centered both ways inside the rectangle; the StringFormat and brush are
      ' disposed after drawing, while the Graphics belongs to the event arguments and is left
      ' alone.
      l_TextAlign = New StringFormat
      l_TextAlign.Alignment = StringAlignment.Center
      l_TextAlign.LineAlignment = StringAlignment.Center
      l_Graphic.DrawString(_Text, Me.Font, l_Brush, l_RectText, l_TextAlign)
      l_TextAlign.Dispose()
      l_Brush.Dispose()
    End Sub
#End Region 'Paint Event handler

#Region "Methods"
'------------------------------------------------------------------------------
    ''' <summary>   Define Image set for display mode.  </summary>
    '''
'------------------------------------------------------------------------------
    Private Sub SetImageByMode(ByVal Mode As QuavitoBtnChkDisplayModes)
      ' Loads the action, hover and normal images from the resources for the given mode; Unknown
      ' and any value not listed get the help image for all three states.
      Try
        Select Case Mode
          Case QuavitoBtnChkDisplayModes.ArrowLeft
            _ImageAction = My.Resources.Arrow_Left_Actn
            _ImageHoover = My.Resources.Arrow_Left_Hovr
            _ImageNormal = My.Resources.Arrow_Left_Norm
          Case QuavitoBtnChkDisplayModes.ArrowRight
            _ImageAction = My.Resources.Arrow_Right_Actn
            _ImageHoover = My.Resources.Arrow_Right_Hovr
            _ImageNormal = My.Resources.Arrow_Right_Norm
          Case QuavitoBtnChkDisplayModes.Button
            _ImageAction = My.Resources.Btn_Blk_Atcn
            _ImageHoover = My.Resources.Btn_Blk_Hovr
            _ImageNormal = My.Resources.Btn_Blk_Norm
          Case QuavitoBtnChkDisplayModes.BtnArrDwn
            _ImageAction = My.Resources.BtnArr_Blk_Dwn_Actn
            _ImageHoover = My.Resources.BtnArr_Blk_Dwn_Hovr
            _ImageNormal = My.Resources.BtnArr_Blk_Dwn_Norm
          Case QuavitoBtnChkDisplayModes.BtnArrRight
            _ImageAction = My.Resources.BtnArr_Blk_Right_Actn
            _ImageHoover = My.Resources.BtnArr_Blk_Right_Hovr
            _ImageNormal = My.Resources.BtnArr_Blk_Right_Norm
          Case QuavitoBtnChkDisplayModes.Unknown
            _ImageAction = My.Resources.help
            _ImageHoover = My.Resources.help
            _ImageNormal = My.Resources.help
          ' UserDefined keeps whatever images were assigned through the image properties.
          Case QuavitoBtnChkDisplayModes.UserDefined
          Case Else
            _ImageAction = My.Resources.help
            _ImageHoover = My.Resources.help
            _ImageNormal = My.Resources.help
        End Select
      Catch ex As Exception

      End Try
    End Sub
#End Region

' [default DisplayModus] ----------------------------------------------------
    ''' <summary>
    '''   Get / set displaymode of valve.
    ''' </summary>
    '''
    Public Property QuavitoDisplayMode as QuavitoBtnChkDisplayModes
      Get
        Return _DisplMode
      End Get
      Set(ByVal value as QuavitoBtnChkDisplayModes)
        ' Only a real change reloads the images, so setting the current mode again does not
        ' overwrite user-defined images.
        If value<>_DisplMode Then
          _DisplMode = value
          setImageByMode(_DisplMode)
          ' Shows the new normal image at once; in UserDefined mode without a normal image this
          ' passes Nothing and clears the background.
          SetImage(_ImageNormal)
        End If
      End Set
    End Property

#Region "fields"

  ''' <summary>
  ''' These three images are shared by the focus, mouse and mode code: normal is the resting state,
  ''' hover applies on focus or pointer over, and action applies while a mouse button is down.
  ''' </summary>
  Private _ImageNormal As Drawing.Image = Nothing
  Private _ImageHoover As Drawing.Image = Nothing
  Private _ImageAction As Drawing.Image = Nothing
  ' Text Elements
  Private _Text As String = string.Empty
  Private _TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
  ' DisplayMode
  Private _DisplMode As QuavitoBtnChkDisplayModes = QuavitoBtnChkDisplayModes.Unknown
  ''' <summary>
  ''' -1 is the lowest value QuavitoFunctionID accepts, and it is also the starting value.
  ''' </summary>
  Private _FunctionID As Integer = -1
  Private _FunctionDesc As String = string.Empty
  ''' <summary>
  ''' Starts as Normal, the one mode that the setter never forces off sibling buttons.
  ''' </summary>
  Private _BtnMode As QuavitoBtnTypeModes = QuavitoBtnTypeModes.Normal
  Private _IsDefault As Boolean

#End Region 'fields

End Class
