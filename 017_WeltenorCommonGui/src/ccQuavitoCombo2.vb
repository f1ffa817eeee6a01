' A drop-down combo control that paints its own collapsed box and, when expanded, shows a separate
' frmList2 pop-up form either below or above it on the screen. Rows are held in a
' QuavitoCcListRows collection that shares the Headers column collection. Arrow keys and typed
' characters move the selection in that collection. Its SelectionChanged event copies the selected
' row's first cell into Text and raises both selection events. Nearly every state change ends in
' DrawMain, which recalculates sizes, paints the box and opens the pop-up while _IntExpanded is
' set. When the pop-up reports closing or not visible, the control takes the pop-up's rows back as
' its own, disposes the form and collapses.
Partial Public Class ccQuavitoCombo2
    'this code was taken from the class with same name. differences in method and event names
    Inherits Control

    'standard values
#Region "standard values"
    Private _drwHlp As New quavitoCciItemDraw
    ''' <summary>
    ''' Stops re-entry in the BackColorChanged handler, which itself sets BackColor and so raises
    ''' the same event again.
    ''' </summary>
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Set by KeyDown when it consumed a key, so the KeyPress that follows is swallowed instead of
    ''' being used as a search character; KeyPress clears it again.
    ''' </summary>
    Private _KeyHandled As Boolean = False
    Private _IntHadFocus As Boolean = False
    ''' <summary>
    ''' True while the pop-up should be shown. DrawMain reads it to open the form. LostFocus, both
    ''' pop-up close handlers and the empty-list rule set it back to False.
    ''' </summary>
    Private _IntExpanded As Boolean = False
    ''' <summary>
    ''' Size of the control while collapsed; SizeChanged records it only when the control is not
    ''' expanded.
    ''' </summary>
    Private _CollapsedSize As Size
    Private _ItemHeight As Integer = 20
    ''' <summary>
    ''' Number of rows the pop-up shows, and the multiplier DrawMain uses for the pop-up height.
    ''' </summary>
    Private _ItemsShown As Integer = 6
    Private _ExpandOnFocus As Boolean = True


    Private _UseTitle As Boolean = True
    Private _UseHeaders As Boolean = True
    Private _UseFooter As Boolean = True

    Private _RectMain As Rectangle
    Private _RectArrow As Rectangle
    Private _RectHeader As Rectangle
    Private _RectData As Rectangle
    'standard values; header
    Private _ColumnSpace As Integer = 5

    Private _FntFooter As New Font("Arial", 10, FontStyle.Bold)
    Private _FntHeader As New Font("Arial", 10, FontStyle.Bold)
    Private _FntData As New Font("Arial", 10, FontStyle.Regular)

    ''' <summary>
    ''' Declared WithEvents, so assigning a new collection here (as the pop-up handlers do) moves
    ''' the SelectionChanged handler to the new collection.
    ''' </summary>
    Private WithEvents _data As New QuavitoCcListRows
    Private _Headers As New QuavitoCcListColumns
    ''' <summary>
    ''' When True, DrawMain cancels any expansion while the row collection is empty.
    ''' </summary>
    Private _NoEmptyOpen As Boolean = True
    ''' <summary>
    ''' Created on demand in DrawMain and set to Nothing after closing; WithEvents lets its
    ''' SelClosing and SelNotVisible events reach this control.
    ''' </summary>
    Private WithEvents _frmList As frmList2
#End Region

    'events
#Region "case events"
    Public Event QuavitoMarkingChanged As QuavitoCcListRowEventHandler
    Public Event QuavitoRowClicked As QuavitoCcListRowEventHandler
    Public Event QuavitoRowDoubleClicked As QuavitoCcListRowEventHandler
    Public Event QuavitoRowCheckedChanged As QuavitoCcListRowEventHandler

    Public Event QuavitoHeaderClicked As QuavitoCcListHeaderEventHandler
    Public Event QuavitoHeaderDoubleClicked As QuavitoCcListHeaderEventHandler

    Public Event QuavitoFooterClicked As QuavitoCcListFooterEventHandler
    Public Event QuavitoFooterDoubleClicked As QuavitoCcListFooterEventHandler

    Public Event QuavitoSelectedIndexChanged As QuavitoCcListRowEventHandler

    Public Event SelectedIndexChanged(Sender As Object, e As System.EventArgs)
#End Region

    Public Sub New()
        'this code is copied from listbox2
        MyBase.New()


        InitializeComponent()

        Me.MinimumSize = New Size(50, 10)
        Me.Size = New Size(100, 15)

        ' Add any initialization after the InitializeComponent() call.
        Me.DoubleBuffered = True
        Me.Font = New Font("Arial", 10, FontStyle.Bold)
        _CollapsedSize = Me.Size
        MyBase.Text = String.Empty

        ' Rows and control share one column collection. KeyPress searches its first column, and
        ' QuavitoSelectedIndexChanged reports that column.
        _data.Columns = _Headers
    End Sub

#Region "properties"
    Public Property UseHeader() As Boolean
        Get
            Return _UseHeaders
        End Get
        Set(value As Boolean)
            _UseHeaders = value
        End Set
    End Property

    Public Property ItemHeight() As Integer
        Get
            Return _ItemHeight
        End Get
        Set(ByVal value As Integer)
            ' The pop-up's row height in DrawMain comes from the control's Height, not from this
            ' value.
            _ItemHeight = value
            RecalcSizes()
        End Set
    End Property

    Public Property ColumnSpace() As Integer
        Get
            Return _ColumnSpace
        End Get
        Set(ByVal value As Integer)
            ' Negative spacing is clamped, for example -3 is stored as 0.
            If value < 0 Then
                _ColumnSpace = 0
            Else
                _ColumnSpace = value
            End If
        End Set
    End Property

    Public Property HeaderFont() As Font
        Get
            Return _FntHeader
        End Get
        Set(ByVal value As Font)
            _FntHeader = value
            ' Nothing is replaced by a bold copy of the control's Font, so the getter does not
            ' return Nothing after a set.
            If _FntHeader Is Nothing Then
                _FntHeader = New Font(Me.Font, FontStyle.Bold)
            End If
        End Set
    End Property

    Public Property DataFont() As Font
        Get
            Return _FntData
        End Get
        Set(ByVal value As Font)
            _FntData = value
            ' As with HeaderFont, Nothing falls back to the control's Font, here in regular style.
            If _FntData Is Nothing Then
                _FntData = New Font(Me.Font, FontStyle.Regular)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A QuavitoCcListRow is added as it is. Any other object becomes the first cell of a new row
    ''' made by _data.Add. Any exception yields False instead of propagating.
    ''' </summary>
    Public Function InsertItem(ByVal Data As Object) As Boolean
        Try
            If TypeOf Data Is QuavitoCcListRow Then
                _data.Add(DirectCast(Data, QuavitoCcListRow))
            Else
                Dim X As QuavitoCcListRow = Me._data.Add
                X.Add(Data)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property SelectedIndex() As Integer
        Get
            Return _data.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            _data.SelectedIndex = value
        End Set
    End Property

    Public Property SelectedRow() As QuavitoCcListRow
        Get
            Return _data.SelectedRow
        End Get
        Set(ByVal value As QuavitoCcListRow)
            ' A Nothing row throws on value.Index, and that is turned into index -1, which clears
            ' the selection.
            Try
                _data.SelectedIndex = value.Index
            Catch ex As Exception
                _data.SelectedIndex = -1
            End Try
        End Set
    End Property

    Public Property DroppedDown() As Boolean
        Get
            Return _IntExpanded
        End Get
        Set(ByVal value As Boolean)
            ' Setting True makes DrawMain show the pop-up, unless the list is empty and
            ' DontOpenOnEmpty turns the flag back off.
            _IntExpanded = value
            DrawTotal(Nothing)
        End Set
    End Property

    Public Property ExpandOnFocus() As Boolean
        Get
            Return _ExpandOnFocus
        End Get
        Set(ByVal value As Boolean)
            _ExpandOnFocus = value
        End Set
    End Property

    Public Property DontOpenOnEmpty As Boolean
        Get
            Return _NoEmptyOpen
        End Get
        Set(value As Boolean)
            _NoEmptyOpen = value
        End Set
    End Property

    Public Sub ClearSelection()
        _data.ResetSelected()
    End Sub

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' Refresh repaints at once through OnPaint. Key and pop-up handlers write MyBase.Text
            ' directly and repaint with DrawMain instead.
            Me.Refresh()
        End Set
    End Property

    Public ReadOnly Property Headers() As QuavitoCcListColumns
        Get
            Return _Headers
        End Get
    End Property

    Public ReadOnly Property Rows() As QuavitoCcListRows
        Get
            Return _data
        End Get
    End Property

#End Region

#Region "events and their methods"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The paint Graphics is passed on, so DrawMain neither creates nor disposes one on this
        ' path.
        DrawTotal(e.Graphics)
    End Sub

    Private Sub ccQuavitoCombo2_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        ' Any outside change of BackColor is forced back to the input background color. The flag
        ' keeps the nested event from repeating this, and Finally clears it even when setting
        ' fails.
        If Not _IsInternal Then
            Try
                _IsInternal = True
                Me.BackColor = quavitoGuiColors.CtrlBckgdInp
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub

    Private Sub ccQuavitoCombo2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Me.Focus()
        ' With ExpandOnFocus, entering the control marks it expanded, so the following DrawMain
        ' opens the pop-up.
        If _ExpandOnFocus Then
            _IntExpanded = True
        End If
        DrawMain(Nothing)
    End Sub

    ''' <summary>
    ''' Up and Down move the selection and show the new row's first cell. Enter becomes a Tab
    ''' keystroke, so focus moves on. Consumed keys set _KeyHandled, and every other key clears it
    ''' so KeyPress may search.
    ''' </summary>
    Private Sub ccQuavitoCombo2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyData
                Case Keys.Down
                    _data.SelectNext()
                    ' Moving the selection can leave nothing selected; the text changes only when
                    ' an index of 0 or more remains.
                    If _data.SelectedIndex > -1 Then
                        MyBase.Text = _data.SelectedRow.ListItem(0).ToString
                        DrawMain(Nothing)
                    End If
                    e.Handled = True
                    _KeyHandled = True
                Case Keys.Up
                    _data.SelectPrev()
                    If _data.SelectedIndex > -1 Then
                        MyBase.Text = _data.SelectedRow.ListItem(0).ToString
                        DrawMain(Nothing)
                    End If
                    e.Handled = True
                    _KeyHandled = True
                Case Keys.Left
                    _KeyHandled = False
                Case Keys.Right
                    _KeyHandled = False
                Case Keys.Space
                    _KeyHandled = False
                Case Keys.Enter
                    System.Windows.Forms.SendKeys.Send("{TAB}")
                    e.Handled = True
                    _KeyHandled = True
                Case Else
                    _KeyHandled = False

            End Select
        Catch ex As Exception
            'in case of any kind of error
            e.Handled = False
            ' On any error the key counts as unhandled, so the following KeyPress runs the search.
            _KeyHandled = False
        End Try
    End Sub

    ''' <summary>
    ''' Every key except Tab, Shift+Tab, Enter and Escape is treated as input, so the arrow keys
    ''' reach KeyDown instead of moving focus. These four keys stay with dialog key processing.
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
    ''' After a consumed KeyDown the character is swallowed once. Otherwise the typed character is
    ''' passed to FindNextItem on the first column, and a selected row afterwards supplies the text.
    ''' </summary>
    Private Sub ccQuavitoCombo2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If _KeyHandled Then
            e.Handled = True
            _KeyHandled = False
        Else
            _data.FindNextItem(e.KeyChar.ToString, _data.Columns.Item(0), True, False)
            If _data.SelectedIndex > -1 Then
                MyBase.Text = _data.SelectedRow.ListItem(0).ToString
                DrawMain(Nothing)
            End If
        End If

    End Sub

    Private Sub ccQuavitoCombo2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Losing focus collapses the control, so DrawMain only paints the box and opens no pop-up.
        _IntExpanded = False
        Try
        Finally
            DrawMain(Nothing)
        End Try
    End Sub

    Private Sub ccQuavitoCombo2_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Me.Focus()
        ' A click inside the arrow or main rectangle toggles expansion. A click elsewhere only
        ' takes focus.
        If _RectArrow.Contains(e.Location) Or _RectMain.Contains(e.Location) Then
            _IntExpanded = Not _IntExpanded
            DrawTotal(Nothing)
        End If
    End Sub

    Private Sub ccQuavitoCombo2_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        Me.Focus()
    End Sub

    Private Sub ccQuavitoCombo2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Entering and leaving with the mouse both reset the same input background and repaint.
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
        DrawMain(Nothing)
    End Sub

    Private Sub ccQuavitoCombo2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
        DrawMain(Nothing)
    End Sub

    Private Sub ccQuavitoCombo2_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' While expanded, size changes are not recorded, so _CollapsedSize keeps the box size.
        If Not _IntExpanded Then
            _CollapsedSize = Me.Size
        End If
        RecalcSizes()
    End Sub

    ''' <summary>
    ''' The text comes from the first cell of the pop-up's selected displayed row, or becomes empty
    ''' when none is selected. The pop-up's Rows then replace _data, and the form is closed and
    ''' disposed. Finally collapses and repaints even after an error.
    ''' </summary>
    Private Sub _frmList_SelClosing(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _frmList.SelClosing
        Try
            'copy data
            If _frmList.ComboList.DisplayedRows.SelectedIndex > -1 Then
                MyBase.Text = _frmList.ComboList.DisplayedRows.SelectedRow(0).ToString
            Else
                MyBase.Text = ""
            End If

            ' From here on, Rows and SelectedIndex refer to the pop-up's collection, and
            ' SelectionChanged is handled on it.
            _data = _frmList.ComboList.Rows
            'end copy of data

            'close list
            _frmList.Close()
            _frmList.Dispose()
            ' Clearing the reference makes the next expansion in DrawMain create a fresh form.
            _frmList = Nothing
        Catch ex As Exception
            'do nothing
        Finally
            _IntExpanded = False
            DrawMain(Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Runs the same copy, close and collapse steps as SelClosing when the pop-up reports it is no
    ''' longer visible.
    ''' </summary>
    Private Sub _frmList_SelNotVisible(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _frmList.SelNotVisible
        Try
            If _frmList.ComboList.DisplayedRows.SelectedIndex > -1 Then
                MyBase.Text = _frmList.ComboList.DisplayedRows.SelectedRow(0).ToString
            Else
                MyBase.Text = ""
            End If
            _data = _frmList.ComboList.Rows
            'end copy of data

            'close list
            _frmList.Close()
            _frmList.Dispose()
            _frmList = Nothing
        Catch ex As Exception
            'do nothing
        Finally
            _IntExpanded = False
            DrawMain(Nothing)
        End Try

    End Sub
#End Region

#Region "draw methods"
    Private Sub DrawTotal(ByVal grf As Graphics)
        DrawMain(grf)
    End Sub

    ''' <summary>
    ''' Paints with the caller's Graphics or creates one. It then opens and positions the pop-up
    ''' when expanded. Errors are swallowed, so a failed drawing or placement leaves the control as
    ''' it is.
    ''' </summary>
    Private Sub DrawMain(ByVal Grf As Graphics)
        Dim disposeable As Boolean
        Try
            Dim height, Rows As Integer
            Dim rect As Rectangle
            ' Sizes are recalculated first, so the rectangles used for painting and click testing
            ' match the current size.
            Me.RecalcSizes()
            disposeable = False
            If Grf Is Nothing Then
                disposeable = True
                Grf = Me.CreateGraphics
            End If

            'main component
            _drwHlp.DrawComboMain(Grf, Me.ClientRectangle, _RectArrow, Me.Font, Me.BackColor, _IntExpanded, Me.Focused, Me.Enabled, MyBase.Text)
            ' An empty list with DontOpenOnEmpty cancels expansion, so no pop-up is created for
            ' it.
            If _data.Count = 0 And _NoEmptyOpen And _IntExpanded Then
                _IntExpanded = False
            End If
            If _IntExpanded Then
                If _frmList Is Nothing Then
                    _frmList = New frmList2
                End If
                ' Each expansion hands the current rows to the pop-up; on close its Rows come back
                ' as _data.
                _frmList.ComboList.InternRows = _data
                ' The pop-up's expected height is _ItemsShown rows of the control's height.
                ' For example, 6 rows at 15 px gives 90 px.
                height = _ItemsShown * Me.Height
                _frmList.ShownListItems = _ItemsShown
                _frmList.ComboList.ItemHeight = Me.Height
                _frmList.Width = Me.Width
                _frmList.StartPosition = FormStartPosition.Manual
                Rows = _frmList.ComboList.Rows.Count
                rect = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
                ' Left and Top are in the parent's client coordinates. Converting through the
                ' parent gives the screen position that a form with Manual start position needs.
                rect = Me.Parent.RectangleToScreen(rect)
                ' If the pop-up would run past the bottom of the working area of the screen that
                ' holds the control, it is placed above instead. For example, with Top 900, height
                ' 90 and Me.Height 15, the new top is 900 - 90 - 15 = 795.
                If rect.Bottom + height > Screen.FromControl(Me).WorkingArea.Bottom Then
                    _frmList.Location = New Point(rect.Left, rect.Top - height - Me.Height)
                Else
                    ' When there is room, the pop-up sits directly under the control.
                    _frmList.Location = New Point(rect.Left, rect.Bottom)
                End If
                ' Show(Me) shows the pop-up with this control's window as its owner.
                _frmList.Show(Me)
            End If
        Catch ex As Exception
            'do nothing

        Finally
            ' Only a Graphics created here is disposed; the one from OnPaint belongs to the
            ' caller.
            If disposeable AndAlso Grf IsNot Nothing Then
                Grf.Dispose()
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Sets Text through the property, which refreshes, or empties it when no row is selected. It
    ''' then raises both selection events. The inner Catch swallows failures such as reading cells
    ''' of a disposed row. The outer Finally repaints in every case.
    ''' </summary>
    Private Sub _data_SelectionChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _data.SelectionChanged
        Try
            'replaces selectedindexchanged
            Try
                If _data.SelectedRow IsNot Nothing Then
                    Text = _data.SelectedRow.ListItem(0).ToString
                Else
                    Text = String.Empty
                End If

                RaiseEvent SelectedIndexChanged(Me, New EventArgs)

                ' The arguments carry the selected row and the first header column. With no
                ' columns this throws after SelectedIndexChanged was already raised, and the inner
                ' Catch absorbs it.
                RaiseEvent QuavitoSelectedIndexChanged(Me, New Weltenor.Common.Gui.QuavitoCcListEventArgs(_data.SelectedRow, Me._Headers.Item(0)))
            Catch ex As Exception
                ' disposed : selectedrow.item(0) will throw an exception
            End Try
        Finally
            DrawMain(Nothing)
        End Try
    End Sub
End Class
