' Draws a vertical navigation bar: a gradient background with a scaled logo at the top, then a
' stack of rectangular items, each filled according to its selected or hovered state. Items live
' in _BtnCol and get their rectangle when added. On every paint, RecalcRects first refits widths
' to the client size, then the background draw moves _BtnCol.OffSet just below the logo, then the
' items are drawn. Mouse moves and clicks repaint only the changed items through a short-lived
' Graphics. Selecting an item by click, by function ID or by the home rule raises
' QuavitoNewSelection with the item's FctID and text.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Partial Public Class ccQuavitoSideBar

#Region "Global declarations"
    ''' <summary>
    ''' Item geometry in pixels. The height of 45 also caps the logo's drawn height, and the left
    ''' and right borders of 20 make each item as wide as the client area minus 40.
    ''' </summary>
    Private Const cITEM_HEIGTH As Integer = 45
    Private Const cITEM_WIDTH As Integer = 185
    Private Const cITEM_DIST As Integer = 12
    Private Const cITEM_UPPERBORDER As Integer = 6
    Private Const cITEM_LOWERBORDER As Integer = 12
    Private Const cITIM_LEFTBORDER As Integer = 20
    Private Const cITIM_RIGHTBORDER As Integer = 20
    Private Const cITEM_FONTSIZE As Integer = 11

    ''' <summary>
    ''' Start and end colors of the vertical gradient that fills the whole client area behind the
    ''' logo and items.
    ''' </summary>
    Private _BackColor_Start As Color = Color.FromArgb(&H99, &H99, &H99)
    Private _BackColor_End As Color = Color.FromArgb(&H3E, &H44, &H49)

#End Region

#Region "Color scheme for item draw"
    ''' <summary>
    ''' Outline color for every item; the constructor also hands it to the shared _RctDraw.
    ''' </summary>
    Private _ItmClr_Border As Color = Color.FromArgb(&H52, &H52, &H52) '52 52 52

    ' Not selected
    Private _ItmClr_Norm As Color = Color.FromArgb(&HEA, &HEA, &HEA) 'EA EA EA
    Private _ItmClr_NormShdw As Color = Color.FromArgb(&HAF, &HAF, &HAF) 'AF AF AF

    'Hoover -> not selected
    Private _ItmClr_HvrEnd As Color = Color.FromArgb(&HE6, &HE6, &HE6) ' E6 E6 E6
    Private _ItmClr_HvrShdw As Color = Color.FromArgb(&HB8, &HB9, &HBA) ' B8 B9 BA

    ' Selected 
    Private _ItmClr_ActiveStart As Color = Color.FromArgb(&H48, &H9A, &HE2) '48 9A E2
    Private _ItmClr_ActiveEnd As Color = Color.FromArgb(&H2, &H65, &HCE) ' 02 65 CE
    Private _ItmClr_ActiveShdw As Color = Color.FromArgb(&HC9, &HDF, &HF5) ' C9 DF F5
#End Region

#Region "Border declaration"
    ' Border-distance definition item to parent
    Private _ShaddowOffSet As Integer = 1 ' Offset between back- and fron-text
    Private _ItemShaddow As Integer = 4 ' ShaddowSize
    Private _ItemLeftBorder As Integer = 20
    ''' <summary>
    ''' Together with _RectHlpItm this flag gates the help event in MouseUp: both must hold for
    ''' QuavitoHelpNeeded to be raised.
    ''' </summary>
    Private _DrawHelpItm As Boolean = False
    Private _RectHlpItm As Rectangle
    ''' <summary>
    ''' Width of the pen used for item outlines in quavitoDrawItem.
    ''' </summary>
    Private _ItmBorderWidth As Integer = 2 ' Item border-width
#End Region

#Region "Variable definitions"
    ''' <summary>
    ''' _DrwHelp turns this alignment into a StringFormat for every item label.
    ''' </summary>
    Private _TextAlign As ContentAlignment = ContentAlignment.MiddleLeft
    ''' <summary>
    ''' Ordered item list. Its OffSet is the Y at which a newly added item is placed, and each
    ''' background draw rewrites it.
    ''' </summary>
    Private WithEvents _BtnCol As QuavitoCcNavSelectItems = New QuavitoCcNavSelectItems
    ''' <summary>
    ''' One rounded-rectangle helper shared by all item draws. Its rectangle, radius and mode are
    ''' overwritten per item, so each draw sets all three before filling.
    ''' </summary>
    Private _RctDraw As New ccQuavitoDrawRndRect
    Private _DrwHelp As New quavitoCciItemDraw
#End Region

#Region "Events"
    Public Event QuavitoNewSelection As QuavitoMainSelectEventHandler
    Public Event QuavitoHelpNeeded As EventHandler
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Prepares the shared outline helper and sets the item list's offset to 0. That offset stays
    ''' in effect for items added before the first background draw.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._RctDraw.BorderColor = Me._ItmClr_Border
        ' Matches the default _ItmBorderWidth of 2 used for the outline pen.
        Me._RctDraw.BorderWidth = 2
        With Me._BtnCol
            .OffSet = 0
            .IsSideBar = True
            .ItemDistance = 0
        End With

    End Sub
#End Region

#Region "Control event handlers"
    ''' <summary>
    ''' The order matters. Rectangles are refitted first, then the background fills the whole client
    ''' area and sets _BtnCol.OffSet below the logo. Items are drawn last so the background does not
    ''' cover them.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        RecalcRects()
        quavitoDrawBackground(e.Graphics)
        quavitoDrawItems(e.Graphics)

    End Sub 'OnPaint
    ''' <summary>
    ''' Refits item rectangles whenever layout changes, so widths follow a resize even before the
    ''' next paint.
    ''' </summary>
    Private Sub ccQuavitoSideBar_Layout(sender As System.Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        RecalcRects()
    End Sub
#End Region

#Region "Update properties"
    ''' <summary>
    ''' Clears every selection flag without raising QuavitoNewSelection, then redraws the items.
    ''' </summary>
    Public Sub QuavitoUncheckAll()
        For Each BtnItem As QuavitoCcNavSelectItem In _BtnCol
            BtnItem.IsSelected = False
        Next
        quavitoDrawItems(Nothing)
    End Sub

    ''' <summary>
    ''' Selects the item whose FctID is 0, or the first item when none has it; with several matches
    ''' the last one wins. An empty list or any failure ends the method silently, without an event.
    ''' </summary>
    Public Sub QuavitoSetHomeChecked()
        Try
            Dim BtnItem As QuavitoCcNavSelectItem = Nothing
            For Each TmpHomeBtn As QuavitoCcNavSelectItem In Me._BtnCol
                If TmpHomeBtn.FctID = 0 Then
                    BtnItem = TmpHomeBtn
                End If
            Next
            If BtnItem Is Nothing Then BtnItem = Me._BtnCol(0)
            BtnItem.IsSelected = True
            quavitoDrawItems(Nothing)
            RaiseEvent QuavitoNewSelection(Me, New QuavitoMainSelectEventArgs(BtnItem.FctID, BtnItem.Text))
        Catch err As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Appends rather than replaces: each item goes after those already present, placed at the
    ''' current _BtnCol.OffSet. Background and items are then drawn at once with a Graphics this
    ''' method creates and disposes. Returns False if anything throws.
    ''' </summary>
    Public Function QuavitoLoadBtnDta(ByVal DataCol As Collection) As Boolean
        Dim l_FctTxt As Boolean = True
        Dim xGr As Graphics = Nothing
        Try
            ' Each element is cast to QuavitoCcNavSelectItem. An element of another type ends
            ' the loop with False, and items added before it stay in the list.
            For Each Itm As QuavitoCcNavSelectItem In DataCol
                Me.AddItem(Itm)
            Next
            xGr = Me.CreateGraphics
            quavitoDrawBackground(xGr)
            quavitoDrawItems(xGr)

        Catch err As Exception
            l_FctTxt = False
        Finally
            If xGr IsNot Nothing Then xGr.Dispose()
        End Try
        Return l_FctTxt
    End Function
    ''' <summary>
    ''' Same flow for a typed item list. No cast can fail here, so False comes only from an
    ''' exception while adding or drawing.
    ''' </summary>
    Public Function QuavitoLoadBtnDta(ByVal DataCol As QuavitoCcNavSelectItems) As Boolean
        Dim l_FctTxt As Boolean = True
        Dim xGr As Graphics = Nothing
        Try
            For Each ItmCrnt As QuavitoCcNavSelectItem In DataCol
                Me.AddItem(ItmCrnt)
            Next
            xGr = Me.CreateGraphics
            quavitoDrawBackground(xGr)
            quavitoDrawItems(xGr)

        Catch err As Exception
            l_FctTxt = False
        Finally
            If xGr IsNot Nothing Then xGr.Dispose()
        End Try
        Return l_FctTxt
    End Function
    ''' <summary>
    ''' Only stores the flag; nothing is repainted, and the flag matters only when MouseUp tests for
    ''' a help click.
    ''' </summary>
    Public Property WithHelpItem As Boolean
        Get
            Return Me._DrawHelpItm
        End Get
        Set(value As Boolean)
            Me._DrawHelpItm = value
        End Set
    End Property
    ''' <summary>
    ''' Overwrites any rectangle the item already has with one placed at the current offset.
    ''' </summary>
    Public Sub AddItem(ByVal SelectItem As QuavitoCcNavSelectItem)

        SelectItem.MyRect = CalcNewRectAngle()
        _BtnCol.Add(SelectItem)

    End Sub
    ''' <summary>
    ''' Failures while building or adding the item are swallowed, so the item is then simply absent.
    ''' </summary>
    Public Sub AddItem(ByVal xTxt As String, ByVal xFctId As Integer)
        Try
            Dim l_Itm As New QuavitoCcNavSelectItem(xTxt, xFctId)
            l_Itm.MyRect = CalcNewRectAngle()
            _BtnCol.Add(l_Itm)
        Catch err As Exception
        End Try

    End Sub
    Public Sub AddItem(ByVal xTxt As String, ByVal xFctId As Integer, ByVal xToolTip As String)
        Try
            Dim l_Itm As New QuavitoCcNavSelectItem(xTxt, xFctId, xToolTip)
            l_Itm.MyRect = CalcNewRectAngle()
            _BtnCol.Add(l_Itm)
        Catch err As Exception
        End Try
    End Sub


    Public Function ContainsItem(ByVal SelectItem As QuavitoCcNavSelectItem) As Boolean
        Return Me._BtnCol.Contains(SelectItem)

    End Function
    Public Property TextAlign() As ContentAlignment
        Get
            Return Me._TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            Me._TextAlign = Value
            ' Invalidating makes the next paint redraw all labels with the new alignment.
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Unlike AddItem, this keeps the item's rectangle as given; the next RecalcRects refits only
    ''' its X and width.
    ''' </summary>
    Public Sub InsertItem(ByVal Index As Integer, ByVal SelectItem As QuavitoCcNavSelectItem)
        Me._BtnCol.Insert(Index, SelectItem)
    End Sub
    ''' <summary>
    ''' Removing and clearing do not repaint; the change shows on the next paint.
    ''' </summary>
    Public Sub RemoveItem(ByVal SelectItem As QuavitoCcNavSelectItem)
        Me._BtnCol.Remove(SelectItem)
    End Sub
    Public Sub RemoveItem(ByVal Index As Integer)
        Me._BtnCol.RemoveAt(Index)
    End Sub
    Public Sub ClearItems()
        Me._BtnCol.Clear()
    End Sub
    ''' <summary>
    ''' Selects the item with the given FctID (the last one if several share it) and records its
    ''' Index as the collection's SelectedIndex. It then deselects and unhovers all others, redraws,
    ''' and raises QuavitoNewSelection, even if the item was already selected. Returns False when no
    ''' item matches or an exception escapes the inner guards.
    ''' </summary>
    Public Function QuavitoSelectFunction(ByVal FctnID As Integer) As Boolean
        Dim L_Rslt As Boolean = False
        Try
            Dim L_Item As QuavitoCcNavSelectItem = Nothing
            For Each CurrentItm As QuavitoCcNavSelectItem In Me._BtnCol
                If CurrentItm.FctID = FctnID Then
                    L_Item = CurrentItm
                End If
            Next

            If Not L_Item Is Nothing Then
                L_Item.IsSelected = True
                Me._BtnCol.SelectedIndex = L_Item.Index
                Try
                    For Each BtnItem As QuavitoCcNavSelectItem In Me._BtnCol
                        ' Compares by Index, so the matched item itself keeps its hover state.
                        If Not BtnItem.Index = L_Item.Index Then
                            BtnItem.IsSelected = False
                            BtnItem.IsHoovered = False
                        End If
                    Next
                Catch err As Exception

                End Try
                Try
                    quavitoDrawItems(Nothing)
                Catch err As Exception

                End Try
                RaiseEvent QuavitoNewSelection(Me, New QuavitoMainSelectEventArgs(L_Item.FctID, L_Item.Text))

                L_Rslt = True
            End If
        Catch err As Exception
            L_Rslt = False
        End Try
        Return L_Rslt
    End Function

    ''' <summary>
    ''' Negative IDs are never searched and give False; otherwise the scan stops at the first match.
    ''' </summary>
    Public Function QuavitoContainsFctnID(ByVal ID As Integer) As Boolean
        Dim l_Rstl As Boolean = False
        If ID > -1 Then
            For Each FctuibItm As QuavitoCcNavSelectItem In Me._BtnCol
                If FctuibItm.FctID = ID Then
                    l_Rstl = True
                    Exit For
                End If
            Next
        End If
        Return l_Rstl
    End Function
#End Region

#Region "Draw routines"
    ''' <summary>
    ''' Besides painting, sets _BtnCol.OffSet to the logo bottom plus a 22 pixel gap, which is where
    ''' the next added item is placed.
    ''' </summary>
    Private Sub quavitoDrawBackground(ByVal Grf As Graphics)

        Try
            Dim lGbr As New LinearGradientBrush(Me.ClientRectangle, _BackColor_Start, _BackColor_End, LinearGradientMode.Vertical)
            Grf.FillRectangle(lGbr, Me.ClientRectangle)
            lGbr.Dispose()


            ' Draw logo
            Dim imgTmp As Image = My.Resources.logo_seite
            ' determine scalefactor
            Dim lFltScl As Single = (Me.ClientSize.Width - 30) / imgTmp.Width
            ' The scale makes the logo span the client width minus 30. Example: a client 230 wide
            ' and an image of 400x100 give scale 0.5, so 200x50. Because 50 exceeds 45, the height
            ' is capped at 45, the scale becomes 0.45 and the width 180. The offset then becomes
            ' 10 + 45 + 22 = 77.
            Dim l_LogoWdtH As Integer = CInt(imgTmp.Width * lFltScl)
            Dim l_LogoHgth As Integer = CInt(imgTmp.Height * lFltScl)
            ' Don't scale with out of bounds
            If l_LogoHgth > cITEM_HEIGTH Then
                l_LogoHgth = cITEM_HEIGTH
                lFltScl = cITEM_HEIGTH / imgTmp.Height
                l_LogoWdtH = CInt(imgTmp.Width * lFltScl)
            End If

            ' Drawn at the left border and 10 pixels from the top; the offset below repeats that
            ' 10.
            Grf.DrawImage(imgTmp, New Rectangle(cITIM_LEFTBORDER, 10, l_LogoWdtH, l_LogoHgth))
            imgTmp.Dispose()
            Me._BtnCol.OffSet = 10 + l_LogoHgth + 22
        Catch err As Exception

        End Try

    End Sub 'quavitoDrawBackground

    ''' <summary>
    ''' Redraws one item: fill, then outline, then label. With Grf Nothing it creates its own
    ''' Graphics, and l_DoDispose is False exactly in that case. Only then is the Graphics disposed
    ''' in Finally, so a caller's Graphics stays usable. Any drawing error is swallowed.
    ''' </summary>
    Private Sub quavitoDrawItem(ByVal Grf As Graphics, ByVal Item As QuavitoCcNavSelectItem)
        Dim l_DoDispose As Boolean = True
        Try
            If Grf Is Nothing Then
                l_DoDispose = False
                Grf = Me.CreateGraphics
            End If

            Dim BrFrontSelect As Drawing.Brush = Nothing
            Dim BrFrontShaddwSelect As Drawing.Brush = Nothing

            ' Get the drawing rectangle
            Dim RctDraw As ccQuavitoDrawRndRect = Me._RctDraw
            RctDraw.RctAngl = Item.MyRect
            RctDraw.Radius = 10
            ' A single item that is both first and last gets the upper-rounded mode, since IsFirst
            ' is tested first.
            If Item.IsFirst Then
                RctDraw.DrawMode = ccQuavitoDrawRndRect.QuavitoDrawMode.MixRoundUpper
            ElseIf Item.IsLast Then
                RctDraw.DrawMode = ccQuavitoDrawRndRect.QuavitoDrawMode.MixRoundLower
            Else
                RctDraw.DrawMode = ccQuavitoDrawRndRect.QuavitoDrawMode.Normal
            End If

            Dim GrBr As Drawing.Brush = Nothing
            ' Selection wins over hover for the fill: a selected item keeps its gradient while
            ' hovered, though its label font below still turns bold.
            If Item.IsSelected Then
                ' currently selected
                GrBr = New LinearGradientBrush(Item.MyRect, _ItmClr_ActiveStart, _ItmClr_ActiveEnd, LinearGradientMode.Vertical)
                BrFrontSelect = New SolidBrush(Color.White)
                BrFrontShaddwSelect = New SolidBrush(_ItmClr_ActiveShdw)
            ElseIf Item.IsHoovered Then
                ' Mouse hoover
                GrBr = New SolidBrush(_ItmClr_HvrEnd)
                BrFrontSelect = New SolidBrush(Color.Black)
                BrFrontShaddwSelect = New SolidBrush(_ItmClr_ActiveShdw)
            Else
                ' nothing
                GrBr = New SolidBrush(Color.White)
                BrFrontSelect = New SolidBrush(Color.Black)
                BrFrontShaddwSelect = New SolidBrush(_ItmClr_ActiveShdw)
            End If
            RctDraw.FillRect(Grf, GrBr)
            GrBr.Dispose()
            Using lPen As New Drawing.Pen(Me._ItmClr_Border, CSng(Me._ItmBorderWidth))
                RctDraw.DrawRect(Grf, lPen)
            End Using
            RctDraw = Nothing

            Dim RectFrontSelect As New Rectangle
            Dim RectFrontShaddwSelect As New Rectangle
            With Item.MyRect
                ' The label area is the item rectangle inset by 5 pixels on each side; for
                ' example, a 190x45 item gives a 180x35 text box.
                RectFrontSelect = New Rectangle(.X + 5, .Y + 5, .Width - 10, .Height - 10)
                RectFrontShaddwSelect = New Rectangle(.X + 5 + Me._ShaddowOffSet, .Y + 5 + Me._ShaddowOffSet, .Width - 10, .Height - 10)
            End With

            Dim LFnt As Font = Nothing
            If Item.IsHoovered Then
                LFnt = New Font("Arial", cITEM_FONTSIZE, FontStyle.Bold)
            Else
                LFnt = New Font("Arial", cITEM_FONTSIZE, FontStyle.Regular)
            End If


            Dim strgFrmt As StringFormat = Me._DrwHelp.GetFormatClass(Me._TextAlign)
            Grf.DrawString(Item.Text, LFnt, BrFrontSelect, RectFrontSelect, strgFrmt)
            LFnt.Dispose()
            BrFrontSelect.Dispose()
            BrFrontShaddwSelect.Dispose()

        Catch err As Exception

        Finally
            If Not l_DoDispose Then
                If Grf IsNot Nothing Then
                    Grf.Dispose()
                End If
            End If
        End Try
    End Sub

#End Region

#Region "Control event handlers"

    ''' <summary>
    ''' Clears hover on every hovered item and redraws it, then marks and redraws the item under the
    ''' cursor, if there is one. An item that was already hovered is therefore drawn twice.
    ''' </summary>
    Private Sub ccQuavitoSideBar_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        Dim Selected As QuavitoCcNavSelectItem = Me._BtnCol.GetItemAtLocation(e.X, e.Y)
        Dim grf As Graphics = Me.CreateGraphics
        For Each Itm As QuavitoCcNavSelectItem In Me._BtnCol
            If Itm.IsHoovered Then
                Itm.IsHoovered = False
                quavitoDrawItem(grf, Itm)
            End If
        Next
        If Selected IsNot Nothing Then
            Selected.IsHoovered = True
            quavitoDrawItem(grf, Selected)
        End If
        grf.Dispose()

    End Sub

    ''' <summary>
    ''' A help click raises QuavitoHelpNeeded and then still goes through selection. Every selected
    ''' item is first deselected and redrawn. If the click hit no item, nothing stays selected and
    ''' no selection event is raised. Clicking the selected item reselects it and raises the event
    ''' again.
    ''' </summary>
    Private Sub ccQuavitoSideBar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        ' And evaluates both operands; the event needs the point inside _RectHlpItm and the help
        ' flag set.
        If Me._RectHlpItm.Contains(e.Location) And Me._DrawHelpItm Then
            RaiseEvent QuavitoHelpNeeded(Me, New System.EventArgs)
        End If
        Dim Selected As QuavitoCcNavSelectItem = Me._BtnCol.GetItemAtLocation(e.X, e.Y)

        Dim grf As Graphics = Me.CreateGraphics
        For Each Itm As QuavitoCcNavSelectItem In _BtnCol
            If Itm.IsSelected Then
                Itm.IsSelected = False
                Itm.IsHoovered = False
                quavitoDrawItem(grf, Itm)
            End If
        Next

        If Selected IsNot Nothing Then
            Selected.IsSelected = True
            quavitoDrawItem(grf, Selected)
            RaiseEvent QuavitoNewSelection(Me, New QuavitoMainSelectEventArgs(Selected.FctID, Selected.Text))
        End If
        grf.Dispose()

    End Sub
#End Region

#Region "Private functions"

    ''' <summary>
    ''' Builds a rectangle at X 12 and Y equal to the current _BtnCol.OffSet, as wide as the client
    ''' area minus 40 and 45 high; RecalcRects later moves X to 20. If building fails, the function
    ''' ends without Return and yields an empty Rectangle.
    ''' </summary>
    Private Function CalcNewRectAngle() As Rectangle

        Try
            Dim l_newRcWdtH As Integer = Me.ClientSize.Width - (cITIM_LEFTBORDER + cITIM_RIGHTBORDER)
            Dim NewRect As New Rectangle(cITEM_DIST, Me._BtnCol.OffSet, l_newRcWdtH, cITEM_HEIGTH)
            Return NewRect

        Catch err As Exception

        End Try
    End Function
    ''' <summary>
    ''' Keeps each item's Y and height but resets X to the left border and width to the client width
    ''' minus both borders. For example, a client width of 230 gives X 20 and width 190.
    ''' </summary>
    Private Sub RecalcRects()
        For R = 0 To Me._BtnCol.Count - 1
            Dim NewRct As Rectangle = Me._BtnCol(R).MyRect
            Dim RectAngle As New Rectangle(cITIM_LEFTBORDER, NewRct.Y, Me.ClientSize.Width - cITIM_LEFTBORDER - cITIM_RIGHTBORDER, NewRct.Height)
            Me._BtnCol(R).MyRect = RectAngle
        Next
    End Sub
#End Region

End Class
