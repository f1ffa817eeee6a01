' Draws a horizontal row of selectable tab items above a full-width caption strip, and turns mouse
' input and API calls into selection changes. The items live in _BtnCol, which also holds the
' selected and hovered indices. Selection and hover changes made here only set those indices. The
' collection's HoveredChanged and SelectionChanged events, handled at the end, then repaint the
' affected items and raise QuavitoNewSelection with the new item's function ID and text. Items are
' addressed either by index or by function ID, and ID lookups return -1 when nothing matches. Full
' repaints go through OnPaint, which draws the background, caption and items in that order, while
' single-item repaints use a temporary Graphics from CreateGraphics.
Partial Public Class ccQuavitoTabBar
    'Ein TabControl, welches als solches nicht flexibel genu ist.
    'Dieses control besitzt Datenstrukturen, welche nur durch
    'Funktionen verändert werden können. Eine Abhängingkeit der
    'Darstellung in Bezug auf die Chipgröße ist ebenfabbls gegeben.
    'Aus diesem Grund, und um von nun an selbst Hand darüber zu haben
    'habe ich mich dazu entschlossen das Tab control selbst zu machen
    'Item Grössen

    Const cITEM_HEIGTH As Integer = 30
    Const cITEM_WIDTH As Integer = 130
    'Abstand zwischen den Objekten
    Const cITEM_DIST As Integer = 12

    ''' <summary>
    ''' Height of the caption strip along the bottom edge; Resize places it at ClientSize.Height -
    ''' 25.
    ''' </summary>
    Const cLABEL_HEIGTH As Integer = 25
    'Border Einstellungen
    Const cITEM_UPPERBORDER As Integer = 15
    Const cITEM_LOWERBORDER As Integer = 0
    Const cITIM_LEFTBORDER As Integer = 0
    Const cITIM_RIGHTBORDER As Integer = 0

    Const cITEM_FONTSIZE As Integer = 11


    Dim _IsInternal As Boolean
    Dim _ItemWidth As Integer

    ''' <summary>
    ''' _BtnCol owns the items together with the selected and hovered indices; WithEvents lets the
    ''' handlers at the end of the class react when either index changes.
    ''' </summary>
    Private WithEvents _BtnCol As New QuavitoCcNavSelectItems With {.IsSideBar = False, .ItemDistance = cITEM_DIST}
    Dim _RectLbl As Rectangle
    ''' <summary>
    ''' One shared rounded-rectangle drawer for all items; quavitoPaintItem sets its rectangle, mode
    ''' and border width on every call because drawing the selection stripe changes them.
    ''' </summary>
    Dim _RctDraw As New ccQuavitoDrawRndRect
    ''' <summary>
    ''' _DrawBase is used only for the StringFormat of the centred item text and the left-aligned
    ''' caption text.
    ''' </summary>
    Dim _DrawBase As New quavitoCciItemDraw

    Public Event QuavitoNewSelection As QuavitoMainSelectEventHandler

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The background fill covers the whole client rectangle, so it must come first; the label
        ' and the items are drawn on top of it.
        quavitoPaintBackground(e.Graphics)
        quavitoPaintLabel(e.Graphics)
        quavitoPaintItems(e.Graphics)
    End Sub

    Private Sub ccQuavitoTabBar_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Hit-testing is left to the collection, and clicks on empty space or on a disabled item
        ' change nothing. Repainting and the QuavitoNewSelection event come from
        ' _BtnCol_SelectionChanged, not from here.
        Dim itm As QuavitoCcNavSelectItem = _BtnCol.GetItemAtLocation(e.X, e.Y)
        If itm IsNot Nothing Then
            If itm.IsEnabled Then
                _BtnCol.SelectedIndex = itm.Index
            End If
        End If
    End Sub

    Private Sub ccQuavitoTabBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' An index of -1 means no item is hovered.
        _BtnCol.HoveredIndex = -1
    End Sub

    Private Sub ccQuavitoTabBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Moving onto empty space or onto a disabled item leaves HoveredIndex unchanged; only
        ' MouseLeave clears it.
        Dim itm As QuavitoCcNavSelectItem = _BtnCol.GetItemAtLocation(e.X, e.Y)
        If itm IsNot Nothing Then
            If itm.IsEnabled Then
                _BtnCol.HoveredIndex = itm.Index
            End If
        End If
    End Sub

    ''' <summary>The label with the text lies below the items, over the whole width.</summary>
    Private Sub ccQuavitoTabBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Example: a 600 x 80 client area gives the strip (0, 55, 600, 25); items at Y 15 with
        ' height 30 end at 45, which leaves a 10-pixel gap above the strip.
        _RectLbl = New Rectangle(0, ClientSize.Height - cLABEL_HEIGTH, ClientSize.Width, cLABEL_HEIGTH)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Shown in the designer and serialized because the caption strip displays this text.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            ' Refresh repaints at once, so the caption strip shows the new text immediately.
            Refresh()

        End Set
    End Property
    Public Property ItemWidth() As Integer
        Get
            Return _ItemWidth
        End Get
        Set(ByVal value As Integer)
            ' Widths below 50 are raised to 50, so 40 becomes 50; a value equal to the current
            ' width does nothing.
            If value < 50 Then
                value = 50
            End If
            If value <> _ItemWidth Then
                _ItemWidth = value
                ' Only the width of each existing item changes; X, Y and height stay as they were,
                ' and RecalcData runs only after every rectangle carries the new width.
                For Each itm As QuavitoCcNavSelectItem In _BtnCol
                    Dim rct As Rectangle = itm.MyRect
                    itm.MyRect = New Rectangle(rct.X, rct.Y, _ItemWidth, rct.Height)
                Next
                _BtnCol.RecalcData()
                Invalidate()
            End If
        End Set
    End Property

    Public Function QuavitoLoadBtnDta(ByVal DataCol As Collection) As Boolean
        Dim RetValue As Boolean = True
        ' Grf stays Nothing until CreateGraphics succeeds, so Finally disposes only a Graphics
        ' that was actually created.
        Dim Grf As Graphics = Nothing
        Try
            ' Every element must be a QuavitoCcNavSelectItem. A wrong element ends the load with
            ' False, and items added before it stay in the bar.
            For Each itm As QuavitoCcNavSelectItem In DataCol
                AddItem(itm)
            Next

            ' Paints straight onto the control instead of invalidating it; the caption strip is
            ' not drawn here.
            Grf = CreateGraphics()
            quavitoPaintBackground(Grf)
            quavitoPaintItems(Grf)

        Catch ex As Exception
            RetValue = False
        Finally
            If Grf IsNot Nothing Then Grf.Dispose()
        End Try
        Return RetValue
    End Function
    Public Function QuavitoLoadBtnDta(ByVal DataCol As QuavitoCcNavSelectItems) As Boolean
        Dim RetValue As Boolean = True
        Dim Grf As Graphics = Nothing
        Try
            ' Works like the Collection overload; AddItem replaces each item's MyRect.
            For Each itm As QuavitoCcNavSelectItem In DataCol
                AddItem(itm)
            Next

            Grf = CreateGraphics()
            quavitoPaintBackground(Grf)
            quavitoPaintItems(Grf)

        Catch ex As Exception
            RetValue = False
        Finally
            If Grf IsNot Nothing Then Grf.Dispose()
        End Try
        Return RetValue
    End Function
    Public Sub AddItem(ByVal SelectItem As QuavitoCcNavSelectItem)
        ' Any rectangle the caller set is overwritten, so every added item starts with the same
        ' rectangle from CalcNewRectAngle. No repaint is requested here.
        SelectItem.MyRect = CalcNewRectAngle()
        _BtnCol.Add(SelectItem)
    End Sub
    ''' <summary>
    ''' Adds a tab whose function ID is its position (1-based), continuing the numbering of the
    ''' tabs added before it.
    ''' </summary>
    Public Sub AddItem(ByVal xTxt As String)
        AddItem(xTxt, _BtnCol.Count + 1)
    End Sub
    Public Sub AddItem(ByVal xTxt As String, ByVal xFctId As Integer)
        Try
            ' Exceptions from creating or adding the item are swallowed, so a failed add is
            ' silent.
            Dim tmp As New QuavitoCcNavSelectItem(xTxt, xFctId)
            tmp.MyRect = CalcNewRectAngle()
            _BtnCol.Add(tmp)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub AddItem(ByVal xTxt As String, ByVal xFctId As Integer, ByVal xToolTip As String)
        Try
            ' Works like the two-argument overload and also passes a tooltip to the item.
            Dim tmp As New QuavitoCcNavSelectItem(xTxt, xFctId, xToolTip)
            tmp.MyRect = CalcNewRectAngle()
            _BtnCol.Add(tmp)
        Catch ex As Exception

        End Try
    End Sub
    Public Function ContainsItem(ByVal SelectItem As QuavitoCcNavSelectItem) As Boolean
        Return _BtnCol.Contains(SelectItem)
    End Function
    Public Sub InsertItem(ByVal Index As Integer, ByVal SelectItem As QuavitoCcNavSelectItem)
        ' Unlike AddItem, this keeps the item's MyRect exactly as the caller set it.
        _BtnCol.Insert(Index, SelectItem)
    End Sub
    Public Sub RemoveItem(ByVal SelectItem As QuavitoCcNavSelectItem)
        _BtnCol.Remove(SelectItem)
    End Sub
    Public Sub RemoveItem(ByVal Index As Integer)
        _BtnCol.RemoveAt(Index)
    End Sub
    Public Sub ClearItems()
        _BtnCol.Clear()
    End Sub
    Public Overloads Function QuavitoSelectFunction(ByVal FctnID As Integer) As Boolean
        Dim RetValue As Boolean = False
        Try
            ' If FctnID matches no item, ToSelectIndex is -1 and the current selection is cleared.
            ' For example, selected index 2 and ID 99 give SelectedIndex -1 and False. An ID that
            ' is already selected returns True without touching SelectedIndex.
            Dim SelectedIndex As Integer = _BtnCol.SelectedIndex
            Dim ToSelectIndex As Integer = QuavitoIndexOfFctnID(FctnID)
            If SelectedIndex <> ToSelectIndex Then
                _BtnCol.SelectedIndex = ToSelectIndex
            End If
            RetValue = ToSelectIndex <> -1
        Catch ex As Exception
            RetValue = False
        End Try
        Return RetValue
    End Function
    Public Function QuavitoContainsFctnID(ByVal ID As Integer) As Boolean
        Dim RetValue As Boolean = False
        ' Negative IDs never match, so -1 used as a no-ID marker is never found.
        If ID > -1 Then
            For Each itm As QuavitoCcNavSelectItem In _BtnCol
                If itm.FctID = ID Then
                    RetValue = True
                    Exit For
                End If
            Next
        End If
        Return RetValue
    End Function
    Public Function QuavitoIndexOfFctnID(ByVal ID As Integer) As Integer
        Dim RetValue As Integer = -1
        If ID > -1 Then
            ' Returns the Index of the first item with this ID, not its loop position; later
            ' duplicates are never reached.
            For Each itm As QuavitoCcNavSelectItem In _BtnCol
                If itm.FctID = ID Then
                    RetValue = itm.Index
                    Exit For
                End If
            Next
        End If
        Return RetValue
    End Function

    Public Function QuavitoCurrentFunctionID() As Integer
        Try
            ' Assigning to the function name sets the return value, so with no selection the
            ' result stays -1.
            QuavitoCurrentFunctionID = -1
            If _BtnCol.SelectedItem IsNot Nothing Then
                QuavitoCurrentFunctionID = _BtnCol.SelectedItem.FctID
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
    Public Function QuavitoSetToFunctionID(ByVal FunctionID As Integer) As Boolean
        Try
            ' Assigns even when the index is unchanged, and an unknown ID clears the selection;
            ' the result is read back from the collection.
            _BtnCol.SelectedIndex = QuavitoIndexOfFctnID(FunctionID)
            Return _BtnCol.SelectedIndex <> -1
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Sub QuavitoNext()
        ' Wraps around without skipping disabled or hidden items. With 4 items, index 3 goes to 0,
        ' and -1 (no selection) also goes to 0.
        If _BtnCol.SelectedIndex < _BtnCol.Count - 1 Then
            _BtnCol.SelectedIndex += 1
        Else
            _BtnCol.SelectedIndex = 0
        End If
    End Sub
    Public Sub QuavitoPrevios()
        ' Index 0 or -1 wraps to the last item, Count - 1; with 4 items, 0 becomes 3.
        If _BtnCol.SelectedIndex > 0 Then
            _BtnCol.SelectedIndex -= 1
        Else
            _BtnCol.SelectedIndex = _BtnCol.Count - 1
        End If

    End Sub
    Overloads Public Sub QuavitoEnable(ByVal FctnNbrs As Integer())
        Dim i As Integer = -1
        ' Unknown and negative IDs are skipped, and one Invalidate repaints after all the changes.
        For Each Nbr As Integer In FctnNbrs
            i = QuavitoIndexOfFctnID(Nbr)
            If i > -1 Then _BtnCol(i).IsEnabled = True
        Next
        Invalidate()
    End Sub
    Overloads Public Sub QuavitoEnable(ByVal FctnNbrs As String)
        Try
            ' Splits on semicolons, and parts that do not parse become -1, which the lookup
            ' rejects. For example, "3;x; 7" gives {3, -1, 7} because Integer.TryParse accepts
            ' surrounding spaces, so IDs 3 and 7 are enabled. An empty string gives a single part
            ' of -1 and changes nothing. A Nothing string throws here, and the exception is
            ' swallowed.
            Dim tmp() As String = FctnNbrs.Split(";".ToCharArray)
            Dim NbrCol(tmp.GetUpperBound(0)) As Integer
            For i As Integer = NbrCol.GetLowerBound(0) To NbrCol.GetUpperBound(0)
                If Integer.TryParse(tmp(i), NbrCol(i)) = False Then NbrCol(i) = -1

            Next
            QuavitoEnable(NbrCol)
        Catch ex As Exception

        End Try
    End Sub
    Overloads Public Sub QuavitoDisable(ByVal FctnNbrs As Integer())
        Dim i As Integer = -1
        For Each Nbr As Integer In FctnNbrs
            i = QuavitoIndexOfFctnID(Nbr)
            ' Disabling the selected item does not change the selection: it still paints as
            ' selected, but clicks and hover no longer reach it.
            If i > -1 Then _BtnCol(i).IsEnabled = False
        Next
        Invalidate()

    End Sub
    Overloads Public Sub QuavitoDisable(ByVal FctnNbrs As String)
        Try
            ' Uses the same parsing and error handling as the string overload of QuavitoEnable.
            Dim tmp() As String = FctnNbrs.Split(";".ToCharArray)
            Dim NbrCol(tmp.GetUpperBound(0)) As Integer
            For i As Integer = NbrCol.GetLowerBound(0) To NbrCol.GetUpperBound(0)
                If Integer.TryParse(tmp(i), NbrCol(i)) = False Then NbrCol(i) = -1

            Next
            QuavitoDisable(NbrCol)
        Catch ex As Exception

        End Try

    End Sub
    Overloads Public Sub QuavitoSetVisible(ByVal FctnNbrs As Integer())
        Dim i As Integer = -1
        For Each Nbr As Integer In FctnNbrs
            i = QuavitoIndexOfFctnID(Nbr)
            ' IsVisble only affects drawing; the mouse handlers and the navigation methods in this
            ' class do not check it.
            If i > -1 Then _BtnCol(i).IsVisble = True
        Next
        Invalidate()

    End Sub
    Overloads Public Sub QuavitoSetVisible(ByVal FctnNbrs As String)

        Try
            Dim tmp() As String = FctnNbrs.Split(";".ToCharArray)
            Dim NbrCol(tmp.GetUpperBound(0)) As Integer
            For i As Integer = NbrCol.GetLowerBound(0) To NbrCol.GetUpperBound(0)
                If Integer.TryParse(tmp(i), NbrCol(i)) = False Then NbrCol(i) = -1

            Next
            QuavitoSetVisible(NbrCol)
        Catch ex As Exception

        End Try
    End Sub
    Overloads Public Sub QuavitoSetUnVisible(ByVal FctnNbrs As Integer())
        Dim i As Integer = -1
        For Each Nbr As Integer In FctnNbrs
            i = QuavitoIndexOfFctnID(Nbr)
            ' Hidden items keep their index and function ID, so lookups and QuavitoNext still
            ' reach them.
            If i > -1 Then _BtnCol(i).IsVisble = False
        Next
        Invalidate()

    End Sub
    Overloads Public Sub QuavitoSetUnVisible(ByVal FctnNbrs As String)
        Try
            Dim tmp() As String = FctnNbrs.Split(";".ToCharArray)
            Dim NbrCol(tmp.GetUpperBound(0)) As Integer
            For i As Integer = NbrCol.GetLowerBound(0) To NbrCol.GetUpperBound(0)
                If Integer.TryParse(tmp(i), NbrCol(i)) = False Then NbrCol(i) = -1
            Next
            QuavitoSetUnVisible(NbrCol)

        Catch ex As Exception
        End Try
    End Sub
    Public Function QuavitoFctnIsEnable(ByVal FctnID As Integer) As Boolean
        Try
            ' For an unknown ID the lookup yields -1, which goes straight to the indexer; any
            ' exception that follows is returned as False.
            Return _BtnCol(QuavitoIndexOfFctnID(FctnID)).IsEnabled
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub quavitoPaintBackground(ByVal Grf As Graphics)
        Try
            ' Fills with the parent's BackColor, not the control's own colour; with no parent the
            ' exception is caught and nothing is filled.
            Dim BrshBg As New SolidBrush(Parent.BackColor)
            Grf.FillRectangle(BrshBg, Me.ClientRectangle)
            BrshBg.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub quavitoPaintItem(ByVal Grf As Graphics, ByVal Item As QuavitoCcNavSelectItem)
        ' IsInternal stays True when the caller owns the Graphics; a Graphics created here for a
        ' Nothing argument is disposed in Finally.
        Dim IsInternal As Boolean = True
        Try
            ' Hidden items draw nothing, not even background, so their area keeps whatever was
            ' painted there before.
            If Not Item.IsVisble Then Exit Sub
            If Grf Is Nothing Then
                IsInternal = False
                Grf = CreateGraphics()
            End If
            Dim brshFont As Brush = Nothing
            Dim brshBtn As Brush = Nothing
            With _RctDraw
                .RctAngl = Item.MyRect
                .Radius = 10
                .DrawMode = ccQuavitoDrawRndRect.QuavitoDrawMode.MixRoundUpper
                .BorderWidth = 2
                .BorderColor = quavitoGuiColors.CtrlBorder

                Dim mode As Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.Vertical
                Dim StopStripe As Rectangle
                Dim BrshFillBtn As Brush = Nothing
                ' Selected takes precedence over disabled, so a selected item is always drawn with
                ' the active colours.
                If Item.IsSelected Then
                    BrshFillBtn = New Drawing2D.LinearGradientBrush(Item.MyRect, quavitoGuiColors.CtrlActiveStart, quavitoGuiColors.CtrlActiveEnd, mode)
                    brshFont = New SolidBrush(quavitoGuiColors.CtrlFontActive)
                    ' A 4-pixel stripe straddles the bottom edge, so for MyRect (0, 15, 130, 30)
                    ' it is (2, 43, 126, 4). Unselected items leave StopStripe empty with width 0,
                    ' which skips the stripe step below.
                    StopStripe = New Rectangle(Item.MyRect.X + 2, Item.MyRect.Bottom - 2, Item.MyRect.Width - 4, 4)
                Else
                    If Item.IsEnabled Then
                        BrshFillBtn = New Drawing2D.LinearGradientBrush(Item.MyRect, quavitoGuiColors.CtrlNormalStart, quavitoGuiColors.CtrlNormalEnd, mode)
                    Else
                        BrshFillBtn = New Drawing2D.LinearGradientBrush(Item.MyRect, quavitoGuiColors.CtrlDisabledStart, quavitoGuiColors.CtrlDisabledEnd, mode)
                    End If
                    brshFont = New SolidBrush(quavitoGuiColors.CtrlFontNormal)
                End If
                .FillRect(Grf, BrshFillBtn)
                BrshFillBtn.Dispose()
                Using PenBorder As New Pen(quavitoGuiColors.CtrlBorder, 2)
                    .DrawRect(Grf, PenBorder)
                End Using

                If StopStripe.Width > 0 Then
                    .RctAngl = StopStripe
                    .DrawMode = ccQuavitoDrawRndRect.QuavitoDrawMode.Normal
                    .BorderWidth = 0
                    Using BrshStripe As New SolidBrush(quavitoGuiColors.CtrlActiveEnd)
                        .FillRect(Grf, BrshStripe)
                    End Using
                End If
            End With
            Dim FillRct As New Rectangle
            Dim BordRct As New Rectangle
            ' The text area is inset 5 pixels left and right and 3 pixels top and bottom, so (0,
            ' 15, 130, 30) gives (5, 18, 120, 24).
            FillRct = New Rectangle(Item.MyRect.X + 5, Item.MyRect.Y + 3, Item.MyRect.Width - 10, Item.MyRect.Height - 6)

            Dim TxtFont As Font = Nothing
            ' Hovered items get bold text; both fonts derive from the control's Font and are
            ' disposed after drawing.
            If Item.IsHoovered Then TxtFont = New Font(Font, FontStyle.Bold) Else TxtFont = New Font(Font, FontStyle.Regular)

            Dim myStringFormat As StringFormat = _DrawBase.GetFormatClass(ContentAlignment.MiddleCenter)
            Grf.DrawString(Item.Text, TxtFont, brshFont, FillRct, myStringFormat)
            TxtFont.Dispose()
            brshFont.Dispose()

            If brshBtn IsNot Nothing Then
                Try
                    brshBtn.Dispose()
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception

        Finally
            ' Only a Graphics created in this method is disposed; one passed in belongs to the
            ' caller.
            If Not IsInternal Then
                If Grf IsNot Nothing Then Grf.Dispose()
            End If
        End Try


    End Sub

    Private Sub quavitoPaintLabel(ByVal Grf As Graphics)
        Dim IsInternal As Boolean = True
        Dim brshFont As Brush = Nothing
        Dim brshBtn As Brush = Nothing

        Try
            If Grf Is Nothing Then
                IsInternal = False
                Grf = CreateGraphics()
            End If

            brshFont = New SolidBrush(quavitoGuiColors.CtrlFontActive)
            ' The strip is filled with the same colour as the selected item's stripe.
            brshBtn = New SolidBrush(quavitoGuiColors.CtrlActiveEnd)
            Grf.FillRectangle(brshBtn, _RectLbl)
            Using PenBorder As New Pen(quavitoGuiColors.CtrlBorder, 2)
                Grf.DrawRectangle(PenBorder, _RectLbl)
            End Using
            Dim FillRct As Rectangle
            ' The text is inset by cITEM_UPPERBORDER (15) on the left and 2 pixels top and bottom,
            ' so strip (0, 55, 600, 25) gives (15, 57, 585, 21).
            FillRct = New Rectangle(_RectLbl.X + cITEM_UPPERBORDER, _RectLbl.Y + 2, _RectLbl.Width - cITEM_UPPERBORDER, _RectLbl.Height - 4)

            Dim myStringFormat As StringFormat = _DrawBase.GetFormatClass(ContentAlignment.MiddleLeft)
            ' Draws MyBase.Text, which the Text property refreshes on every change.
            Grf.DrawString(MyBase.Text, Font, brshFont, FillRct, myStringFormat)

        Catch ex As Exception

        Finally
            Try
                If Not IsInternal Then
                    If Grf IsNot Nothing Then Grf.Dispose()
                End If
                If brshFont IsNot Nothing Then brshFont.Dispose()
                If brshBtn IsNot Nothing Then brshBtn.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub
    Private Sub quavitoPaintItems(ByVal Grf As Graphics)
        Dim IsInternal As Boolean = True
        Try
            If Grf Is Nothing Then
                IsInternal = False
                Grf = CreateGraphics()
            End If
            ' Paints in index order; quavitoPaintItem swallows its own exceptions, so one failing
            ' item does not stop the rest.
            For i As Integer = 0 To _BtnCol.Count - 1
                quavitoPaintItem(Grf, _BtnCol(i))
            Next
        Catch ex As Exception

        Finally
            Try
                If Not IsInternal Then
                    If Grf IsNot Nothing Then Grf.Dispose()
                End If
            Catch ex As Exception

            End Try
        End Try

    End Sub
    Private Function CalcNewRectAngle() As Rectangle
        Try
            ' Every item gets the same rectangle: X 0, Y 15, height 30 and _ItemWidth, which is 0
            ' until ItemWidth is first set and at least 50 after that.
            CalcNewRectAngle = New Rectangle(0, cITEM_UPPERBORDER, _ItemWidth, cITEM_HEIGTH)

        Catch ex As Exception
            Return New Rectangle
        End Try
    End Function

    Private Sub _BtnCol_HoveredChanged(ByVal Sender As Object, ByVal e As QuavitoCcNavMarkEventArgs) Handles _BtnCol.HoveredChanged
        ' Repaints only the two affected items instead of invalidating the whole control. The old
        ' hovered item goes first so it returns to regular text, then the new one, and each item's
        ' fill covers its previous text.
        Dim Grf As Graphics = CreateGraphics()
        Dim itm As QuavitoCcNavSelectItem = _BtnCol(e.OldIDX)
        If itm IsNot Nothing Then
            quavitoPaintItem(Grf, itm)
        End If
        itm = _BtnCol.HoveredItem
        If itm IsNot Nothing Then
            quavitoPaintItem(Grf, itm)
        End If
        Grf.Dispose()
    End Sub
    Private Sub _BtnCol_SelectionChanged(ByVal Sender As Object, ByVal e As QuavitoCcNavMarkEventArgs) Handles _BtnCol.SelectionChanged
        Dim Grf As Graphics = CreateGraphics()
        Dim itm As QuavitoCcNavSelectItem = _BtnCol(e.OldIDX)
        If itm IsNot Nothing Then
            quavitoPaintItem(Grf, itm)
        End If
        itm = _BtnCol.SelectedItem
        If itm IsNot Nothing Then
            quavitoPaintItem(Grf, itm)
            ' Raised only when a new item is selected; clearing the selection repaints the old
            ' item but raises nothing.
            RaiseEvent QuavitoNewSelection(Me, New QuavitoMainSelectEventArgs(itm.FctID, itm.Text))
        End If
        Grf.Dispose()
    End Sub


End Class
