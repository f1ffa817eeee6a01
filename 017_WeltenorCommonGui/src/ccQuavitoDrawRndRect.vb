' Draws and fills rectangles on a GDI+ Graphics, with any mix of rounded corners, using either an
' integer Rectangle or a RectangleF. The instance keeps both rectangles. Whichever was assigned
' last, through a constructor, a property or a positioning DrawRect overload, sets _IsFloat, and
' that flag picks whether GetPath or GetPathF builds the outline. DrawMode flags choose which
' corners are rounded and Radius sets their size. DrawRect switches to square corners for one call
' when the radius does not fit, then restores the flags. The position overloads build a pen from
' BorderColor and BorderWidth and dispose it after drawing.
Imports System.Drawing.Drawing2D
Imports System.Drawing

Public Class ccQuavitoDrawRndRect

    ''' <summary>
    ''' Float geometry, used when _IsFloat is True; _RectP is the integer counterpart. Each keeps
    ''' its own value, so switching modes does not copy coordinates from one to the other.
    ''' </summary>
    Private _RectF As RectangleF
    Private _RectP As Rectangle
    ''' <summary>
    ''' Selects which rectangle and which path builder are used; every constructor, rectangle setter
    ''' and positioning DrawRect overload overwrites it.
    ''' </summary>
    Private _IsFloat As Boolean = False

    Private _RctCnv As RectangleConverter
    Private _DrawMode As QuavitoDrawMode
    ''' <summary>
    ''' Integer copy of _RadiusF, used by GetPath. It stays 0 until Radius is set, and a 0 here
    ''' makes DrawRect fall back to square corners.
    ''' </summary>
    Private _Radius As Integer
    Private _RadiusF As Single
    Private _BorderWidth As Integer
    Private _BorderColor As Color = Color.Black

    Public Sub New()
    End Sub

    Public Sub New(Rect As Rectangle)
        _RectP = Rect
        _IsFloat = False
    End Sub

    Public Sub New(RectF As RectangleF)
        _RectF = RectF
        _IsFloat = True
    End Sub

#Region " NUOVE PROPRIETÀ "
    Public Property BorderWidth As Integer
        Get
            Return _BorderWidth
        End Get
        Set(value As Integer)
            ' Negative widths are ignored and the previous width is kept, so 0 is the smallest
            ' accepted value.
            If value >= 0 Then _BorderWidth = value
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return _BorderColor
        End Get
        Set(value As Color)
            _BorderColor = value
        End Set
    End Property

    Public Property Radius As Single
        Get
            Return _RadiusF
        End Get
        Set(value As Single)
            ' Zero or negative values are ignored. CInt rounds to nearest with ties to even, so
            ' 2.5 gives _Radius 2 while _RadiusF stays 2.5, and 3.5 gives 4.
            If value > 0 Then
                _RadiusF = value
                _Radius = CInt(_RadiusF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A bit combination of QuavitoDrawMode, where each set bit rounds one corner.
    ''' </summary>
    Public Property DrawMode As QuavitoDrawMode
        Get
            Return _DrawMode
        End Get
        Set(value As QuavitoDrawMode)
            _DrawMode = value
        End Set
    End Property

    Public Property RctAngl As Rectangle
        Get
            Return _RectP
        End Get
        Set(value As Rectangle)
            ' Assigning here switches drawing to the integer rectangle, even if a float one was
            ' set earlier.
            _RectP = value
            _IsFloat = False
        End Set
    End Property

    Public Property RctAnglF As RectangleF
        Get
            Return _RectF
        End Get
        Set(value As RectangleF)
            _RectF = value
            _IsFloat = True
        End Set
    End Property

#End Region

    Public Sub DrawRect(Grf As Graphics, Pen As Pen)

        Try
            Dim lPath As GraphicsPath
            Dim fRadiusF As Single
            Dim fRadius As Integer

            ' The mode is saved because the fit check below may overwrite _DrawMode with Normal
            ' for this call only. Restoring it after the path is built keeps the caller's corner
            ' choice for later draws.
            Dim lSavedMode As QuavitoDrawMode = _DrawMode
            lPath = Nothing

            If _IsFloat Then
                fRadiusF = _RadiusF
                ' A rounded corner needs twice the radius along each side. Example: width 40,
                ' height 20 and radius 12 give 24 > 20, so every corner comes out square; radius 8
                ' gives 16 and keeps the mode. A zero radius also forces square corners.
                If fRadiusF * 2 > _RectF.Width Or fRadiusF * 2 > _RectF.Height Or fRadiusF <= 0 Then
                    _DrawMode = QuavitoDrawMode.Normal
                End If
                lPath = GetPathF()
            Else
                fRadius = _Radius
                If fRadius * 2 > _RectP.Width Or fRadius * 2 > _RectP.Height Or fRadius <= 0 Then
                    _DrawMode = QuavitoDrawMode.Normal
                End If
                lPath = GetPath()
            End If
            _DrawMode = lSavedMode

            ' Any exception here or earlier is caught and the call draws nothing, including the
            ' one raised when a builder returned Nothing.
            Grf.DrawPath(Pen, lPath)
            lPath.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Top is written to Y and Left to X, in that argument order. A pen is built from BorderColor
    ''' and BorderWidth and disposed after drawing. Calls with Integer arguments bind here and
    ''' switch the instance to integer mode.
    ''' </summary>
    Public Sub DrawRect(Grf As Graphics, Top As Integer, Left As Integer)
        ' Width and height stay as previously set.
        _RectP.X = Left
        _RectP.Y = Top
        _IsFloat = False
        Dim lPen As Pen = New Pen(_BorderColor)
        lPen.Width = _BorderWidth
        DrawRect(Grf, lPen)
        lPen.Dispose()
    End Sub

    ''' <summary>
    ''' Same steps for the float rectangle, switching to float mode. Integer arguments bind to the
    ''' previous overload, so pass Single values to move the float rectangle.
    ''' </summary>
    Public Sub DrawRect(Grf As Graphics, Top As Single, Left As Single)
        _RectF.X = Left
        _RectF.Y = Top
        _IsFloat = True
        Dim lPen As Pen = New Pen(_BorderColor)
        lPen.Width = _BorderWidth
        DrawRect(Grf, lPen)
        lPen.Dispose()
    End Sub

    ''' <summary>
    ''' Unlike DrawRect, this uses _DrawMode as stored, with no radius fit check. It has no
    ''' exception handler, so failures reach the caller.
    ''' </summary>
    Public Sub FillRect(Grf As Graphics, Brush As Brush)

        Dim lPath As GraphicsPath
        If _IsFloat Then
            lPath = GetPathF()
        Else
            lPath = GetPath()
        End If
        Grf.FillPath(Brush, lPath)
        lPath.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the closed outline clockwise from the top-left: top edge, right edge, bottom edge,
    ''' then left edge. Each edge starts after the previous corner's arc when that corner is
    ''' rounded, and stops short of the next corner when that one is rounded. Arcs use a
    ''' Radius-by-Radius bounding box, so the curve itself has radius Radius/2. GraphicsPath joins
    ''' consecutive segments of one figure with straight connectors, so a gap between a line end and
    ''' the next arc start is bridged.
    ''' </summary>
    Private Function GetPath() As GraphicsPath
        Dim lPath As GraphicsPath
        Try
            lPath = New GraphicsPath()

            ' Example, MixRoundAll with rect (0,0,100,50) and radius 10. Top-left arc in box
            ' (0,0,10,10) sweeps 180 to 270 degrees. The top line runs x 10 to 80, then the
            ' top-right arc in box (90,0,10,10) starts at 270. The right line runs y 10 to 30,
            ' followed by the bottom-right arc at (90,40). The bottom line runs x 90 to 10, then
            ' the bottom-left arc at (0,40). The left line runs y 40 to 10.
            If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                lPath.AddArc(_RectP.Left, _RectP.Top, _Radius, _Radius, 180, 90)
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    lPath.AddLine(_RectP.Left + _Radius, _RectP.Top, _RectP.Left + _RectP.Width - 2 * _Radius, _RectP.Top)
                    lPath.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top, _Radius, _Radius, 270, 90)
                Else
                    lPath.AddLine(_RectP.Left + _Radius, _RectP.Top, _RectP.Left + _RectP.Width - _Radius, _RectP.Top)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    lPath.AddLine(_RectP.Left, _RectP.Top, _RectP.Left + _RectP.Width - _Radius, _RectP.Top)
                    lPath.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top, _Radius, _Radius, 270, 90)
                Else
                    lPath.AddLine(_RectP.Left, _RectP.Top, _RectP.Left + _RectP.Width, _RectP.Top)
                End If
            End If

            ' Right edge: it starts below the top-right corner when that corner is rounded, and
            ' ends above the bottom-right arc when that one is rounded.
            If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    lPath.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _Radius, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height - 2 * _Radius)
                    lPath.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 0, 90)
                Else
                    lPath.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _Radius, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    lPath.AddLine(_RectP.Left + _RectP.Width, _RectP.Top, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height - _Radius)
                    lPath.AddArc(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 0, 90)
                Else
                    lPath.AddLine(_RectP.Left + _RectP.Width, _RectP.Top, _RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height)
                End If
            End If


            ' The bottom edge runs right to left to keep the clockwise order, so the bottom-left
            ' arc follows on from it.
            If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    lPath.AddLine(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height, _RectP.Left + _Radius, _RectP.Top + _RectP.Height)
                    lPath.AddArc(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 90, 90)
                Else
                    lPath.AddLine(_RectP.Left + _RectP.Width - _Radius, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top + _RectP.Height)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    lPath.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height, _RectP.Left + _Radius, _RectP.Top + _RectP.Height)
                    lPath.AddArc(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _Radius, _Radius, 90, 90)
                Else
                    lPath.AddLine(_RectP.Left + _RectP.Width, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top + _RectP.Height)
                End If
            End If

            ' The left edge runs upward and ends either where the top-left arc began or at the top
            ' corner. CloseFigure then joins it back to the starting point.
            If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    lPath.AddLine(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _RectP.Left, _RectP.Top + _Radius)
                Else
                    lPath.AddLine(_RectP.Left, _RectP.Top + _RectP.Height - _Radius, _RectP.Left, _RectP.Top)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    lPath.AddLine(_RectP.Left, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top + _Radius)
                Else
                    lPath.AddLine(_RectP.Left, _RectP.Top + _RectP.Height, _RectP.Left, _RectP.Top)
                End If
            End If
            lPath.CloseFigure()
            Return lPath
        Catch ex As Exception
            ' A Nothing result makes DrawPath or FillPath fail in the caller; DrawRect absorbs
            ' that failure and FillRect passes it on.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Single-precision twin of GetPath, using _RectF and _RadiusF with the same edge order and
    ''' corner tests. A change to one builder needs the same change in the other to keep both modes
    ''' drawing alike.
    ''' </summary>
    Private Function GetPathF() As GraphicsPath
        Dim lPath As GraphicsPath
        Try
            lPath = New GraphicsPath()

            If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                lPath.AddArc(_RectF.Left, _RectF.Top, _RadiusF, _RadiusF, 180, 90)
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    lPath.AddLine(_RectF.Left + _RadiusF, _RectF.Top, _RectF.Left + _RectF.Width - 2 * _RadiusF, _RectF.Top)
                    lPath.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top, _RadiusF, _RadiusF, 270, 90)
                Else
                    lPath.AddLine(_RectF.Left + _RadiusF, _RectF.Top, _RectF.Left + _RectF.Width - _RadiusF, _RectF.Top)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                    lPath.AddLine(_RectF.Left, _RectF.Top, _RectF.Left + _RectF.Width - _RadiusF, _RectF.Top)
                    lPath.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top, _RadiusF, _RadiusF, 270, 90)
                Else
                    lPath.AddLine(_RectF.Left, _RectF.Top, _RectF.Left + _RectF.Width, _RectF.Top)
                End If
            End If

            If (_DrawMode And QuavitoDrawMode.RoundUpRight) = QuavitoDrawMode.RoundUpRight Then
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    lPath.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RadiusF, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height - 2 * _RadiusF)
                    lPath.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 0, 90)
                Else
                    lPath.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RadiusF, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                    lPath.AddLine(_RectF.Left + _RectF.Width, _RectF.Top, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height - _RadiusF)
                    lPath.AddArc(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 0, 90)
                Else
                    lPath.AddLine(_RectF.Left + _RectF.Width, _RectF.Top, _RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height)
                End If
            End If


            If (_DrawMode And QuavitoDrawMode.RoundBtnRght) = QuavitoDrawMode.RoundBtnRght Then
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    lPath.AddLine(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height, _RectF.Left + _RadiusF, _RectF.Top + _RectF.Height)
                    lPath.AddArc(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 90, 90)
                Else
                    lPath.AddLine(_RectF.Left + _RectF.Width - _RadiusF, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top + _RectF.Height)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                    lPath.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height, _RectF.Left + _RadiusF, _RectF.Top + _RectF.Height)
                    lPath.AddArc(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RadiusF, _RadiusF, 90, 90)
                Else
                    lPath.AddLine(_RectF.Left + _RectF.Width, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top + _RectF.Height)
                End If
            End If

            If (_DrawMode And QuavitoDrawMode.RoundBtnLeft) = QuavitoDrawMode.RoundBtnLeft Then
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    lPath.AddLine(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RectF.Left, _RectF.Top + _RadiusF)
                Else
                    lPath.AddLine(_RectF.Left, _RectF.Top + _RectF.Height - _RadiusF, _RectF.Left, _RectF.Top)
                End If
            Else
                If (_DrawMode And QuavitoDrawMode.RoundUpLeft) = QuavitoDrawMode.RoundUpLeft Then
                    lPath.AddLine(_RectF.Left, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top + _RadiusF)
                Else
                    lPath.AddLine(_RectF.Left, _RectF.Top + _RectF.Height, _RectF.Left, _RectF.Top)
                End If
            End If
            lPath.CloseFigure()
            Return lPath
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each corner is a distinct bit, so combinations are built with Or and tested with And. The
    ''' Mix values are unions: MixRoundUpper is 3 and MixRoundAll is 15.
    ''' </summary>
    <Flags()> _
    Public Enum QuavitoDrawMode
        Normal = 0
        RoundUpLeft = 1
        RoundUpRight = 2
        RoundBtnLeft = 4
        RoundBtnRght = 8

        MixRoundUpper = RoundUpLeft Or RoundUpRight
        MixRoundLower = RoundBtnLeft Or RoundBtnRght
        MixRoundLeft = RoundBtnLeft Or RoundUpLeft
        MixRoundRight = RoundBtnRght Or RoundUpRight
        MixRoundAll = RoundBtnLeft Or RoundBtnRght Or RoundUpLeft Or RoundUpRight
    End Enum

End Class
