' Draws and drives an owner-drawn list control that paints a title, column headers, data rows and
' footers into separate rectangles, delegating the painting to a drawing helper and using a
' scrollbar whose value is the index of the first shown row. The full row set lives in _Data,
' while _DisplData (the same list, or a filtered copy) drives painting, selection, hover, search
' and hit testing. Mouse and keyboard handlers turn clicks and keys into selection changes, check
' toggles and public events. The _IsInternal flag stops the scrollbar and row-list change handlers
' from redrawing while a handler does its own drawing. Editing places a hidden edit box over a
' cell's drawn rectangle, and pressing Enter writes the value back and moves on to the next
' editable cell.
Imports System.Drawing.Font
Imports System.Drawing.Color
Imports System.Drawing.Point
Imports System.Drawing.FontStyle

Partial Public Class ccQuavitoList
    Inherits Control

#Region " Class variables and Properties "

    ''' <summary>
    ''' Drawing helper that holds the ImageList and renders the title, header and footer lines and
    ''' the data rows. The Draw* methods below pass it the band rectangles, fonts, column spacing
    ''' and scroll position computed here.
    ''' </summary>
    Private _drwHlp As New quavitoCciItemDraw
    ''' <summary>
    ''' While True, the scrollbar and row-list change handlers skip their redraw. Every routine that
    ''' sets it clears it again in a Finally block, so an exception cannot leave redraws switched
    ''' off. DrawList and HandleHoverAction also reset it to False on exit, whatever the caller had
    ''' set.
    ''' </summary>
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Set by KeyDown for navigation, Space and Enter so that the KeyPress that follows is
    ''' swallowed. Otherwise that KeyPress would start an incremental search. KeyPress clears the
    ''' flag again after one use.
    ''' </summary>
    Private _KeyHandled As Boolean = False
    ''' <summary>
    ''' Row height in pixels. GetLineAtPoint turns a Y offset into a row index with (Y - data top) \
    ''' this value, so it must stay above zero. IsCheckClick also uses it to size the check-box hit
    ''' area.
    ''' </summary>
    Private _ItemHeight As Integer = 20
    Private _UseTitle As Boolean = True
    Private _UseHeaders As Boolean = True
    Private _UseFooter As Boolean = True
    ''' <summary>
    ''' When True, Enter on a selected row raises QuavitoRowDoubleClicked. When False, it raises
    ''' QuavitoRowClicked instead.
    ''' </summary>
    Private _EnterIsDblClick As Boolean = True
    ''' <summary>
    ''' Chooses where TextBoxEditRoutine goes after a commit. True moves to the next editable column
    ''' of the same row and wraps to the next row. False moves down to the same column of the next
    ''' row.
    ''' </summary>
    Private _EditPerRow As Boolean = True
    ''' <summary>
    ''' Master switch for in-place editing. The click handler, both LocateTextBox overloads and
    ''' TextBoxEditRoutine all test it before touching an edit box.
    ''' </summary>
    Private _CanEdit As Boolean = True
    Private _AddNewRows As Boolean = False
    ''' <summary>
    ''' Set by the mouse click and double-click handlers before they focus the control. The GotFocus
    ''' handler clears it.
    ''' </summary>
    Private _IsMouseClick As Boolean = False

    ''' <summary>
    ''' Row and item the visible edit box is bound to. A click or LocateTextBox sets them.
    ''' TextBoxEditRoutine writes the edited value into the item and uses the row's Index to find
    ''' the next row to edit.
    ''' </summary>
    Private _CrntEdtRow As QuavitoCcListRow
    Private _CrntEdtItm As QuavitoCcListItem

    Private _CrntRowRct As Rectangle
    Private _CrntImtRct As Rectangle


    'Rectangles to draw the different list elements

    Private _RectTitle As Rectangle
    Private _RectFooter As Rectangle
    Private _RectHeader As Rectangle
    ''' <summary>
    ''' Only points inside this rectangle map to rows and data columns. GetLineAtPoint and
    ''' GetColumnAtPoint test Contains first and return Nothing for anything outside it.
    ''' </summary>
    Private _RectData As Rectangle

    ''' <summary>
    ''' Horizontal padding inside each column. Cell text, the header sort image and the check-box
    ''' hit area all start at Column.Start plus this value. The setter clamps negative input to 0
    ''' and does not redraw.
    ''' </summary>
    Private _ColumnSpace As Integer = 15

    ''' <summary>
    ''' Fonts for the footer, header and data bands. The property setters replace Nothing with a
    ''' font derived from the control's Font, so none of them is Nothing after a property
    ''' assignment.
    ''' </summary>
    Private _FntFooter As New System.Drawing.Font("Arial", 10, FontStyle.Bold)
    Private _FntHeader As New System.Drawing.Font("Arial", 10, FontStyle.Bold)
    Private _FntData As New System.Drawing.Font("Arial", 10, FontStyle.Regular)

    ''' <summary>
    ''' Row last marked as hovered. It is passed ByRef into HandleHoverAction, so a mouse move that
    ''' stays on the same row changes nothing and triggers no redraw.
    ''' </summary>
    Private _oldLine As QuavitoCcListRow = Nothing

    ''' <summary>
    ''' Column definitions used for header drawing and all column hit testing. The constructor hands
    ''' this same collection to _Data.Columns. InternRows replaces it with the columns of a new data
    ''' set and leaves _Footers untouched.
    ''' </summary>
    Protected Friend _Headers As New QuavitoCcListColumns
    Protected Friend _Footers As New QuavitoCcListColumns

    ''' <summary>
    ''' Column that typed characters are matched against in KeyPress. While it is Nothing, typing
    ''' does not search.
    ''' </summary>
    Private _SearchHeader As QuavitoCcListColumn
    Private _SearchSens As Boolean = False
    Private _SearchWrap As Boolean = True

    Private _WithHover As Boolean = True

    ''' <summary>
    ''' Full row set, returned by Rows and InternRows.
    ''' </summary>
    Protected Friend _Data As New QuavitoCcListRows
    ''' <summary>
    ''' Starts as the same object as _Data and is replaced by a filtered list in Filter. Because it
    ''' is declared WithEvents, assigning a new list moves the HooveredChanged and SelectionChanged
    ''' handlers to the new instance.
    ''' </summary>
    Protected Friend WithEvents _DisplData As QuavitoCcListRows = _Data
    Private _ShownItemCount As Integer = 0

    ''' <summary>
    ''' QuavitoMarkingChanged is raised from two places: directly by the mouse click path, and by
    ''' the SelectionChanged handler for selection changes made while _IsInternal is False.
    ''' </summary>
    Public Event QuavitoMarkingChanged As QuavitoCcListRowEventHandler
    Public Event QuavitoRowClicked As QuavitoCcListRowEventHandler
    Public Event QuavitoRowDoubleClicked As QuavitoCcListRowEventHandler
    Public Event QuavitoRowCheckedChanged As QuavitoCcListRowEventHandler
    Public Event QuavitoHeaderClicked As QuavitoCcListHeaderEventHandler
    Public Event QuavitoHeaderDoubleClicked As QuavitoCcListHeaderEventHandler
    Public Event QuavitoFooterClicked As QuavitoCcListFooterEventHandler
    Public Event QuavitoFooterDoubleClicked As QuavitoCcListFooterEventHandler
    Public Event QuavitoEnterPressed(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Event QuavitoEscapePressed(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Event QuavitoRowEdited As QuavitoCcListRowEventHandler

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.MinimumSize = New System.Drawing.Size(150, 100)
        Me.Size = New System.Drawing.Size(250, 200)
        ' Double buffering applies to painting through OnPaint only. The many draws that go
        ' through CreateGraphics in the handlers paint straight onto the control.
        Me.DoubleBuffered = True
        Me.Font = New Font("Arial", 10, FontStyle.Bold)

        With Me.QuavitoScrlBar
            .Name = "scrlBar"
            ' The scrollbar starts hidden. The wheel handler, the scroll handlers and the
            ' scroll-into-view code in DrawList only act while it is Visible. TabStop False keeps
            ' Tab from landing on it.
            .Visible = False
            .TabStop = False
        End With
        Me.Controls.Add(Me.QuavitoScrlBar)
        ' Rows and control share one column collection, so a column added through Headers is the
        ' same object that row items and hit testing refer to.
        Me._Data.Columns = Me._Headers

        ' FireEnterEvent makes each box raise QuavitoEnterPressed, which ends the edit.
        With txtTxt
            .Name = "TB"
            .Visible = False
            .TabStop = True
            .FireEnterEvent = True
            .Font = _FntData
        End With
        With txtDte
            .Name = "txtDate"
            .Visible = False
            .TabStop = True
            .FireEnterEvent = True
            .Font = _FntData
        End With
        With txtNbr
            .Name = "txtNum"
            .Visible = False
            .TabStop = True
            .FireEnterEvent = True
            .Font = _FntData
        End With
        With txtTme
            .Name = "txtTime"
            .Visible = False
            .TabStop = True
            .FireEnterEvent = True
            .Font = _FntData
        End With
        Me.Controls.Add(Me.txtTxt)
        Me.Controls.Add(Me.txtDte)
        Me.Controls.Add(Me.txtNbr)
        Me.Controls.Add(Me.txtTme)

        ' Hidden child that TextBoxEditRoutine focuses after a commit. This takes focus away from
        ' the edit box before QuavitoRowEdited is raised and before the next box is placed.
        With DummyBox
            .Name = "Dummy"
            .Visible = False
        End With
        Me.Controls.Add(Me.DummyBox)

    End Sub

#Region " Exposed Properties "

    Public Property EditRowwise() As Boolean
        Get
            Return Me._EditPerRow
        End Get
        Set(ByVal value As Boolean)
            Me._EditPerRow = value
        End Set
    End Property
    Public Property EditEnabled() As Boolean
        Get
            Return Me._CanEdit
        End Get
        Set(ByVal value As Boolean)
            Me._CanEdit = value
        End Set
    End Property
    Public Property EditAddRowsAllowed() As Boolean
        Get
            Return Me._AddNewRows
        End Get
        Set(ByVal value As Boolean)
            Me._AddNewRows = value
        End Set
    End Property

    Public Property UseTitle() As Boolean
        Get
            Return Me._UseTitle
        End Get
        Set(ByVal value As Boolean)
            Me._UseTitle = value
        End Set
    End Property
    Public Property UseHeader() As Boolean
        Get
            Return Me._UseHeaders
        End Get
        Set(ByVal value As Boolean)
            Me._UseHeaders = value
        End Set
    End Property
    Public Property UseFooter() As Boolean
        Get
            Return Me._UseFooter
        End Get
        Set(ByVal value As Boolean)
            Me._UseFooter = value
        End Set
    End Property
    ''' <summary>
    ''' Changing the height recalculates the layout at once, because the pixel-to-row mapping and
    ''' the edit box placement both depend on it. No redraw is forced here.
    ''' </summary>
    Public Property ItemHeight() As Integer
        Get
            Return Me._ItemHeight
        End Get
        Set(ByVal value As Integer)
            Me._ItemHeight = value
            Me.RecalcSizes()
        End Set
    End Property
    Public Property ColumnSpace() As Integer
        Get
            Return Me._ColumnSpace
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                Me._ColumnSpace = 0
            Else
                Me._ColumnSpace = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' A Nothing value falls back to a bold copy of the control Font. The new font is used at the
    ''' next paint, because the setter does not redraw.
    ''' </summary>
    Public Property HeaderFont() As Font
        Get
            Return Me._FntHeader
        End Get
        Set(ByVal value As Font)
            Me._FntHeader = value
            If Me._FntHeader Is Nothing Then
                Me._FntHeader = New Font(Me.Font, System.Drawing.FontStyle.Bold)
            End If
        End Set
    End Property
    Public Property FooterFont() As Font
        Get
            Return Me._FntFooter
        End Get
        Set(ByVal value As Font)
            Me._FntFooter = value
            If Me._FntFooter Is Nothing Then
                Me._FntFooter = New Font(Me.Font, System.Drawing.FontStyle.Bold)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the header and footer fallbacks, the data font falls back to a regular-style copy of
    ''' the control Font. Edit boxes keep the font given to them in the constructor.
    ''' </summary>
    Public Property DataFont() As Font
        Get
            Return Me._FntData
        End Get
        Set(ByVal value As Font)
            Me._FntData = value
            If Me._FntData Is Nothing Then
                Me._FntData = New Font(Me.Font, System.Drawing.FontStyle.Regular)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the drawing helper. Any exception from the helper is swallowed: the getter then
    ''' returns Nothing and the setter leaves the old list in place.
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ImageList() As ImageList
        Get
            Try
                Return Me._drwHlp.ImageList
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As ImageList)
            Try
                _drwHlp.ImageList = value
            Catch ex As Exception
            End Try
        End Set
    End Property


    Public Property EnterIsDblClick() As Boolean
        Get
            Return Me._EnterIsDblClick
        End Get
        Set(ByVal value As Boolean)
            Me._EnterIsDblClick = value
        End Set
    End Property

    ''' <summary>
    ''' The title band paints MyBase.Text, so setting it forces an immediate synchronous Refresh
    ''' rather than a deferred invalidate.
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
     Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            Me.Refresh()
        End Set
    End Property

    Public ReadOnly Property Headers() As QuavitoCcListColumns
        Get
            Return Me._Headers
        End Get
    End Property

    Public Property SearchHeader() As QuavitoCcListColumn
        Get
            Return Me._SearchHeader
        End Get
        Set(ByVal value As QuavitoCcListColumn)
            Me._SearchHeader = value
        End Set
    End Property
    Public Property SearchCaseSensitive() As Boolean
        Get
            Return Me._SearchSens
        End Get
        Set(ByVal value As Boolean)
            Me._SearchSens = value
        End Set
    End Property
    Public Property SearchWrap() As Boolean
        Get
            Return Me._SearchWrap
        End Get
        Set(ByVal value As Boolean)
            Me._SearchWrap = value
        End Set
    End Property

    ''' <summary>
    ''' Index into _DisplData, not into Rows. After Filter, index 0 is the first row of the filtered
    ''' view, and -1 means nothing is selected.
    ''' </summary>
    Public Property SelectedIndex() As Integer
        Get
            Return Me._DisplData.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            Me._DisplData.SelectedIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Selects by the row's own Index within the displayed list. A Nothing value throws inside the
    ''' Try and clears the selection to -1 instead of failing.
    ''' </summary>
    Public Property SelectedRow() As QuavitoCcListRow
        Get
            Return _DisplData.SelectedRow
        End Get
        Set(ByVal value As QuavitoCcListRow)
            Try
                _DisplData.SelectedIndex = value.Index
            Catch ex As Exception
                _DisplData.SelectedIndex = -1
            End Try
        End Set
    End Property
    Public Property WithMouseHover() As Boolean
        Get
            Return Me._WithHover
        End Get
        Set(ByVal value As Boolean)
            Me._WithHover = value
        End Set
    End Property
    Public Sub ClearSelection()
        Me._DisplData.ResetSelected()
    End Sub

    Public ReadOnly Property Footers() As QuavitoCcListColumns
        Get
            Return Me._Footers
        End Get
    End Property

    Public ReadOnly Property Rows() As QuavitoCcListRows
        Get
            Return Me._Data
        End Get
    End Property

    ''' <summary>
    ''' Same object as Rows until Filter installs a filtered list. Selection, hover and hit testing
    ''' always work on this list.
    ''' </summary>
    Public ReadOnly Property DisplayedRows() As QuavitoCcListRows
        Get
            Return Me._DisplData
        End Get
    End Property
    Public ReadOnly Property DataRectangle() As Rectangle
        Get
            Return Me._RectData
        End Get
    End Property
    ''' <summary>
    ''' Clears _IsInternal before invalidating, so the change handlers that check the flag redraw
    ''' normally from here on.
    ''' </summary>
    Public Sub Redraw()
        Me._IsInternal = False
        Me.Invalidate()
    End Sub

#End Region

#Region " CalculatedProperties  "

    ''' <summary>
    ''' A Nothing or empty expression, or any exception from GetFiltertList, shows the full _Data
    ''' again. In every case the data area is redrawn in Finally. Example: FilterExp "ab" with
    ''' OnlyStart keeps the rows returned by _Data.GetFiltertList for that column and mode.
    ''' </summary>
    Public Sub Filter(ByVal FilterExp As String, ByVal Colum As QuavitoCcListColumn, ByVal CaseSensitive As Boolean, ByVal FilterMode As QuavitoCcListRows.StringSearchMode)
        Try
            If Not Me._Headers.Contains(Colum) Then
                Me._DisplData = Me._Data
            End If
            If String.IsNullOrEmpty(FilterExp) Then
                Me._DisplData = Me._Data
            Else
                Me._DisplData = Me._Data.GetFiltertList(FilterExp, Colum, CaseSensitive, FilterMode)
            End If
        Catch ex As Exception
            Me._DisplData = Me._Data
        Finally
            Me.DrawList(Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shorter overload: it filters case-insensitively with StringSearchMode.OnlyStart. Only
    ''' Nothing clears the filter; an empty string is still passed to GetFiltertList. Errors fall
    ''' back to the full _Data, and the list is always redrawn.
    ''' </summary>
    Public Sub Filter(ByVal FilterExp As String, ByVal Colum As QuavitoCcListColumn)
        Try
            If Not Me._Headers.Contains(Colum) Then
                Me._DisplData = Me._Data
            End If
            If FilterExp Is Nothing Then
                Me._DisplData = Me._Data
            ElseIf TypeOf (FilterExp) Is String Then
                Me._DisplData = Me._Data.GetFiltertList(FilterExp, Colum, False, QuavitoCcListRows.StringSearchMode.OnlyStart)
            Else
                Me._DisplData = Me._Data.GetFiltertList(CObj(FilterExp), Colum)
            End If
        Catch ex As Exception
            Me._DisplData = Me._Data
        Finally
            Me.DrawList(Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates layout and repaints every band at once through CreateGraphics instead of
    ''' waiting for a paint message. Because no Graphics is passed, the border is not drawn.
    ''' </summary>
    Public Sub QuavitoRefresh()
        Me.DrawTotal(Nothing)
    End Sub

    ''' <summary>
    ''' Commits whatever is typed in a visible edit box by running the same routine that Enter runs,
    ''' with no key event to mark as handled. A side effect is that editing moves on to the next
    ''' cell, just as Enter does.
    ''' </summary>
    Public Sub NewCalculate()
        For Each Ctrl As Control In Me.Controls
            If TypeOf (Ctrl) Is TextBox Then

                If Ctrl.Visible Then
                    Me.TextBoxEditRoutine(Ctrl, Nothing)
                End If
            End If
        Next
    End Sub

#End Region

#Region " Internally/Programatically exposed Properties/Methods "

    ''' <summary>
    ''' Installs a whole new data set: its column collection becomes the headers, and the display
    ''' goes back to the unfiltered rows. Nothing is ignored, and nothing is redrawn here.
    ''' </summary>
    Friend Property InternRows() As QuavitoCcListRows
        Get
            Return Me._Data
        End Get
        Set(ByVal value As QuavitoCcListRows)
            If Not value Is Nothing Then
                Me._Data = value
                Me._Headers = Me._Data.Columns
                Me._DisplData = Me._Data
            End If
        End Set
    End Property

#End Region

#End Region

#Region " Form-Level Events "


    ' Screen redraw Routine Section

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Only this path passes a real Graphics, so the border is drawn only during a paint
        ' message.
        Me.DrawTotal(e.Graphics)

    End Sub

    Private Sub ccQuavitoList_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Enter
    End Sub

    ''' <summary>
    ''' Up and Down move the selection through _DisplData and redraw with the new row scrolled into
    ''' view. Space toggles checks on the selected row. Enter raises the row event and then moves
    ''' focus on with Tab. Left, Right and all other keys are left unhandled.
    ''' </summary>
    Private Sub ccQuavitoList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyData
            Case Keys.Down
                ' Handled on KeyDown does not stop the KeyPress event, so _KeyHandled is what
                ' actually keeps the following character from starting a search.
                e.Handled = True
                Me._KeyHandled = True
                Me._DisplData.SelectNext()
                ' The redraw is skipped when SelectNext leaves no selection (-1), for example on
                ' an empty list.
                If Me._DisplData.SelectedIndex > -1 Then
                    Me.DrawList(Nothing, True)
                End If

            Case Keys.Up
                e.Handled = True
                Me._KeyHandled = True
                Me._DisplData.SelectPrev()
                If Me._DisplData.SelectedIndex > -1 Then
                    Me.DrawList(Nothing, True)
                End If

            Case Keys.Right
                e.Handled = False
                Me._KeyHandled = False
            Case Keys.Left
                e.Handled = False
                Me._KeyHandled = False
            Case Keys.Space
                e.Handled = True
                Me._KeyHandled = True
                ' CheckMarkedLine exits at once when no row is selected. It redraws but raises no
                ' QuavitoRowCheckedChanged, unlike a mouse click on a check box.
                Me.CheckMarkedLine(e.Shift)
            Case Keys.Enter
                e.Handled = True
                Me._KeyHandled = True
                If Me._DisplData.SelectedIndex > -1 Then
                    If Me._EnterIsDblClick Then
                        RaiseEvent QuavitoRowDoubleClicked(Me, New QuavitoCcListEventArgs(Me._DisplData.SelectedRow, Nothing))
                    Else
                        RaiseEvent QuavitoRowClicked(Me, New QuavitoCcListEventArgs(Me._DisplData.SelectedRow, Nothing))
                    End If
                End If
                ' Queues a Tab keystroke so focus moves to the next control. QuavitoEnterPressed
                ' is raised before that Tab is processed.
                SendKeys.Send("{TAB}")
                RaiseEvent QuavitoEnterPressed(Me, New EventArgs)

            Case Keys.Escape
                RaiseEvent QuavitoEscapePressed(Me, New EventArgs)
            Case Else
                e.Handled = False
                Me._KeyHandled = False
        End Select

    End Sub
    ''' <summary>
    ''' Tab, Shift+Tab, Enter and Escape are left to normal dialog processing, so Tab still moves
    ''' focus between controls. Every other key, including the arrows, is treated as input and
    ''' reaches KeyDown instead of being used for focus navigation.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Tab, Keys.Shift Or Keys.Tab, Keys.Enter, Keys.Escape
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Each typed character is passed on its own to FindNextItem, together with the search column,
    ''' wrap and case settings. The redraw scrolls the found row into view only when something ends
    ''' up selected.
    ''' </summary>
    Private Sub ccQuavitoList_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        'e.Handled=True is required after navigation key.
        'Otherwise the KeyPressEvent processes further,
        'and the control starts a JumpToItem on the letter v,f,n, and r

        If Me._KeyHandled Then
            e.Handled = True
            Me._KeyHandled = False
        Else
            If Me._SearchHeader IsNot Nothing Then
                Me._DisplData.FindNextItem(e.KeyChar.ToString, Me._SearchHeader, Me._SearchWrap, Me._SearchSens)
                If Me._DisplData.SelectedIndex > -1 Then
                    Me.DrawList(Nothing, True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hit testing decides the path. A row cell either toggles a check or selects the row. Outside
    ''' the rows, the click goes to a header, then a footer, or else to plain OnClick. Afterwards,
    ''' an edit box is placed if the click resolved to a cell item.
    ''' </summary>
    Private Sub ccQuavitoList_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Me._IsMouseClick = True
        ' Focus is taken first so that the keys pressed after the click reach KeyDown.
        If Not Me.Focused Then
            Me.Focus()
        End If
        Try
            ' While this is True, the selection, hover and scrollbar handlers skip their own
            ' redraw. The click code draws and raises QuavitoMarkingChanged itself, so the event
            ' is not raised twice. It is cleared in Finally before an edit box is placed.
            Me._IsInternal = True
            Dim Line As QuavitoCcListRow = Me.GetLineAtPoint(e.Location)

            If Not Line Is Nothing Then
                Try
                    Me._CrntEdtRow = Line
                    ' GetColumnAtPoint returns Nothing in a gap between columns. Reading ColumnIDX
                    ' then throws, and both fields are cleared, so such a click neither selects a
                    ' row nor opens an edit box.
                    Me._CrntEdtItm = Line.ListItem(Me.GetColumnAtPoint(e.Location).ColumnIDX)
                Catch ex As Exception
                    Me._CrntEdtRow = Nothing
                    Me._CrntEdtItm = Nothing
                End Try


                If Not Me._CrntEdtItm Is Nothing And Not Me._CrntEdtRow Is Nothing Then

                    ' Only a click inside the check area of a checkable column with
                    ' ColumnCheckChangeByClick toggles the check. That click does not change the
                    ' selection.
                    If Me.IsCheckClick(e.Location) Then
                        Dim Clm As QuavitoCcListColumn = Me.GetColumnAtPoint(e.Location)
                        Try
                            ' The redraw and QuavitoRowCheckedChanged happen even if toggling
                            ' throws.
                            Line.ListItem(Clm.ColumnIDX).Checked = Not Line.ListItem(Clm.ColumnIDX).Checked
                        Finally
                            Me.DrawList(Nothing, False)
                            RaiseEvent QuavitoRowCheckedChanged(Me, New QuavitoCcListEventArgs(Line, Clm))
                        End Try

                    Else
                        ' QuavitoMarkingChanged is raised only when the clicked row differs from
                        ' the current selection. QuavitoRowClicked is raised on every click on a
                        ' row.
                        If Not Line.Index = Me._DisplData.SelectedIndex Then
                            Me._DisplData.SelectedIndex = -1
                            Me._DisplData.SelectedIndex = Line.Index
                            Me.DrawList(Nothing, False)
                            RaiseEvent QuavitoMarkingChanged(Me, New QuavitoCcListEventArgs(Line, Me.GetColumnAtPoint(e.Location)))
                        End If
                        RaiseEvent QuavitoRowClicked(Me, New QuavitoCcListEventArgs(Line, Me.GetColumnAtPoint(e.Location)))
                    End If

                End If


            Else
                ' No row here: the header band is tested first and then the footer band. If
                ' neither matches (title band or empty area), OnClick raises the standard Click
                ' event.
                Me._CrntEdtItm = Nothing
                Me._CrntEdtRow = Nothing
                Dim Clm As QuavitoCcListColumn = Me.GetColumnAtPoint(e.Location, True)
                If Clm Is Nothing Then
                    Clm = Me.GetColumnAtPoint(e.Location, False)
                    If Not Clm Is Nothing Then
                        Dim args As New QuavitoCcListHdrEventArgs(Clm)
                        RaiseEvent QuavitoFooterClicked(Me, args)
                    Else
                        Me.OnClick(New EventArgs)
                    End If
                Else
                    ' The original sort mode is handed to header-click handlers, which may change
                    ' args.SortMode.
                    Dim oldSortMode As QuavitoCcListSortMode = Clm.SortMode
                    Dim args As New QuavitoCcListHdrEventArgs(Clm, oldSortMode)

                    RaiseEvent QuavitoHeaderClicked(Me, args)
                    'if SortMode has been changed in Event
                    'apply it on startpoint of SortImage
                    If e.Location.X >= Clm.Start + Me._ColumnSpace And e.Location.X <= Clm.Start + Me._ColumnSpace + 16 Then
                        If args.SortMode <> oldSortMode Then
                            Clm.SortMode = args.SortMode
                        End If
                    End If
                End If

            End If


        Finally
            Me._IsInternal = False

            ' An edit box is placed for any click that resolved to an item, including check clicks
            ' and clicks whose event handlers threw. LocateTextBox itself refuses columns that
            ' cannot be edited.
            If Me._CanEdit Then
                If Not Me._CrntEdtItm Is Nothing Then
                    Me.LocateTextBox(e.Location, True, True)
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' QuavitoRowDoubleClicked is raised only from the Enter key path in this code, not from the
    ''' mouse.
    ''' </summary>
    Private Sub ccQuavitoList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick
        Me._IsMouseClick = True
        Me.Focus()


    End Sub

    ''' <summary>
    ''' Clears the hover mark and redraws the data area, so no row stays highlighted once the
    ''' pointer has left the control.
    ''' </summary>
    Private Sub ccQuavitoList_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Me._DisplData.HooverdIndex = -1
        Me.DrawList(Nothing, False)
    End Sub

    Private Sub ccQuavitoList_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        '_===========================================================================
        'we have to handle everything by using "rectangle contains point"
        'instead of handling only the "got bar index controls"
        'because we have to check if we still are inside the listcontrol and therefore
        'no longer need to redraw those controls...
        'otherwise flicker! with redraw
        '_===========================================================================
        Try

            ' Hover is only updated inside the data area. Moving from a row into the header band
            ' keeps that row marked until the pointer leaves the control.
            If Me._RectData.Contains(e.Location) Then
                Dim Line As QuavitoCcListRow = Me.GetLineAtPoint(e.Location)
                Me.HandleHoverAction(Line, Me._oldLine, False)
            End If
        Catch ex As Exception
        End Try

        ' Processes pending window messages on every mouse move, including those caused by this
        ' handler's own redraws.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Each wheel notch scrolls exactly one row, whatever the size of Delta. Nothing happens while
    ''' the scrollbar is hidden.
    ''' </summary>
    Private Sub ccQuavitoList_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel

        Dim Line As QuavitoCcListRow = Me.GetLineAtPoint(e.Location)

        If Me.QuavitoScrlBar.Visible Then
            Select Case e.Delta
                Case Is < 0
                    Me.QuavitoScrlBar.Value += 1
                    ' Passing True sets _IsInternal during the hover update, so HooveredChanged
                    ' does not redraw; the DrawList call right after paints once.
                    Me.HandleHoverAction(Line, Me._oldLine, True)
                    Me.DrawList(Nothing, False)

                Case Is > 0
                    Me.QuavitoScrlBar.Value -= 1
                    Me.HandleHoverAction(Line, Me._oldLine, True)
                    Me.DrawList(Nothing, False)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Resize and SizeChanged both recalculate the band rectangles so that hit testing matches the
    ''' new size before the next paint.
    ''' </summary>
    Private Sub ccQuavitoList_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.RecalcSizes()
    End Sub

    Private Sub ccQuavitoList_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Me.RecalcSizes()
    End Sub

#End Region

#Region " Control-Level Paint Methods (DrawTotal,DrawTitle,DrawHeader,DrawData,DrawFooter)"
    'Ein Problem beim ScrollBar-Handling:
    'Scrollen eines Ctrl, dessen Grf nicht im Ctrl initialisiert wurde funktioniert nicht.
    'notwendig: Graphics von [Me.CreateGraphics]
    '=> bis es geht  Fehlerabfragen notwendig.

    Private Sub DrawTotal(ByVal grf As Graphics)
        ' The layout is recalculated on every full draw, so the band rectangles always match the
        ' current size and the current title, header and footer settings. The border is drawn only
        ' when a Graphics was supplied.
        Me.RecalcSizes()
        If grf IsNot Nothing Then
            ' Five points close the outline back at the origin. The 2-pixel pen is centred on the
            ' edges, so part of the line falls outside the client area.
            Dim pnts() As Point = New Point() {New Point(0, 0), New Point(Me.Width, 0), New Point(Me.Width, Me.Height), New Point(0, Me.Height), New Point(0, 0)}
            Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                grf.DrawLines(BorderPen, pnts)
            End Using
        End If

        Me.DrawTitle(grf)
        Me.DrawHeaders(grf)
        Me.DrawFooters(grf)
        Me.DrawList(grf, False)

    End Sub

    ''' <summary>
    ''' Same pattern as the other band painters: it creates its own Graphics when none is given and
    ''' disposes it afterwards. Any exception is swallowed, so painting never throws out of the
    ''' control.
    ''' </summary>
    Private Sub DrawTitle(ByVal Grf As Graphics)
        Try
            If Not Me._UseTitle Then Exit Sub
            Dim NewGrf As Boolean = False
            If Grf Is Nothing Then
                NewGrf = True
                Grf = Me.CreateGraphics
            End If

            Me._drwHlp.DrawListTitle(Grf, Me._RectTitle, Me.Font, Me._ColumnSpace, MyBase.Text)


            If NewGrf Then
                Grf.Dispose()
                Grf = Nothing
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub DrawHeaders(ByVal Grf As Graphics)
        Try
            If Not Me._UseHeaders Then Exit Sub
            Dim NewGrf As Boolean = False
            If Grf Is Nothing Then
                NewGrf = True
                Grf = Me.CreateGraphics
            End If

            Me._drwHlp.DrawListHeaderFooter(Grf, Me._RectHeader, Me._FntHeader, quavitoCciItemDraw.DrawListLineType.Header, Me._ColumnSpace, Me._Headers)


            If NewGrf Then
                Grf.Dispose()
                Grf = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DrawFooters(ByVal Grf As Graphics)
        Try
            If Not Me._UseFooter Then Exit Sub

            Dim NewGrf As Boolean = False
            If Grf Is Nothing Then
                NewGrf = True
                Grf = Me.CreateGraphics
            End If

            Me._drwHlp.DrawListHeaderFooter(Grf, Me._RectFooter, Me._FntFooter, quavitoCciItemDraw.DrawListLineType.Footer, Me._ColumnSpace, Me._Footers)

            If NewGrf Then
                Grf.Dispose()
                Grf = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws the rows from the current scroll value. When EnsureSelVisible is set and the selected
    ''' row is not visible after drawing, the scroll value is moved to the selected index and the
    ''' rows are drawn again. Example: with row 30 selected and rows 0–9 shown, the scroll value
    ''' becomes 30 and row 30 is drawn at the top.
    ''' </summary>
    Private Sub DrawList(ByVal grf As Graphics, ByVal EnsureSelVisible As Boolean)
        Try
            Try
                Dim NewGrf As Boolean = False
                If grf Is Nothing Then
                    NewGrf = True
                    grf = Me.CreateGraphics
                End If
                _drwHlp.DrawListData(grf, Me._RectData, _FntData, Me._ColumnSpace, Me._DisplData, QuavitoScrlBar.Value, _ItemHeight)

                If Not Me._DisplData.SelectedRow Is Nothing And EnsureSelVisible Then
                    If Not Me._DisplData.SelectedRow.IsVisible Then
                        If QuavitoScrlBar.Visible Then
                            Try
                                ' Setting the scroll value would raise QuavitoValueChanged. With
                                ' _IsInternal set, that handler does not start a nested DrawList.
                                Me._IsInternal = True
                                Me.QuavitoScrlBar.Value = Me._DisplData.SelectedIndex
                                Me._drwHlp.DrawListData(grf, Me._RectData, Me._FntData, Me._ColumnSpace, Me._DisplData, QuavitoScrlBar.Value, Me._ItemHeight)
                            Finally
                                Me._IsInternal = False
                            End Try
                        End If
                    End If
                Else
                    If QuavitoScrlBar.Visible Then
                        Try
                            Me._IsInternal = True
                            Me._drwHlp.DrawListData(grf, Me._RectData, Me._FntData, Me._ColumnSpace, Me._DisplData, QuavitoScrlBar.Value, Me._ItemHeight)
                        Finally
                            Me._IsInternal = False
                        End Try
                    End If
                End If

                If NewGrf Then
                    grf.Dispose()
                    grf = Nothing
                End If
            Catch ex As Exception
            End Try
        Finally
            ' DrawList always leaves _IsInternal False on return. A caller that set the flag
            ' beforehand, such as the click handler, loses its suppression after this call.
            Me._IsInternal = False
        End Try
    End Sub


    Private Sub DrawNewSelection()
        Try
            Dim grf As Graphics = Me.CreateGraphics

            If Me._DisplData.SelectedIndex > -1 Then
                If Me.QuavitoScrlBar.Visible Then
                    Me.QuavitoScrlBar.Value = Me._DisplData.SelectedIndex
                Else
                    Me.QuavitoScrlBar.Value = 0
                    Me.DrawList(grf, True)
                End If
            End If
            grf.Dispose()
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Returns the displayed row under a point in the data area, or Nothing. Example: data top 50,
    ''' ItemHeight 20 and Y 95 give (95 - 50) \ 20 = 2. With scroll value 10, that is
    ''' _DisplData(12). A point below the last row makes the indexer throw, which is caught and
    ''' returns Nothing.
    ''' </summary>
    Private Function GetLineAtPoint(ByVal Point As Point) As QuavitoCcListRow
        '_===========================================================================
        'Returns the ListRow at the Point
        'USED BY: Moving in List, ClickEvent(here we need only happy case)
        '_===========================================================================
        Try
            'NOT IN DATA RECTANGLE
            If Not Me._RectData.Contains(Point) Then Return Nothing

            Dim Index As Integer = (Point.Y - Me._RectData.Y) \ Me._ItemHeight

            'The row is the one that fits the top-index of the actual scroll position
            '_===========================================================================

            Try
                Return Me._DisplData(Me.QuavitoScrlBar.Value + Index)
            Catch ex As Exception
                'HERE we are getting an Exception, if the Mouse-Pointer is inside the 
                'Visible List-Control Area, but does not fit to an actual ITEM
                Return Nothing
            End Try
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Only X decides the column; Y just has to lie inside the data area. Both bounds are
    ''' inclusive. Example: columns at 0–100 and 100–200 give X 100 to the first one, because the
    ''' scan stops at the first match.
    ''' </summary>
    Private Function GetColumnAtPoint(ByVal Point As Point) As QuavitoCcListColumn
        '_===========================================================================
        'Returns the header column at the Point inside the data area
        '_===========================================================================

        Dim Clm As QuavitoCcListColumn = Nothing
        If Me._RectData.Contains(Point) Then

            For Each CLM2 As QuavitoCcListColumn In Me._Headers
                If CLM2.Start <= Point.X And CLM2.Start + CLM2.ColumnWidth >= Point.X Then
                    Clm = CLM2
                    Exit For
                End If
            Next
        End If

        Return Clm
    End Function

    ''' <summary>
    ''' Same inclusive X scan as the data-area overload, but against the header or footer rectangle
    ''' and the matching column collection. A point outside that band returns Nothing.
    ''' </summary>
    Private Function GetColumnAtPoint(ByVal Point As Point, ByVal IsHeader As Boolean) As QuavitoCcListColumn
        '_===========================================================================
        'Returns the header or footer column at the Point
        '_===========================================================================

        Dim Clm As QuavitoCcListColumn = Nothing
        Dim Rect As Rectangle
        Dim CLMs As QuavitoCcListColumns = Nothing
        If IsHeader Then
            Rect = Me._RectHeader
            CLMs = Me._Headers
        Else
            Rect = Me._RectFooter
            CLMs = Me._Footers
        End If

        If Rect.Contains(Point) Then
            For Each CLM2 As QuavitoCcListColumn In CLMs
                If CLM2.Start <= Point.X And CLM2.Start + CLM2.ColumnWidth >= Point.X Then
                    Clm = CLM2
                    Exit For
                End If
            Next
        End If

        Return Clm
    End Function

    Private Function GetItemTBRectangleAtPoint(ByVal Point As Point) As Rectangle
        Try
            '_=================================================================
            'Returns the RECTANGLE for TEXTBOX-POSITIONING at the Point
            '_=================================================================
            If Me._RectData.Contains(Point) Then
                Dim Index As Integer = (Point.Y - Me._RectData.Y) \ Me._ItemHeight
                Dim Clm As QuavitoCcListColumn = Me.GetColumnAtPoint(Point)
                'we now have a System for RowIndex + Columnobj
                '...For the Column==> X and Width
                '...For the QuavitoCcListRow==> Height and Y

                Return New System.Drawing.Rectangle With { _
                    .X = Clm.Start + Me._ColumnSpace, _
                    .Y = Index * Me._ItemHeight, _
                    .Width = Clm.ColumnWidth - (2 * Me._ColumnSpace), _
                    .Height = Me._ItemHeight}

            Else
                Return Nothing
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Function GetFontHeight() As Integer
        Dim CF As Integer = 0
        Dim FH As Integer = 0
        Try

            CF = Me.FontHeight
            If Not Me._FntData Is Nothing Then
                FH = Me._FntData.Height
            End If
            If FH > CF Then CF = FH

            If Not Me._FntHeader Is Nothing Then
                FH = Me._FntHeader.Height
            End If
            If FH > CF Then CF = FH

            If Not Me._FntFooter Is Nothing Then
                FH = Me._FntFooter.Height
            End If
            If FH > CF Then CF = FH

        Catch ex As Exception
            GetFontHeight = Me.FontHeight

        Finally
            GetFontHeight = CF

        End Try
    End Function

    ''' <summary>
    ''' The hit area starts at Start + ColumnSpace and is ItemHeight - 4 pixels wide. Example: Start
    ''' 100, ColumnSpace 15 and ItemHeight 20 accept X from 115 through 131. A column that is
    ''' unchecked or not click-changeable returns False.
    ''' </summary>
    Private Function IsCheckClick(ByVal Point As Point) As Boolean
        Dim Clm As QuavitoCcListColumn = Me.GetColumnAtPoint(Point)
        If Clm Is Nothing Then Return False
        If Not Clm.ColumnChecked Then Return False
        If Not Clm.ColumnCheckChangeByClick Then Return False
        Dim bx As Integer = Clm.Start + Me._ColumnSpace
        Dim ex As Integer = bx + Me._ItemHeight - 4
        Return bx <= Point.X And ex >= Point.X
    End Function


    ''' <summary>
    ''' Walks the selected row's items in column order. It toggles the first item whose column is
    ''' checkable, or every such item when ToggleAll is True.
    ''' </summary>
    Private Sub CheckMarkedLine(ByVal ToggleAll As Boolean)
        If Not Me._DisplData.SelectedIndex > -1 Then Exit Sub

        For Each Itm As QuavitoCcListItem In Me._DisplData.SelectedRow
            If Itm.Column.ColumnChecked Then
                Itm.Checked = Not Itm.Checked
                If Not ToggleAll Then Exit For
            End If
        Next
        Me.DrawList(Nothing, True)
    End Sub

#Region "Marking the Mouse Hover"
    ''' <summary>
    ''' Updates HooverdIndex only when the row under the pointer differs from OldLine, and then
    ''' stores the new row in OldLine. Nothing clears the hover to -1. The function returns True
    ''' when the hover changed and False on an exception. With hover turned off, or on the same row,
    ''' it returns the default False and changes nothing.
    ''' </summary>
    Private Function HandleHoverAction(ByVal Line As QuavitoCcListRow, ByRef OldLine As QuavitoCcListRow, ByVal HandleInternal As Boolean) As Boolean
        If Me._WithHover Then
            Try
                ' HandleInternal decides whether the HooveredChanged handler redraws during this
                ' update. The flag is forced back to False in Finally.
                Me._IsInternal = HandleInternal

                If Not Line Is Nothing Then
                    If OldLine Is Nothing Then
                        OldLine = Line
                        HandleHoverAction = True
                        Me._DisplData.HooverdIndex = Line.Index
                    Else
                        If Not Line.Equals(Me._oldLine) Then
                            OldLine = Line
                            HandleHoverAction = True
                            Me._DisplData.HooverdIndex = Line.Index
                        End If
                    End If
                Else
                    OldLine = Nothing
                    HandleHoverAction = True
                    Me._DisplData.HooverdIndex = -1
                End If
            Catch ex As Exception
                HandleHoverAction = False
            Finally
                Me._IsInternal = False
            End Try
        End If
    End Function
#End Region


#Region " Cell-Editing "

    ''' <summary>
    ''' Scans Headers by position, starting just right of Clm, and returns the first column with
    ''' CanEdit, or Nothing. Nothing as input starts the scan at position 0. Example: if only
    ''' columns 1 and 3 are editable, column 1 leads to 3, and column 3 leads to Nothing. The scan
    ''' uses ColumnIDX as the position in Headers.
    ''' </summary>
    Private Function GetNextEditColumn(ByVal Clm As QuavitoCcListColumn) As QuavitoCcListColumn
        'must be from left to right.
        'therefore we have to loop
        Try
            Dim Result As QuavitoCcListColumn = Nothing
            Dim idx As Integer = -1
            If Not Clm Is Nothing Then
                idx = Clm.ColumnIDX
            End If
            For i As Integer = idx + 1 To Me._Headers.Count - 1
                If Me._Headers(i).CanEdit Then
                    Result = Me._Headers(i)
                    Exit For
                End If
            Next
            Return Result
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

#End Region

#End Region

#Region " Private Events "

    ''' <summary>
    ''' When focus leaves the list, every visible edit box is hidden without writing its content
    ''' back to the item.
    ''' </summary>
    Private Sub ccQuavitoList_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        For Each Ctrl As Control In Me.Controls
            If TypeOf (Ctrl) Is TextBox Then
                If Ctrl.Visible Then
                    Ctrl.Visible = False
                End If
            End If
        Next

    End Sub

    Private Sub ccQuavitoListEdit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If Me._IsMouseClick Then
            Me._IsMouseClick = False
        End If
    End Sub

#End Region

#Region "DataView Control Events"


    Private Sub EditBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDte.GotFocus, txtNbr.GotFocus, txtTme.GotFocus, txtTxt.GotFocus
    End Sub

    Private Sub EditBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDte.Leave, txtNbr.Leave, txtTme.Leave, txtTxt.Leave
        If Not Me._CrntEdtItm Is Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Enter inside any of the edit boxes commits that box's content and moves on to the next cell.
    ''' </summary>
    Private Sub EditBox_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles txtDte.QuavitoEnterPressed, txtNbr.QuavitoEnterPressed, txtTme.QuavitoEnterPressed, txtTxt.QuavitoEnterPressed
        Me.TextBoxEditRoutine(Sender, e)
    End Sub

#Region "PURE TEXTBOX SENSE"
    ''' <summary>
    ''' Writes the box content into _CrntEdtItm: Text for a plain text box, Value for the date,
    ''' number and time boxes. Focus then goes to DummyBox and QuavitoRowEdited is raised before the
    ''' next cell is chosen. Without a current item, nothing happens.
    ''' </summary>
    Private Sub TextBoxEditRoutine(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)

        '---------------------------------------------------------
        'takes the value of the edit box into the current item
        'and moves on to the next editable cell


        If Not Me._CanEdit Then
            Exit Sub
        End If
        Dim Col As QuavitoCcListColumn
        If Me._CrntEdtItm IsNot Nothing Then
            If TypeOf Sender Is ccQuavitoTextBox Then
                Me._CrntEdtItm.Value = DirectCast(Sender, ccQuavitoTextBox).Text
            Else
                If TypeOf Sender Is ccQuavitoTextBoxDate Then
                    Me._CrntEdtItm.Value = DirectCast(Sender, ccQuavitoTextBoxDate).Value
                Else
                    If TypeOf Sender Is ccQuavitoTextBoxDec Then
                        Me._CrntEdtItm.Value = DirectCast(Sender, ccQuavitoTextBoxDec).Value
                    Else
                        If TypeOf Sender Is ccQuavitoTextBoxTime Then
                            Me._CrntEdtItm.Value = DirectCast(Sender, ccQuavitoTextBoxTime).Value
                        End If
                    End If
                End If
            End If
            If e IsNot Nothing Then e.Handled = True
            Me.DummyBox.Focus()
            RaiseEvent QuavitoRowEdited(Me, New QuavitoCcListEventArgs(Me._CrntEdtRow, Me._CrntEdtItm.Column))

            If Me._EditPerRow Then
                Try
                    ' Row-wise: the next editable column to the right. Past the last one, editing
                    ' continues in the next displayed row at its first editable column. Example:
                    ' with editable columns 1 and 3, a commit in column 3 of row 4 moves to column
                    ' 1 of row 5.
                    Col = Me.GetNextEditColumn(Me._CrntEdtItm.Column)
                    If Col Is Nothing Then
                        ' The row's Index is used as its position in _DisplData. When there is no
                        ' next row, the exception or Nothing ends editing without placing a box.
                        Me._CrntEdtRow = Me._DisplData(Me._CrntEdtRow.Index + 1)
                        Col = Me.GetNextEditColumn(Nothing)
                    End If
                    If Col IsNot Nothing And Me._CrntEdtRow IsNot Nothing Then
                        Me.LocateTextBox(Me._CrntEdtRow, Me._CrntEdtRow.ListItem(Col.ColumnIDX), True, True)
                    End If
                Catch ex As Exception

                End Try
            Else
                Try
                    ' Column-wise: the same column in the next row. After the last row, editing
                    ' moves to the next editable column and starts again at row 0. Example: a
                    ' commit in the last row of column 1, with column 3 editable, continues at
                    ' column 3 of row 0.
                    Col = Me._CrntEdtItm.Column
                    Me._CrntEdtRow = Me._DisplData(Me._CrntEdtRow.Index + 1)

                    If Me._CrntEdtRow Is Nothing Then
                        Col = Me.GetNextEditColumn(Me._CrntEdtItm.Column)
                        If Col IsNot Nothing Then
                            Me._CrntEdtRow = Me._DisplData(0)
                        End If
                    End If
                    If Col IsNot Nothing And Me._CrntEdtRow IsNot Nothing Then
                        Me.LocateTextBox(Me._CrntEdtRow, Me._CrntEdtRow(Col.ColumnIDX), True, True)
                    End If
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' Places the matching edit box over an item that has already been drawn, using
    ''' Item.DrawnRectangle. Rows that are not visible, columns without CanEdit and items with an
    ''' empty drawn rectangle show nothing. Any exception is swallowed, and the boxes stay as they
    ''' were.
    ''' </summary>
    Private Sub LocateTextBox(ByVal Row As QuavitoCcListRow, ByVal Item As QuavitoCcListItem, ByVal SetVisible As Boolean, ByVal SetFocus As Boolean)
        '_====================================================================================================
        'using the drawn Rectangle of the Item to position the Edit-TextBox
        '_====================================================================================================
        Try
            If Not Row.IsVisible Or Not Me._CanEdit Then
                Exit Sub
            End If

            Dim Col As QuavitoCcListColumn = Item.Column
            If Not Col.CanEdit Then
                Exit Sub
            End If

            Me._CrntEdtRow = Row
            Me._CrntEdtItm = Item
            Dim Rct As Rectangle = Item.DrawnRectangle

            'MUST LOOP ACROSS ALL CONTROLS IN CONTROLNAME VISIBLE => FALSE


            If Rct.Width > 0 And Rct.Height > 0 Then
                ' All TextBox children are hidden before one is shown, so at most one edit box is
                ' visible at a time.
                If SetVisible Then
                    For Each txt As Control In Me.Controls
                        If TypeOf (txt) Is TextBox Then
                            txt.Visible = False
                        End If
                    Next
                End If

                ' The box is chosen by the value type: Date, Numeric, or a text-like type. Any
                ' other type leaves every box hidden, and no value is loaded.
                Select Case Row.ListItem(Col.ColumnIDX).GetTypeOfValue
                    Case quavitoCciListDataTypes.Date
                        'If they are out of scope, nothing will happen
                        'therefor neccessary for safety
                        Me.LocateTextBoxToPoint(Rct, Me.txtDte, SetFocus, SetVisible)
                        Me.txtDte.Visible = SetVisible
                        Me.txtDte.Format = Col.DataFormat

                    Case quavitoCciListDataTypes.Numeric
                        'If they are out of scope, nothing will happen
                        'therefor neccessary for safety
                        Me.LocateTextBoxToPoint(Rct, Me.txtNbr, SetFocus, SetVisible)
                        Me.txtNbr.Visible = SetVisible
                        Me.txtNbr.Format = Col.DataFormat
                    Case quavitoCciListDataTypes.Text, quavitoCciListDataTypes.Object, quavitoCciListDataTypes.Unknown
                        'If they are out of scope, nothing will happen
                        'therefor neccessary for safety
                        Me.LocateTextBoxToPoint(Rct, Me.txtTxt, SetFocus, SetVisible)
                        Me.txtTxt.Visible = SetVisible
                End Select


                ' The item's value is loaded only into the box that is now visible. A conversion
                ' failure is ignored, and the box keeps its previous content.
                If SetVisible Then
                    Dim Itm As QuavitoCcListItem = Row.ListItem(Col.ColumnIDX)
                    If Me.txtDte.Visible Then
                        Try
                            Me.txtDte.Value = Itm.Value
                        Catch ex As Exception
                        End Try
                    End If
                    If Me.txtTme.Visible Then
                        Try
                            Me.txtTme.Value = CType(Itm.Value, TimeSpan)
                        Catch ex As Exception
                        End Try
                    End If
                    If Me.txtNbr.Visible Then
                        Try
                            Me.txtNbr.Value = Itm.Value
                        Catch ex As Exception
                        End Try
                    End If
                    If Me.txtTxt.Visible Then
                        Try
                            Me.txtTxt.Text = Itm.ToString
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same placement as the row/item overload, but the row and column are looked up from a point.
    ''' A point outside any column or row throws a NullReferenceException, which is caught, so no
    ''' box appears. This overload does not check Row.IsVisible.
    ''' </summary>
    Private Sub LocateTextBox(ByVal Point As Point, ByVal SetVisible As Boolean, ByVal SetFocus As Boolean)
        '_====================================================================================================
        'using the Rectangle to position the Edit-TextBox
        '_====================================================================================================
        Try
            Dim Col As QuavitoCcListColumn = Me.GetColumnAtPoint(Point)
            If Not Col.CanEdit Or Not Me._CanEdit Then
                Exit Sub
            End If
            Dim Row As QuavitoCcListRow = Me.GetLineAtPoint(Point)

            Dim Item As QuavitoCcListItem = Row.ListItem(Col.ColumnIDX)

            Me._CrntEdtRow = Row
            Me._CrntEdtItm = Item
            Dim Rct As Rectangle = Item.DrawnRectangle

            'MUST LOOP ACROSS ALL CONTROLS IN CONTROLNAME VISIBLE => FALSE


            If Rct.Width > 0 And Rct.Height > 0 Then
                If SetVisible Then
                    For Each txt As Control In Me.Controls
                        If TypeOf (txt) Is TextBox Then
                            txt.Visible = False
                        End If
                    Next
                End If

                Select Case Row.ListItem(Col.ColumnIDX).GetTypeOfValue
                    Case quavitoCciListDataTypes.Date
                        'If they are out of scope, nothing will happen
                        'therefor neccessary for safety
                        Me.LocateTextBoxToPoint(Rct, Me.txtDte, SetFocus, SetVisible)
                        Me.txtDte.Visible = SetVisible
                        Me.txtDte.Format = Col.DataFormat

                    Case quavitoCciListDataTypes.Numeric
                        'If they are out of scope, nothing will happen
                        'therefor neccessary for safety
                        Me.LocateTextBoxToPoint(Rct, Me.txtNbr, SetFocus, SetVisible)
                        Me.txtNbr.Visible = SetVisible
                        Me.txtNbr.Format = Col.DataFormat
                    Case quavitoCciListDataTypes.Text, quavitoCciListDataTypes.Object, quavitoCciListDataTypes.Unknown
                        'If they are out of scope, nothing will happen
                        'therefor neccessary for safety
                        Me.LocateTextBoxToPoint(Rct, Me.txtTxt, SetFocus, SetVisible)
                        Me.txtTxt.Visible = SetVisible
                End Select


                If SetVisible Then
                    Dim Itm As QuavitoCcListItem = Row.ListItem(Col.ColumnIDX)
                    If Me.txtDte.Visible Then
                        Try
                            Me.txtDte.Value = Itm.Value
                        Catch ex As Exception
                        End Try
                    End If
                    If Me.txtTme.Visible Then
                        Try
                            Me.txtTme.Value = CType(Itm.Value, TimeSpan)
                        Catch ex As Exception
                        End Try
                    End If
                    If Me.txtNbr.Visible Then
                        Try
                            Me.txtNbr.Value = Itm.Value
                        Catch ex As Exception
                        End Try
                    End If
                    If Me.txtTxt.Visible Then
                        Try
                            Me.txtTxt.Text = Itm.ToString
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Centres the box vertically in the cell and gives it the cell's X and width. Example: cell
    ''' top 60 and height 20 with a 16-pixel box give Top = 60 + (20 - 16) \ 2 = 62. Select is tried
    ''' before Focus, so selecting the box wins whenever it is possible.
    ''' </summary>
    Private Sub LocateTextBoxToPoint(ByVal Rct As Rectangle, _
                                     ByVal TB As TextBox, _
                                     ByVal SetFocus As Boolean, _
                                     ByVal SetVisible As Boolean)
        '_=================================================================
        'Positions the Box inside the given cell rectangle
        '_=================================================================
        TB.Top = Rct.Top + (Rct.Height - TB.Height) \ 2
        TB.Left = Rct.X
        TB.Width = Rct.Width
        TB.Visible = SetVisible
        If SetFocus Then
            If TB.CanSelect Then
                TB.Select()
            Else
                If TB.CanFocus Then
                    TB.Focus()
                End If
            End If
        End If

    End Sub

#End Region

#End Region

#Region " Scrollbar-Events "


    ''' <summary>
    ''' When the pointer leaves the scrollbar but is still over the list, focus goes back to the
    ''' list so the keys keep reaching KeyDown.
    ''' </summary>
    Private Sub QuavitoScrlBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles QuavitoScrlBar.MouseLeave
        If Me.ClientRectangle.Contains(Me.PointToClient(MousePosition)) Then Me.Focus()
    End Sub

    ''' <summary>
    ''' Scrollbar movement from the user redraws the rows at the new top index. Changes made while
    ''' _IsInternal is set are left to the code that made them.
    ''' </summary>
    Private Sub QuavitoScrlBar_QuavitoScroll(ByVal Sender As Object, ByVal e As quavitoCcScrollBarEventArgs) Handles QuavitoScrlBar.QuavitoScroll
        If Me.QuavitoScrlBar.Visible And Not Me._IsInternal Then Me.DrawList(Nothing, False)
    End Sub


    Private Sub QuavitoScrlBar_QuavitoValueChanged(ByVal Sender As Object, ByVal e As quavitoCcScrollBarEventArgs) Handles QuavitoScrlBar.QuavitoValueChanged
        If Me.QuavitoScrlBar.Visible And Not Me._IsInternal Then Me.DrawList(Nothing, False)
    End Sub
#End Region

#Region " Data - Properties "

    ''' <summary>
    ''' Hover changes redraw the data area unless they come from code that draws itself, such as the
    ''' wheel handler.
    ''' </summary>
    Private Sub _DisplData_HooveredChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _DisplData.HooveredChanged
        If Not Me._IsInternal Then
            Me.DrawList(Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Selection changes made from outside (keys, SelectedIndex, search) redraw with the selection
    ''' scrolled into view and raise QuavitoMarkingChanged. Changes made while _IsInternal is set
    ''' are left to the caller.
    ''' </summary>
    Private Sub _DisplData_SelectionChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _DisplData.SelectionChanged
        If Not Me._IsInternal Then
            ' The IsHandleCreated guard stops selection changes made before the control exists on
            ' screen from drawing. The event is still raised.
            If IsHandleCreated Then Me.DrawList(Nothing, True)
            RaiseEvent QuavitoMarkingChanged(Me, New QuavitoCcListEventArgs(Me._DisplData.SelectedRow, Nothing))
        End If
    End Sub

#End Region


End Class
