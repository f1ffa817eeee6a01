#Region "   MISCELLANEOUS NOTES & HISTORY"


#End Region

Option Strict On


#Region "   Some notes "


#End Region

''' <summary>
''' Creates a GraphicsPath Object for Rounded Corners
''' </summary>
Public Class QuavitoRoundRectAngleOld

#Region "   Enum decalrations"

    ''' <summary>
    ''' Flags enum: corners combine with Or, and each Mix value is such a combination.
    ''' MixRoundUpper &amp;H3 is RoundUpLeft &amp;H1 Or RoundUpRight &amp;H2, and MixRoundAll
    ''' &amp;HF sets all four corner bits.
    ''' </summary>
    <Flags()> _
    Public Enum QuavitoDrawMode
        ''' <summary>
        ''' Normal is zero, so every corner test in GetPath and GetPathF fails and a plain
        ''' rectangle is built.
        ''' </summary>
        Normal = &H0
        RoundUpLeft = &H1
        RoundUpRight = &H2
        RoundBtnLeft = &H4
        RoundBtnRght = &H8
        MixRoundUpper = &H3
        MixRoundLower = &HC
        MixRoundLeft = &H5
        MixRoundRight = &HA
        MixRoundAll = &HF
    End Enum


#End Region

    ''' <summary>
    ''' Only one of _RectF and _RectP is in use at a time. _IsFloat says which, and setting one
    ''' never updates the other.
    ''' </summary>
    Private _RectF As RectangleF
    Private _RectP As Rectangle
    Private _IsFloat As Boolean = False
    Private _RctCnv As RectangleConverter
    Private _DrawMode As QuavitoDrawMode
    Private _Radius As Integer
    Private _RadiusF As Single

#Region "   Properties to set"

    ''' <summary>
    ''' BorderWidth and BorderColor are used only by the DrawRect overloads that build their own
    ''' pen.
    ''' </summary>
    Private _BorderWidth As Integer
    Private _BorderColor As Color = Color.Black


#End Region

#Region "   CONSTRUCT"

    ''' <summary>
    ''' Empty constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor with a receiver Rectangle
    ''' </summary>
    Public Sub New(ByVal Rect As Rectangle)
        _RectP = Rect
        _IsFloat = False
    End Sub

    ''' <summary>
    ''' Constructor with a receiver Floating point Rectangle
    ''' </summary>
    Public Sub New(ByVal RectF As RectangleF)
        _RectF = RectF
        _IsFloat = True
    End Sub


#End Region

#Region "   PROPERTIES PUBLIC"


    ''' <intsummary>
    ''' Choose the Borderthickness
    ''' </intsummary>
    Public Property BorderWidth() As Integer
        Get
            Return _BorderWidth
        End Get
        Set(ByVal value As Integer)
            ' Negative widths are ignored and the previous width stays. Zero is accepted.
            If value < 0 Then Exit Property
            _BorderWidth = value
        End Set
    End Property


    ''' <summary>
    ''' Choose the BorderColor
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            _BorderColor = value
        End Set
    End Property


    ''' <summary>
    ''' Get or Set the Radius
    ''' </summary>
    ''' <remarks>
    ''' Set Radius with the value from the Property "Radius" 
    ''' Both are used, the integer property is used for the Rectangle (Rect)
    ''' and the Single property is used for the Float version</remarks>
    Public Property Radius() As Single
        Get
            Return _RadiusF
        End Get
        Set(ByVal value As Single)
            ' Zero or negative radii are ignored, so Radius stays 0 until a positive value has
            ' been set.
            If value <= 0 Then Exit Property
            _RadiusF = value
            ' CInt rounds halves to even, so 2.5 gives an integer radius of 2 and 3.5 gives 4.
            ' Integer and float outlines may differ by up to half a unit.
            _Radius = CInt(_RadiusF)

        End Set
    End Property

    ''' <summary>
    ''' Get or Set the type of roundation
    ''' </summary>
    ''' <value>Un-, Pre-defined or Mixed Roundation</value>
    ''' <returns>Returns (Un-, Pre-defined or Mix) Roundation</returns>
    ''' <remarks>5 Pre-defined Rounded-modes are <para></para>
    '''          - Normal: No Roundation at all<para></para>
    '''          - RoundUpperLeft, RoundUpperRight, RoundBtnLeft, RoundBtnRight<para></para>
    '''          and in addition 5 Mixed Roundation-modes, one for Upper, one for Lower,
    '''           one for Left, one right, and one for All</remarks>
    Public Property DrawMode() As QuavitoDrawMode
        Get
            Return _DrawMode
        End Get
        Set(ByVal value As QuavitoDrawMode)
            _DrawMode = value
        End Set
    End Property

    ''' <summary>
    ''' Handling of the rectangle
    ''' </summary>
    ''' <remarks>Get or Set the rectangle to be drawn, can be Integer or Single (float)</remarks>
    Public Property RctAngl() As Rectangle
        Get
            ' Returns the stored integer rectangle even when the float one is the one in use.
            Return _RectP
        End Get
        Set(ByVal value As Rectangle)
            _RectP = value
            _IsFloat = False
        End Set
    End Property

    ''' <summary>
    ''' Handling of the floating point rectangle
    ''' </summary>
    Public Property RctAnglF() As RectangleF
        Get
            Return _RectF
        End Get
        Set(ByVal value As RectangleF)
            _RectF = value
            _IsFloat = True
        End Set
    End Property

#End Region

#Region "      Draw the rectangle as it is - empty"

    ''' <summary>
    ''' Draw the lines of the Rectangle, either Integer type or Floating Point type
    ''' </summary>
    ''' <param name="Grf">The Form on which the rectangle is to be drawn</param>
    ''' <param name="Pen">The pen to be used</param>
    Public Sub DrawRect(ByVal Grf As Graphics, ByVal Pen As Pen)

        Dim SavedMode As QuavitoDrawMode = _DrawMode
        Try
            Dim GrPath As Drawing2D.GraphicsPath
            Dim RadF As Single
            Dim Rad As Integer
            GrPath = Nothing
            ' The path comes from whichever rectangle was last set through a constructor,
            ' property or DrawRect overload.
            If _IsFloat Then
                RadF = _RadiusF
                If (RadF * 2 > _RectF.Width) Or (RadF * 2 > _RectF.Height) Or (RadF <= 0) Then
                    _DrawMode = QuavitoDrawMode.Normal
                End If
                GrPath = Me.GetPathF()

            Else
                Rad = _Radius
                If (Rad * 2 > _RectP.Width) Or (Rad * 2 > _RectP.Height) Or (Rad <= 0) Then
                    _DrawMode = QuavitoDrawMode.Normal
                End If
                GrPath = Me.GetPath()
            End If
            ' If the path builder returned Nothing, DrawPath throws and the empty Catch
            ' swallows it, so a failed path draws nothing and raises nothing.
            Grf.DrawPath(Pen, GrPath)
            GrPath.Dispose()
        Catch ex As Exception

        Finally
            _DrawMode = SavedMode
        End Try
    End Sub

    ''' <summary>
    ''' Draw the lines of the Rectangle, Integer version with given coordinates
    ''' </summary>
    ''' <param name="Grf">The Form on which the rectangle is to be drawn</param>
    Public Sub DrawRect(ByVal Grf As Graphics, ByVal Top As Integer, ByVal Left As Integer)

        ' Moves the stored integer rectangle, keeping its width and height, and forces the
        ' integer path even if a float rectangle was set last.
        _RectP.X = Left
        _RectP.Y = Top
        _IsFloat = False
        ' The pen takes its colour and width from BorderColor and BorderWidth.
        Dim p As New Pen(_BorderColor)
        p.Width = CSng(_BorderWidth)
        Me.DrawRect(Grf, p)
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Draw the lines of the Rectangle, Floating Point  version with given coordinates
    ''' </summary>
    ''' <param name="Grf">The Form on which the rectangle is to be drawn</param>
    Public Sub DrawRect(ByVal Grf As Graphics, ByVal Top As Single, ByVal Left As Single)

        ' Moves the stored float rectangle, keeping its size, and forces the float path even
        ' if an integer rectangle was set last.
        _RectF.X = Left
        _RectF.Y = Top
        _IsFloat = True
        Dim p As New Pen(_BorderColor)
        p.Width = CSng(_BorderWidth)
        Me.DrawRect(Grf, p)
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Fill the Rectangle, either Integer or Floating point -on the given Form
    ''' </summary>
    ''' <param name="Grf">Form on which to draw</param>
    ''' <param name="Brush">Brush to be used</param>
    Public Sub FillRect(ByVal Grf As Graphics, ByVal Brush As Brush)
        Dim GrPath As Drawing2D.GraphicsPath
        ' The fill uses the same path as the outline for the current DrawMode and rectangle
        ' kind.
        If _IsFloat Then
            GrPath = Me.GetPathF()
        Else
            GrPath = Me.GetPath()
        End If

        ' FillRect has no Try, so a Nothing path from GetPath makes FillPath throw to the
        ' caller.
        Grf.FillPath(Brush, GrPath)
        GrPath.Dispose()
    End Sub

#End Region

    '''<intsummary>
    ''' This is the proc by which the Rectangle is handled, with
    ''' attention for special drawing modes
    '''</intsummary>
    '''<returns>Returns a path</returns>
    '''<remarks>This function can return Nothing on error</remarks>
    Private Function GetPath() As Drawing2D.GraphicsPath
        ' The outline runs clockwise from the upper left: upper edge left to right, right edge
        ' down, lower edge right to left, left edge up. Each corner arc sweeps 90 degrees from
        ' a fixed start: 180 upper left, 270 upper right, 0 lower right, 90 lower left.
        Try
            Dim Path As New Drawing2D.GraphicsPath()

            '=== Begin Upper line ===
            '=== RoundUpperLeft ===
            If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                ' Radius is the width and height of the arc's bounding box, not the corner
                ' radius. With Radius 10 the corner is a quarter circle of radius 5 inside the
                ' 10 x 10 box at the corner.
                Path.AddArc(_RectP.Left, _RectP.Top, _Radius, _Radius, 180, 90)
                '=== RoundUpperRight: line and rounded corner ===
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    ' Within one figure GraphicsPath joins each new line or arc to the end of
                    ' the previous segment with a straight line. So the end points here need
                    ' not meet the following arc exactly; any gap is bridged.
                    Path.AddLine(_RectP.Left + _Radius, _RectP.Top, _RectP.Left + _RectP.Width - 2 * _Radius, _RectP.Top)
                    Path.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top, _Radius, _Radius, 270, 90)
                Else
                    Path.AddLine(_RectP.Left + _Radius, _RectP.Top, _RectP.Left + _RectP.Width - _Radius, _RectP.Top)
                End If
            Else
                '=== RoundUpperRight, but not LeftUpper: rounded corner and extra short line ===
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    Path.AddLine(_RectP.Left, _RectP.Top, _RectP.Left + _RectP.Width - _Radius, _RectP.Top)
                    Path.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top, _Radius, _Radius, 270, 90)
                Else
                    Path.AddLine(_RectP.Left, _RectP.Top, _RectP.Left + _RectP.Width, _RectP.Top)
                End If
            End If


            '=== Begin Right line ===
            If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                '=== RoundUpperRight: line not secure AND corner rounded if requested ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    ' Both right corners rounded: the right edge runs between the two arcs,
                    ' and the bridging line closes any gap to the lower arc.
                    Path.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _Radius, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height - 2 * _Radius)
                    Path.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 0, 90)
                Else
                    Path.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _Radius, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height)
                End If
            Else
                '=== RoundUpperRight is not - RoundBtnRight here is line and rounded corner and line again ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    Path.AddLine(_RectP.Left + _RectP.Width, _RectP.Top, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height - _Radius)
                    Path.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 0, 90)
                Else
                    Path.AddLine(_RectP.Left + _RectP.Width, _RectP.Top, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height)
                End If

            End If


            '=== Begin Lower line ===
            '=== Check if RoundAll or not - RoundBtnRighhand's handled in pervious step, above
            If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                '=== RoundLeft menas RoundLower: line and corner ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    ' Both lower corners rounded: the lower edge runs right to left between
                    ' the lower right and lower left arcs.
                    Path.AddLine(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height, _RectP.Left + _Radius, _RectP.Top + _RectP.Height)
                    Path.AddArc(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 90, 90)
                Else
                    Path.AddLine(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top + _RectP.Height)
                End If
            Else
                '=== RoundBtnRght not - RoundSellword corner and line again ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    Path.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height, _RectP.Left + _Radius, _RectP.Top + _RectP.Height)
                    Path.AddArc(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 90, 90)
                Else
                    Path.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top + _RectP.Height)
                End If
            End If

            '=== Begin Left line ===
            If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                '=== RoundLeft means RoundLower: line end corner ===
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    ' The lower left arc already ends on the left edge, so only the straight
                    ' run up toward the starting upper left arc is left.
                    Path.AddLine(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _RectP.Left, _RectP.Top + _Radius)
                Else
                    Path.AddLine(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _RectP.Left, _RectP.Top)
                End If
            Else
                '=== RoundLeft not - line - no corner here, that is it's done at beginning of path ===
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    Path.AddLine(_RectP.Left, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top + _Radius)
                Else
                    ' No left corner rounded: the full left edge runs back up to the path's
                    ' starting point, which is then joined by CloseFigure.
                    Path.AddLine(_RectP.Left, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top)
                End If
            End If

            '=== End these actions with closing the figure ===
            Path.CloseFigure()

            '=== And now put this path in the requested bucket ===
            Return Path

        Catch ex As Exception
            ' Any exception while building yields Nothing, and callers must cope with a
            ' missing path.
            Return Nothing
        End Try
    End Function

    ''' <intsummary>
    ''' This is the proc by which the Rectangle is handled, with
    ''' attention for special drawing modes -for Floating point rectangles
    ''' </intsummary>
    ''' <returns>Returns a GraphicsPath</returns>
    ''' <remarks>The start in all corners can be foreknown: Upper left: 180°, Upper right 270°,
    '''          Lower right: 0°, Lower left: 90°<para>
    '''          The course is alwas to the right, that is clockwise</para></remarks>
    Private Function GetPathF() As Drawing2D.GraphicsPath
        ' Same construction as GetPath, but on the float rectangle and the unrounded radius. A
        ' change to one corner's logic must be made in both, or integer and float drawings
        ' will differ.
        Try
            Dim PathF As New Drawing2D.GraphicsPath()

            '=== Begin Upper line ===
            If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                ' The float arcs use _RadiusF directly, so sizes such as 7.5 are drawn without
                ' rounding.
                PathF.AddArc(_RectF.Left, _RectF.Top, _RadiusF, _RadiusF, 180, 90)
                '=== RoundUpperRight: line and rounded corner ===
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    PathF.AddLine(_RectF.Left + _RadiusF, _RectF.Top, _RectF.Left + _RectF.Width - 2 * _RadiusF, _RectF.Top)
                    PathF.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top, _RadiusF, _RadiusF, 270, 90)
                Else
                    PathF.AddLine(_RectF.Left + _RadiusF, _RectF.Top, _RectF.Left + _RectF.Width - _RadiusF, _RectF.Top)
                End If
            Else
                '=== RoundUpperRight, but not LeftUpper: rounded corner and extra short line ===
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    PathF.AddLine(_RectF.Left, _RectF.Top, _RectF.Left + _RectF.Width - _RadiusF, _RectF.Top)
                    PathF.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top, _RadiusF, _RadiusF, 270, 90)
                Else
                    PathF.AddLine(_RectF.Left, _RectF.Top, _RectF.Left + _RectF.Width, _RectF.Top)
                End If
            End If


            '=== Begin Right line ===
            If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                '=== RoundUpperRight: line not secure AND corner rounded if requested ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    PathF.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RadiusF, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height - 2 * _RadiusF)
                    PathF.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 0, 90)
                Else
                    PathF.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RadiusF, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height)
                End If
            Else
                '=== RoundUpperRight is not - RoundBtnRight here is line and rounded corner and line again ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    PathF.AddLine(_RectF.Left + _RectF.Width, _RectF.Top, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height - _RadiusF)
                    PathF.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 0, 90)
                Else
                    PathF.AddLine(_RectF.Left + _RectF.Width, _RectF.Top, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height)
                End If

            End If

            '=== Begin Lower line ===
            '=== Check if RoundAll or not - RoundBtnRight's handled in pervious step, above
            If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                '=== RoundBtnLeft menas RoundLower: line and corner ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    PathF.AddLine(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height, _RectF.Left + _RadiusF, _RectF.Top + _RectF.Height)
                    PathF.AddArc(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 90, 90)
                Else
                    PathF.AddLine(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top + _RectF.Height)
                End If
            Else
                '=== RoundBtnRght not - RoundSellword corner and line again ===
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    PathF.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height, _RectF.Left + _RadiusF, _RectF.Top + _RectF.Height)
                    PathF.AddArc(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 90, 90)
                Else
                    PathF.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top + _RectF.Height)
                End If
            End If

            '=== Begin Left line ===
            If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                '=== RoundBtnLeft means RoundLower: line end corner ===
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    PathF.AddLine(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RectF.Left, _RectF.Top + _RadiusF)
                Else
                    PathF.AddLine(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RectF.Left, _RectF.Top)
                End If
            Else
                '=== RoundBtnLeft not - line - no corner here, that is it's done at beginning of path ===
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    PathF.AddLine(_RectF.Left, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top + _RadiusF)
                Else
                    PathF.AddLine(_RectF.Left, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top)
                End If
            End If

            '=== End these actions with closing the figure ===
            PathF.CloseFigure()

            '=== And now put this path in the requested bucket ===
            Return PathF

        Catch ex As Exception
            ' Returns Nothing on any exception, as GetPath does.
            Return Nothing
        End Try


    End Function

End Class
