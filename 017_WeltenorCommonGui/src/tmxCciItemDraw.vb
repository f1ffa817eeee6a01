' Paints the parts of owner-drawn list, combo and scroll bar controls onto a caller's Graphics,
' using colors from tmxGuiColors. A list is painted as a background, a title band, header and
' footer bands with sort glyphs, then one striped row per visible item, each cell laid out as
' check box, image, then text. The combo and scroll bar routines reuse the same gradient-fill and
' triangle helpers. Row and cell drawing writes visibility and drawn rectangles back onto the row
' and item objects. Every public routine swallows its exceptions, so a failed paint leaves the
' area partly drawn instead of throwing.
Imports System.Drawing.Drawing2D

Friend Class tmxCciItemDraw

    ''' <summary>
    ''' Leaves the image list Nothing, so list cells draw no images until ImageList is set.
    ''' </summary>
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Keeps the given list by reference; cell drawing looks up each item's ImageKey in it.
    ''' </summary>
    Friend Sub New(ByVal ImgList As ImageList)
        Me._ImageList = ImgList
    End Sub

    ''' <summary>
    ''' Shared by every cell drawn through DrawListLineData; Nothing turns off the image slot.
    ''' </summary>
    Private _ImageList As ImageList
    Friend Property ImageList() As ImageList
        Get
            Return Me._ImageList
        End Get
        Set(ByVal value As ImageList)
            Me._ImageList = value
        End Set
    End Property

    ''' <summary>
    ''' Draws a triangle with the combo arrow colors from tmxGuiColors, used for the combo drop
    ''' button.
    ''' </summary>
    Friend Sub tmxDrawArrow(ByVal grf As Graphics, ByVal Rect As Rectangle, ByVal Direction As tmxCciDirection)
        Me.tmxDrawArrow(grf, Rect, Direction, tmxGuiColors.CtrlItemComboArrow, tmxGuiColors.CtrlItemComboArrowBckgdStart, tmxGuiColors.CtrlItemComboArrowBckgdEnd)
    End Sub
    ''' <summary>
    ''' Translates the button's QuavitoCciMoveArrow value to tmxCciDirection and forwards it with
    ''' the colors unchanged.
    ''' </summary>
    Friend Sub tmxDrawArrow(ByVal grf As Graphics, ByVal Rect As Rectangle, ByVal Direction As ccQuavitoButton.QuavitoCciMoveArrow, ByVal ArrowColor As Color, ByVal BackColorStart As Color, ByVal BackColorEnd As Color)
        Select Case Direction
            Case ccQuavitoButton.QuavitoCciMoveArrow.Down
                Me.tmxDrawArrow(grf, Rect, tmxCciDirection.Down, ArrowColor, BackColorStart, BackColorEnd)
            Case ccQuavitoButton.QuavitoCciMoveArrow.Left
                Me.tmxDrawArrow(grf, Rect, tmxCciDirection.Left, ArrowColor, BackColorStart, BackColorEnd)
            ' None matches no drawing call, so neither background nor arrow is painted.
            Case ccQuavitoButton.QuavitoCciMoveArrow.None

            Case ccQuavitoButton.QuavitoCciMoveArrow.Right
                Me.tmxDrawArrow(grf, Rect, tmxCciDirection.Right, ArrowColor, BackColorStart, BackColorEnd)
            Case ccQuavitoButton.QuavitoCciMoveArrow.Up
                Me.tmxDrawArrow(grf, Rect, tmxCciDirection.Up, ArrowColor, BackColorStart, BackColorEnd)
        End Select
    End Sub
    ''' <summary>
    ''' Fills Rect with a gradient along the arrow's axis, then fills a triangle inside it. Space
    ''' insets the base from the sides by 20% of the cross size, LenX is the 30% margin along the
    ''' axis, and LenY, the remaining 40%, is the triangle's depth. For a 20 by 20 Rect at 0,0
    ''' pointing Down: Space 4, LenX 6, LenY 8, giving base points 4,14 and 16,14 and apex 10,6.
    ''' </summary>
    Friend Sub tmxDrawArrow(ByVal grf As Graphics, ByVal Rect As Rectangle, ByVal Direction As tmxCciDirection, ByVal ArrowColor As Color, ByVal BackColorStart As Color, ByVal BackColorEnd As Color)
        Try
            Dim Points(2) As Point
            Dim Space As Integer = 0
            Dim LenX As Integer = 0
            Dim LenY As Integer = 0
            Dim GradMode As LinearGradientMode
            ' Up and Down measure along the height; Left and Right swap the roles to the width.
            If Direction = tmxCciDirection.Down Or Direction = tmxCciDirection.Up Then
                GradMode = LinearGradientMode.Vertical
                ' CInt rounds to the nearest integer, so small rectangles give zero or one pixel
                ' insets.
                Space = CInt(Rect.Width * 0.2)
                LenX = CInt(Rect.Height * 0.3)
                LenY = Rect.Height - (2 * LenX)
            Else
                GradMode = LinearGradientMode.Horizontal
                Space = CInt(Rect.Height * 0.2)
                LenX = CInt(Rect.Width * 0.3)
                LenY = Rect.Width - (2 * LenX)
            End If
            Dim Brush As Brush
            ' A start and end color both Transparent leaves the background invisible, which the
            ' header sort glyphs rely on.
            Brush = New LinearGradientBrush(Rect, BackColorStart, BackColorEnd, GradMode)
            ' The apex X or Y is half the base length plus the inset, which puts it on the centre
            ' line of Rect.
            Select Case Direction
                ' The base lies LenX below the top edge and the apex LenY further down.
                Case tmxCciDirection.Up
                    Points(0).X = Rect.X + Space
                    Points(0).Y = Rect.Y + LenX
                    Points(1).X = (Rect.X + Rect.Width) - Space
                    Points(1).Y = Rect.Y + LenX
                    Points(2).X = Rect.X + ((Points(1).X - Points(0).X) \ 2) + Space
                    Points(2).Y = Points(1).Y + LenY
                ' The base lies LenX above the bottom edge and the apex LenY above it.
                Case tmxCciDirection.Down
                    Points(0).X = Rect.X + Space
                    Points(0).Y = (Rect.Y + Rect.Height) - LenX
                    Points(1).X = (Rect.X + Rect.Width) - Space
                    Points(1).Y = (Rect.Y + Rect.Height) - LenX
                    Points(2).X = Rect.X + ((Points(1).X - Points(0).X) \ 2) + Space
                    Points(2).Y = Points(1).Y - LenY
                ' The base is a vertical line LenX left of the right edge; the apex X is Rect.X
                ' plus LenY, so it sits left of the base.
                Case tmxCciDirection.Right
                    Points(0).X = (Rect.X + Rect.Width) - LenX
                    Points(0).Y = Rect.Y + Space
                    Points(1).X = (Rect.X + Rect.Width) - LenX
                    Points(1).Y = (Rect.Y + Rect.Height) - Space
                    Points(2).X = Rect.X + LenY
                    Points(2).Y = Rect.Y + ((Points(1).Y - Points(0).Y) \ 2) + Space
                ' The base is a vertical line LenX right of the left edge; the apex is LenY
                ' further right.
                Case tmxCciDirection.Left
                    Points(0).X = Rect.X + LenX
                    Points(0).Y = Rect.Y + Space
                    Points(1).X = Rect.X + LenX
                    Points(1).Y = (Rect.Y + Rect.Height) - Space
                    Points(2).X = Points(1).X + LenY
                    Points(2).Y = Rect.Y + ((Points(1).Y - Points(0).Y) \ 2) + Space
            End Select
            ' The background is painted first so the triangle filled afterwards stays on top.
            grf.FillRectangle(Brush, Rect)
            Brush.Dispose()
            Dim GraphPath As New GraphicsPath
            GraphPath.AddLine(Points(0), Points(1))
            GraphPath.AddLine(Points(1), Points(2))
            GraphPath.AddLine(Points(2), Points(0))
            GraphPath.CloseFigure()
            Brush = New SolidBrush(ArrowColor)
            grf.FillPath(Brush, GraphPath)
            Brush.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the scroll bar track with a gradient that runs across its short side.
    ''' </summary>
    Friend Sub tmxDrawScrbSlideBar(ByVal grf As Graphics, ByVal Rect As Rectangle)
        Try
            Dim Brush As Brush
            Dim GradMode As LinearGradientMode
            ' A taller-than-wide track gets a left-to-right gradient; a square or wide track gets
            ' a top-to-bottom one.
            If Rect.Height > Rect.Width Then
                GradMode = LinearGradientMode.Horizontal
            Else
                GradMode = LinearGradientMode.Vertical
            End If
            Brush = New LinearGradientBrush(Rect, tmxGuiColors.CtrlItemScrollBSlideStart, tmxGuiColors.CtrlItemScrollBSlideEnd, GradMode)
            grf.FillRectangle(Brush, Rect)
            Brush.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Paints the scroll bar thumb: gradient fill, one-pixel border, then three grip ridges across
    ''' its centre.
    ''' </summary>
    Friend Sub tmxDrawScrbSlider(ByVal grf As Graphics, ByVal rect As Rectangle, ByVal IsVertical As Boolean)
        Try
            Dim Brush As Brush
            Dim GradMode As LinearGradientMode

            Dim Fix As Integer = 0
            Dim Space As Integer = 0
            Dim Len As Integer = 0
            ' Fix is the centre along the thumb's length, and Space and Len become the start and
            ' end coordinates of the grips, inset by 15% of the thumb's width plus one pixel. For
            ' a vertical thumb at X 0, width 20: inset CInt(3)+1 = 4, so grips run from X 4 to X
            ' 16.
            If IsVertical Then
                GradMode = LinearGradientMode.Horizontal
                Fix = rect.Y + (rect.Height \ 2)
                Space = CInt(rect.Width * 0.15) + 1
                Len = (rect.X + rect.Width) - Space
                Space = rect.X + Space
            Else
                GradMode = LinearGradientMode.Vertical
                Fix = rect.X + (rect.Width \ 2)
                Space = CInt(rect.Height * 0.15) + 1
                Len = (rect.Height + rect.Y) - Space
                Space = rect.Y + Space
            End If
            ' GradMode doubles as the orientation flag tested below: Horizontal means a vertical
            ' thumb.
            Brush = New LinearGradientBrush(rect, tmxGuiColors.CtrlItemScrollBSliderStart, tmxGuiColors.CtrlItemScrollBSliderEnd, GradMode)
            grf.FillRectangle(Brush, rect)
            Brush.Dispose()

            ' Both pens are released by Using even when a drawing call throws.
            Using PenBrdr As New Pen(tmxGuiColors.CtrlItemScrollBSliderBrdr, 1), PenStart As New Pen(tmxGuiColors.CtrlItemScrollBSliderStart, 1)
            grf.DrawRectangle(PenBrdr, rect)

            Dim Points(2) As Point
            If GradMode = LinearGradientMode.Horizontal Then
                ' Offsets -4, 0 and 4 put three grips, 4 pixels apart, around the centre line.
                For x As Integer = -4 To 4 Step 4
                    ' Each grip is two pixels thick: the border pen draws its left end and top
                    ' edge, the start-color pen its bottom edge and right end, so it reads as a
                    ' ridge.
                    grf.DrawLines(PenBrdr, New Point() {New Point(Space, (Fix + x) + 1), New Point(Space, (Fix + x) - 1), New Point(Len, (Fix + x) - 1)})
                    grf.DrawLines(PenStart, New Point() {New Point(Space, (Fix + x) + 1), New Point(Len, (Fix + x) + 1), New Point(Len, (Fix + x) - 1)})
                Next
            Else
                For x As Integer = -4 To 4 Step 4
                    grf.DrawLines(PenBrdr, New Point() {New Point((Fix + x) - 1, Len), New Point((Fix + x) - 1, Space), New Point((Fix + x) + 1, Space)})
                    grf.DrawLines(PenStart, New Point() {New Point((Fix + x) - 1, Len), New Point((Fix + x) + 1, Len), New Point((Fix + x) + 1, Space)})
                Next
            End If
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Selects which band DrawListLine paints; DataLine is the only type whose look depends on
    ''' DrawListLineMode.
    ''' </summary>
    Friend Enum DrawListLineType
        DataLine
        Title
        Header
        Footer
    End Enum
    ''' <summary>
    ''' Chooses the solid fill for a data row; the mode is ignored for the other line types.
    ''' </summary>
    Friend Enum DrawListLineMode
        Dark
        Light
        Hoovered
        Selected
    End Enum

    ''' <summary>
    ''' Fills one band of the list and draws separator lines along its top edge and at rect.Y plus
    ''' the height. A row whose rect follows the previous one therefore shares its separator with
    ''' that row.
    ''' </summary>
    Friend Sub DrawListLine(ByVal grf As Graphics, ByVal rect As Rectangle, ByVal LineMode As DrawListLineMode, ByVal LineType As DrawListLineType)
        Try
            Dim GradMode As LinearGradientMode = LinearGradientMode.Vertical
            Dim Brush As Brush = Nothing
            ' Data rows get a solid color per mode, while title, header and footer get a vertical
            ' gradient of their own color pair.
            Select Case LineType
                Case DrawListLineType.DataLine
                    Select Case LineMode
                        Case DrawListLineMode.Dark
                            Brush = New SolidBrush(tmxGuiColors.CtrlItemListLineDark)
                        Case DrawListLineMode.Hoovered
                            Brush = New SolidBrush(tmxGuiColors.CtrlItemListLineHoovered)
                        Case DrawListLineMode.Light
                            Brush = New SolidBrush(tmxGuiColors.CtrlItemListLineLight)
                        Case DrawListLineMode.Selected
                            Brush = New SolidBrush(tmxGuiColors.CtrlItemListLineSelected)
                    End Select
                ' The footer gradient runs top to bottom across rect because GradMode stays
                ' Vertical.
                Case DrawListLineType.Footer
                    Brush = New LinearGradientBrush(rect, tmxGuiColors.CtrlItemListFooterStart, tmxGuiColors.CtrlItemListFooterEnd, GradMode)
                Case DrawListLineType.Header
                    Brush = New LinearGradientBrush(rect, tmxGuiColors.CtrlItemListHeaderStart, tmxGuiColors.CtrlItemListHeaderEnd, GradMode)
                Case DrawListLineType.Title
                    Brush = New LinearGradientBrush(rect, tmxGuiColors.CtrlItemListTitleStart, tmxGuiColors.CtrlItemListTitleEnd, GradMode)
            End Select
            ' A mode with no matching case leaves Brush Nothing, and then nothing is drawn, not
            ' even separators.
            If Brush IsNot Nothing Then
                grf.FillRectangle(Brush, rect)
                Using SepPen As New Pen(tmxGuiColors.CtrlItemListSepLine, 1)
                ' The second line is drawn at the row's bottom coordinate, which is the first
                ' pixel row just below rect.
                grf.DrawLine(SepPen, rect.X, rect.Y, rect.X + rect.Width, rect.Y)
                grf.DrawLine(SepPen, rect.X, rect.Y + rect.Height, rect.X + rect.Width, rect.Y + rect.Height)
                End Using
                Brush.Dispose()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears the whole data area with the window background so space below the last row shows no
    ''' old pixels.
    ''' </summary>
    Friend Sub DrawListBackground(ByVal grf As Graphics, ByVal rect As Rectangle)
        Try
            Dim BrushBk As New SolidBrush(tmxGuiColors.CtrlWindowBackground)
            grf.FillRectangle(BrushBk, rect)
            BrushBk.Dispose()
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Paints the title band, then its text left-aligned and vertically centred, inset by
    ''' ColumnSpace on each side and 2 pixels top and bottom.
    ''' </summary>
    Friend Sub DrawListTitle(ByVal grf As Graphics, ByVal RectData As Rectangle, ByVal FntData As Font, ByVal ColumnSpace As Integer, ByVal Text As String)
        Try
            If grf Is Nothing Then Exit Sub
            DrawListLine(grf, RectData, DrawListLineMode.Dark, DrawListLineType.Title)
            ' The StringFormat comes new from GetFormatClass, so this routine disposes it after
            ' drawing.
            Dim Locfrmtdraw As StringFormat = Me.GetFormatClass(ContentAlignment.MiddleLeft)
            Dim RectText As New Rectangle(RectData.X + ColumnSpace, RectData.Y + 2, RectData.Width - (2 * ColumnSpace), RectData.Height - 4)
            ' Concatenating with String.Empty turns a Nothing text into an empty string before
            ' drawing.
            Text = String.Empty + Text
            Using BrushTitle As New SolidBrush(tmxGuiColors.CtrlItemListFontTitle)
                grf.DrawString(Text, FntData, BrushTitle, RectText, Locfrmtdraw)
            End Using
            Locfrmtdraw.Dispose()
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Paints a header or footer band, then each column's caption and, for sortable columns, a sort
    ''' glyph. Column.Start is used as an absolute X on grf; RectData only supplies the vertical
    ''' position and height.
    ''' </summary>
    Friend Sub DrawListHeaderFooter(ByVal grf As Graphics, ByVal RectData As Rectangle, ByVal FntData As Font, ByVal LineType As DrawListLineType, ByVal ColumnSpace As Integer, ByVal _Data As TmxCcListColumns)
        Try
            If grf Is Nothing Then Exit Sub
            ' Title and DataLine are rejected here, so the band colors stay within the two
            ' gradient cases.
            If Not (LineType = DrawListLineType.Footer Or LineType = DrawListLineType.Header) Then Exit Sub
            DrawListLine(grf, RectData, DrawListLineMode.Dark, LineType)

            Dim Column As TmxCcListColumn
            Dim RectArrow As Rectangle
            Dim Locfrmtdraw As StringFormat
            Dim RectText As Rectangle
            ' Columns are drawn in the order the collection enumerates them; their positions come
            ' from Start, not from that order.
            For Each Column In _Data
                ' A column no wider than both ColumnSpace insets gets no caption and no glyph.
                If Column.ColumnWidth > (2 * ColumnSpace) Then
                    Locfrmtdraw = Me.GetFormatClass(Column.HeaderAlignment)
                    Locfrmtdraw.Trimming = StringTrimming.EllipsisCharacter
                    ' Non-sortable columns use the whole inset width for text; sortable ones
                    ' reserve 16 pixels at the left for the glyph.
                    If Column.SortMode = TmxCcListSortMode.SortDisabled Then
                        RectText = New Rectangle(Column.Start + ColumnSpace, RectData.Y + 2, Column.ColumnWidth - (2 * ColumnSpace), RectData.Height - 4)
                    Else
                        ' With ColumnWidth 100 and ColumnSpace 4 the text starts 20 pixels into
                        ' the column and is 76 wide.
                        RectText = New Rectangle(Column.Start + ColumnSpace + 16, RectData.Y + 2, Column.ColumnWidth - 16 - (2 * ColumnSpace), RectData.Height - 4)
                        ' The 16 by 16 glyph box is centred vertically; for a 24-pixel band its
                        ' top is 4 pixels down.
                        RectArrow = New Rectangle(Column.Start + ColumnSpace, RectData.Y + ((RectData.Height - 16) \ 2), 16, 16)
                    End If
                    Using BrushHdr As New SolidBrush(tmxGuiColors.CtrlItemListFontHeader)
                        grf.DrawString(Column.Text, FntData, BrushHdr, RectText, Locfrmtdraw)
                    End Using
                    If Not Column.SortMode = TmxCcListSortMode.SortDisabled Then
                        Select Case Column.SortMode
                            Case TmxCcListSortMode.Descending
                                ' Transparent background colors make the arrow routine paint only
                                ' the triangle in the header font color.
                                tmxDrawArrow(grf, RectArrow, tmxCciDirection.Down, tmxGuiColors.CtrlItemListFontHeader, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent)
                            Case TmxCcListSortMode.Ascending
                                tmxDrawArrow(grf, RectArrow, tmxCciDirection.Up, tmxGuiColors.CtrlItemListFontHeader, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent)
                            ' An unsorted but sortable column shows a 3-pixel-thick horizontal bar
                            ' instead of an arrow, inset 2 pixels from each side of the glyph box.
                            Case TmxCcListSortMode.NoSort
                                Dim PenSN As Pen = Nothing
                                Try
                                    PenSN = New Pen(tmxGuiColors.CtrlItemListFontHeader, 3)
                                    ' Subtracting the pen width before halving keeps the thick bar
                                    ' centred within the 16-pixel box.
                                    Dim SNMidY As Integer = RectArrow.Y + ((RectArrow.Height - 3) \ 2)
                                    grf.DrawLine(PenSN, RectArrow.X + 2, SNMidY, RectArrow.Right - 2, SNMidY)
                                Finally
                                    Try
                                        If PenSN IsNot Nothing Then PenSN.Dispose()
                                    Catch ex As Exception
                                    End Try
                                End Try
                        End Select
                    End If
                    Locfrmtdraw.Dispose()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Paints the rows from StartIndex downward, one ItemHeight apart, until the data area is full.
    ''' Row shading alternates so that even row indexes are dark whatever the scroll position.
    ''' </summary>
    Friend Sub DrawListData(ByVal grf As Graphics, ByVal RectData As Rectangle, ByVal FntData As Font, ByVal ColumnSpace As Integer, ByVal Data As TmxCcListRows, ByVal StartIndex As Integer, ByVal ItemHeight As Integer)
        Try
            If grf Is Nothing Then Exit Sub
            Me.DrawListBackground(grf, RectData)
            Dim counter As Integer = 0
            ' Parity comes from the row index, not the screen slot, so stripes stay attached to
            ' rows while scrolling.
            Dim IsDark As Boolean = (StartIndex Mod 2) = 0
            Dim PosCount As Integer
            ' Integer division gives only whole rows: a 100-pixel area with 18-pixel rows shows 5.
            ' An ItemHeight of zero throws, and the fallback allows one row.
            Try
                PosCount = RectData.Height \ ItemHeight
            Catch ex As Exception
                PosCount = 1
            End Try
            ' Called once per paint, before any row below sets IsVisibleFnd and DrawnRectangle.
            Data.ResetVisble()
            ' The loop runs to the last row even after the area is full; rows past PosCount are
            ' neither drawn nor marked.
            For x As Integer = StartIndex To Data.Count - 1
                If counter < PosCount Then
                    Dim RectLine As New Rectangle(RectData.X, RectData.Y + (counter * ItemHeight), RectData.Width, ItemHeight)
                    Me.DrawListLineData(grf, RectLine, FntData, IsDark, ColumnSpace, Data(x))
                End If
                counter += 1
                IsDark = Not IsDark
            Next
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Paints one row: band fill, an optional row color, then each cell's check box, image and
    ''' text. It also stores where the row and each cell were drawn on the row and item objects.
    ''' </summary>
    Private Sub DrawListLineData(ByVal grf As Graphics, ByVal LineRect As Rectangle, ByVal FntData As Font, ByVal IsDark As Boolean, ByVal ColumnSpace As Integer, ByVal Line As TmxCcListRow)
        Try
            Dim NewFnt As Font = FntData
            Dim FontColor As Color
            If grf Is Nothing Then Exit Sub
            If ColumnSpace < 0 Then ColumnSpace = 0
            ' A selected row always uses the selection fill and font color, so its own Backcolor
            ' and its items' colors are not applied.
            If Line.Selected Then
                DrawListLine(grf, LineRect, DrawListLineMode.Selected, DrawListLineType.DataLine)
                FontColor = tmxGuiColors.CtrlItemListFontLineSelected
            Else
                If IsDark Then
                    DrawListLine(grf, LineRect, DrawListLineMode.Dark, DrawListLineType.DataLine)
                    FontColor = tmxGuiColors.CtrlItemListFontLineDark
                Else
                    DrawListLine(grf, LineRect, DrawListLineMode.Light, DrawListLineType.DataLine)
                    FontColor = tmxGuiColors.CtrlItemListFontLineLight
                End If
                ' An empty Color means no row color; any other value covers the whole stripe fill.
                If Not Line.Backcolor.IsEmpty Then
                    Using BrBack As New SolidBrush(Line.Backcolor)
                        grf.FillRectangle(BrBack, LineRect)
                    End Using
                End If
            End If
            ' Only rows that reach this point get the flag and rectangle, so rows skipped by
            ' DrawListData keep whatever ResetVisble left.
            Line.IsVisibleFnd = True
            Line.DrawnRectangle = LineRect

            Dim Item As TmxCcListItem
            Dim Column As TmxCcListColumn
            Dim Locfrmtdraw As StringFormat
            Dim RectData As RectangleF
            ' A new Font is built only when the row's style flags differ from the base font;
            ' otherwise the caller's font is used and never disposed here.
            If FntData.Bold <> Line.IsBold Or FntData.Strikeout <> Line.IsStrikeOut Or FntData.Italic <> Line.IsItalic Or FntData.Underline <> Line.IsUnderline Then
                Dim FntSt As FontStyle = FontStyle.Regular
                If Line.IsItalic Then FntSt = FontStyle.Italic
                If Line.IsStrikeOut Then FntSt = (FntSt Or FontStyle.Strikeout)
                If Line.IsBold Then FntSt = (FntSt Or FontStyle.Bold)
                If Line.IsUnderline Then FntSt = (FntSt Or FontStyle.Underline)
                NewFnt = New Font(FntData, FntSt)
            End If
            ' Items whose Column is Nothing or too narrow are skipped, leaving their
            ' DrawnRectangle unchanged.
            For Each Item In Line
                Column = Item.Column
                If Column IsNot Nothing Then
                    If Column.ColumnWidth > (2 * ColumnSpace) Then
                        Locfrmtdraw = Me.GetFormatClass(Column.RowAlignment)
                        Locfrmtdraw.Trimming = StringTrimming.EllipsisCharacter
                        Locfrmtdraw.FormatFlags = (Locfrmtdraw.FormatFlags Or StringFormatFlags.NoWrap)
                        ' Check box and image are square, 6 pixels shorter than the row and 2
                        ' pixels below its top.
                        Dim ImgSiz As Integer = LineRect.Height - 6
                        Dim RectImg As Rectangle
                        ' A non-check column gets a zero-size check box rectangle, so the image
                        ' slot starts right at Start plus ColumnSpace.
                        If Column.ColumnChecked Then
                            RectImg = New Rectangle(Column.Start + ColumnSpace, LineRect.Y + 2, ImgSiz, ImgSiz)
                        Else
                            RectImg = New Rectangle(Column.Start + ColumnSpace, LineRect.Y + 2, 0, 0)
                        End If

                        Dim RectDrawImg As Rectangle = RectImg
                        ' When there is no image to show, the image slot has zero size and text
                        ' begins right after the check box and its 4-pixel gap.
                        If Not _ImageList Is Nothing And Not String.IsNullOrEmpty(Item.ImageKey) Then
                            RectDrawImg.Height = ImgSiz
                            RectDrawImg.Width = ImgSiz
                            If RectImg.Width > 0 Then
                                RectDrawImg.X = RectImg.Right + 4
                            Else
                                RectDrawImg.X = RectImg.Right
                            End If
                        Else
                            If RectImg.Width > 0 Then
                                RectDrawImg.X = RectImg.Right + 4
                            Else
                                RectDrawImg.X = RectImg.Right
                            End If
                            RectDrawImg.Height = 0
                            RectDrawImg.Width = 0
                        End If

                        ' Text starts after the check box and image slot and ends ColumnSpace before
                        ' the column's right edge. With Start 100, ColumnSpace 4, a 16-pixel image and
                        ' no check box, the slot is 104 to 120, and a width of 80 leaves 56 for text.
                        RectData = New RectangleF(CSng(RectDrawImg.Right), CSng(LineRect.Y + 2), CSng(Column.ColumnWidth - ColumnSpace - (RectDrawImg.Right - Column.Start)), CSng(LineRect.Height - 4))
                        If Column.ColumnChecked Then
                            ' The check state is read from the row's item at the column's index,
                            ' not from the item being enumerated.
                            If Line.ListItem(Column.ColumnIDX).Checked Then
                                Using img As Image = My.Resources.check_sel_en
                                    grf.DrawImage(img, RectImg)
                                End Using
                            Else
                                Using img As Image = My.Resources.check_unsel_en
                                    grf.DrawImage(img, RectImg)
                                End Using
                            End If
                        End If

                        ' A key missing from the list draws nothing, but the slot is still
                        ' reserved, so the text keeps its position.
                        If Not _ImageList Is Nothing And Not String.IsNullOrEmpty(Item.ImageKey) Then
                            Try
                                If _ImageList.Images.ContainsKey(Item.ImageKey) Then
                                    grf.DrawImage(_ImageList.Images(Item.ImageKey), RectDrawImg)
                                End If
                            Catch ex As Exception
                            End Try
                        Else
                            RectDrawImg.Width = 0
                        End If
                        Dim BrusText As Brush = Nothing
                        Dim FntUsed As Font = NewFnt
                        Dim ColorUsed As Color = FontColor
                        ' An item's own color applies only when it opts out of the standard color
                        ' and the row is not selected.
                        If Not Item.UseStandardColor And Not Line.Selected Then ColorUsed = Item.FontColor
                        ' An item that opts out of the standard font but has none falls back to
                        ' the row's font.
                        If Not Item.UseStandardFont Then
                            FntUsed = Item.Font
                            If FntUsed Is Nothing Then FntUsed = NewFnt
                        End If
                        BrusText = New SolidBrush(ColorUsed)
                        ' A hovered row draws each cell in a bold copy of whichever font was
                        ' chosen.
                        If Line.IsHooveredFnd Then FntUsed = New Font(FntUsed, FontStyle.Bold)
                        Dim TextToDraw As String
                        ' An item with no format takes its column's format, and the assignment
                        ' stays on the item after painting.
                        If String.IsNullOrEmpty(Item.DataFormat) Then Item.DataFormat = Item.Column.DataFormat
                        TextToDraw = Item.ToString
                        Try
                            grf.DrawString(TextToDraw, FntUsed, BrusText, RectData, Locfrmtdraw)
                            ' The stored rectangle is the whole text area rounded to integers, not
                            ' the size of the drawn text.
                            Item.DrawnRectangle = Rectangle.Round(RectData)
                        Catch ex As Exception
                        Finally
                            BrusText.Dispose()
                            Locfrmtdraw.Dispose()
                            ' Only the bold copy made for hovering is disposed here; the item's
                            ' font and the row font belong elsewhere.
                            If Line.IsHooveredFnd Then FntUsed.Dispose()
                        End Try
                    End If
                End If
            Next
            ' Disposes the style-adjusted font only when one was created above.
            If NewFnt IsNot FntData Then NewFnt.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Paints the closed combo box: background, 2-pixel border, a square drop button at the right
    ''' and the text beside it. The button's rectangle is returned through xArrRct for the caller's
    ''' use.
    ''' </summary>
    Friend Sub DrawComboMain(ByVal grf As Graphics, ByVal RectData As Rectangle, ByRef xArrRct As Rectangle, ByVal FntData As Font, ByVal BackColor As Color, ByVal Expanded As Boolean, ByVal Focused As Boolean, ByVal Enabled As Boolean, ByVal Text As String)
        Try
            If grf Is Nothing Then Exit Sub
            If Focused Then
                Using BrushBk As New SolidBrush(tmxGuiColors.CtrlItemListLineSelected)
                    grf.FillRectangle(BrushBk, RectData)
                End Using
            Else
                Using BrushBk As New SolidBrush(BackColor)
                    grf.FillRectangle(BrushBk, RectData)
                End Using
            End If
            Using PenBrdr As New Pen(tmxGuiColors.CtrlBorder, 2)
                grf.DrawRectangle(PenBrdr, RectData)
            End Using
            Dim RectBtn As Rectangle
            Dim RctTxt As Rectangle
            ' The button is square, with a side of the height minus 4. For a 120 by 24 RectData at
            ' 0,0 the text area is 2,2 sized 96 by 20, and the button starts at X 98, 20 wide.
            Dim lenBtn As Integer = RectData.Height - 4
            Dim RectHghtCrct As Integer = RectData.Height - 4
            RctTxt = New Rectangle(RectData.X + 2, RectData.Y + 2, (RectData.Width - 4) - lenBtn, RectHghtCrct)

            RectBtn = New Rectangle(RctTxt.Right, RectData.Y + 2, lenBtn, RectHghtCrct)
            ' Writes to the caller's variable through ByRef even when later drawing fails.
            xArrRct = RectBtn

            ' The arrow direction follows Expanded, using the combo arrow colors.
            If Expanded Then
                tmxDrawArrow(grf, RectBtn, tmxCciDirection.Up)
            Else
                tmxDrawArrow(grf, RectBtn, tmxCciDirection.Down)
            End If

            Dim Locfrmtdraw As StringFormat = Me.GetFormatClass(ContentAlignment.MiddleLeft)
            Text = String.Empty + Text
            Dim BrushTxt As SolidBrush = Nothing
            ' Focus takes precedence; an enabled combo uses CtrlFontDisabled and a disabled one
            ' plain gray.
            If Focused Then
                BrushTxt = New SolidBrush(tmxGuiColors.CtrlItemListFontLineSelected)
            ElseIf Enabled Then
                BrushTxt = New SolidBrush(tmxGuiColors.CtrlFontDisabled)
            Else
                BrushTxt = New SolidBrush(Color.Gray)
            End If

            grf.DrawString(Text, FntData, BrushTxt, RctTxt, Locfrmtdraw)
            Locfrmtdraw.Dispose()
            BrushTxt.Dispose()
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps a ContentAlignment onto a new StringFormat: Alignment carries the horizontal part and
    ''' LineAlignment the vertical, with Near for left or top and Far for right or bottom. The
    ''' caller owns and disposes the result.
    ''' </summary>
    Friend Function GetFormatClass(ByVal Format As ContentAlignment) As StringFormat
        Try
            Dim FrmtClss As New StringFormat
            ' A value not listed here returns the default format, which is Near in both
            ' directions, like TopLeft.
            Select Case Format

                Case ContentAlignment.BottomCenter
                    FrmtClss.Alignment = StringAlignment.Center
                    FrmtClss.LineAlignment = StringAlignment.Far
                Case ContentAlignment.BottomLeft
                    FrmtClss.Alignment = StringAlignment.Near
                    FrmtClss.LineAlignment = StringAlignment.Far
                Case ContentAlignment.BottomRight
                    FrmtClss.Alignment = StringAlignment.Far
                    FrmtClss.LineAlignment = StringAlignment.Far
                Case ContentAlignment.MiddleCenter
                    FrmtClss.Alignment = StringAlignment.Center
                    FrmtClss.LineAlignment = StringAlignment.Center
                Case ContentAlignment.MiddleLeft
                    FrmtClss.Alignment = StringAlignment.Near
                    FrmtClss.LineAlignment = StringAlignment.Center
                Case ContentAlignment.MiddleRight
                    FrmtClss.Alignment = StringAlignment.Far
                    FrmtClss.LineAlignment = StringAlignment.Center
                Case ContentAlignment.TopCenter
                    FrmtClss.Alignment = StringAlignment.Center
                    FrmtClss.LineAlignment = StringAlignment.Near
                Case ContentAlignment.TopLeft
                    FrmtClss.Alignment = StringAlignment.Near
                    FrmtClss.LineAlignment = StringAlignment.Near
                Case ContentAlignment.TopRight
                    FrmtClss.Alignment = StringAlignment.Far
                    FrmtClss.LineAlignment = StringAlignment.Near
            End Select
            ' Each call returns a fresh object, so callers may change Trimming or FormatFlags
            ' without affecting others.
            Return FrmtClss
        Catch ex As Exception
            ' On failure a default StringFormat is still returned, so callers never receive
            ' Nothing.
            Return New StringFormat
        End Try
    End Function

End Class
