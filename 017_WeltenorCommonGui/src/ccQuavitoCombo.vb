''' <summary>
''' Control to display data row based like a drop down box
''' </summary>
''' <remarks>Internally, the control consists of two parts, a very simple main box which needs only little space (like the results when using the BaseListView-Control).
''' The second part is a popup list box which is bound on Showing to the Rows-Property and is available for selection of desired row. When a Row is Selected,
''' the popup automatically closes and the Selected Index of the main box gets set to the selected row of the popup.</remarks>
Public Class ccQuavitoCombo
    Inherits Control

    ''' <summary>
    ''' drawer to draw the heavy part
    ''' </summary>
    Private _drwHlp As New quavitoCciItemDraw

    ''' <summary>
    ''' when set, control makes major recalculations om resize and further to avoid recursive calls 
    ''' </summary>
    Private _IsInternal As Boolean = False

    ''' <summary>
    ''' Is set when key has been already handled to avoid double recursion in MultiMachine-List-
    ''' Processing within Basecontrols
    ''' </summary>
    Private _KeyHandled As Boolean = False

#Region "Main Properties"
    ''' <summary>
    ''' setting control is expanded flag
    ''' </summary>
    Private _IntHadFocus As Boolean = False
    ''' <summary>
    ''' when set, list is shown
    ''' </summary>
    Private _IntExpanded As Boolean = False
    ''' <summary>
    ''' rectangle of combo-control if collapsed
    ''' </summary>
    Private _CollapsedSize As Size
    ''' <summary>
    ''' configurable height for the items in list view part
    ''' </summary>
    Private _ItemHeight As Integer = 20

    ''' <summary>
    ''' number of shown items in list part
    ''' </summary>
    Private _ItemsShown As Integer = 6

    ''' <summary>
    ''' when set, list is expanded when the control gets the focus
    ''' </summary>
    Private _ExpandOnFocus As Boolean = True
    ''' <summary>
    ''' When set, control paints the title part
    ''' </summary>
    Private _UseTitle As Boolean = True
    ''' <summary>
    '''When set, control paints the header part
    ''' </summary>
    Private _UseHeaders As Boolean = True
    ''' <summary>
    ''' when set, control paints footer part
    ''' </summary>
    Private _UseFooter As Boolean = True
    ''' <summary>
    '''rect of data
    ''' </summary>
    Private _RectMain As Rectangle
    ''' <summary>
    ''' arrow coordinates
    ''' </summary>
    Private _RectArrow As Rectangle
    ''' <summary>
    ''' header coordinates
    ''' </summary>
    Private _RectHeader As Rectangle
    ''' <summary>
    ''' data coordinates
    ''' </summary>
    Private _RectData As Rectangle
    ''' <summary>
    ''' How many pixels leec between the columns
    ''' </summary>
    Private _ColumnSpace As Integer = 5
    ''' <summary>
    ''' Font used on Footer
    ''' </summary>
    Private _FntFooter As New Font("Arial", 10, FontStyle.Bold)
    ''' <summary>
    ''' font used to paint the headers
    ''' </summary>
    Private _FntHeader As New Font("Arial", 10, FontStyle.Bold)
    ''' <summary>
    ''' font used to paint the data
    ''' </summary>
    Private _FntData As New Font("Arial", 10, FontStyle.Regular)

#End Region

#Region "Properties"

#Region "Affecting Properties"
    ''' <summary>
    ''' views rows
    ''' </summary>
    WithEvents _data As New QuavitoCcListRows
    ''' <summary>
    ''' potenial header texts
    ''' </summary>
    Private _Headers As New QuavitoCcListColumns
    ''' <summary>
    ''' when set, Combo Items are not opened if no items are contained in it.
    ''' </summary>
    Private _NoEmptyOpen As Boolean = True

    ''' <summary>
    ''' popup list
    ''' </summary>
    Private WithEvents _frmList As frmList2

#End Region

    Public Event QuavitoMarkingChanged As QuavitoCcListRowEventHandler

    ''' <summary>
    ''' Fired when a Row has been clicked. Mostly used to handle information by programm
    ''' </summary>
    Public Event QuavitoRowClicked As QuavitoCcListRowEventHandler
    ''' <summary>
    ''' Fired when a Row is double clicked on. Mostly used to handle information by programm
    ''' </summary>
    Public Event QuavitoRowDoubleClicked As QuavitoCcListRowEventHandler
    ''' <summary>
    ''' Fired when a Check-Box is changed . Mostly used to handle information by programm
    ''' </summary>
    Public Event QuavitoRowCheckedChanged As QuavitoCcListRowEventHandler
    ''' <summary>
    '''  Fired when Header Row has been clicked. Mostly used to handle information by programm
    ''' </summary>
    Public Event QuavitoHeaderClicked As QuavitoCcListHeaderEventHandler
    ''' <summary>
    ''' Fired when Header Row is double clicked on. Mostly used to handle information by programm
    ''' </summary>
    Public Event QuavitoHeaderDoubleClicked As QuavitoCcListHeaderEventHandler
    Public Event QuavitoFooterClicked As QuavitoCcListFooterEventHandler
    Public Event QuavitoFooterDoubleClicked As QuavitoCcListFooterEventHandler

    Public Event QuavitoSelectedIndexChanged As QuavitoCcListRowEventHandler
    Public Event QuavitoListCollapsed As EventHandler

#End Region

#Region "Properties"

    Public Sub New()
        InitializeComponent()
        MinimumSize = New Size(50, 10)
        Size = New Size(100, 15)
        DoubleBuffered = True
        Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        _CollapsedSize = Size
        MyBase.Text = String.Empty
        ' Rows and Headers share one column collection, so headers added later apply to the rows
        ' too.
        _data.Columns = _Headers
    End Sub

    Public Property UseHeader() As Boolean
        Get
            Return _UseHeaders
        End Get
        Set(ByVal value As Boolean)
            _UseHeaders = value
        End Set
    End Property

    Public Property ItemHeight() As Integer
        Get
            Return _ItemHeight
        End Get
        Set(ByVal value As Integer)
            ' The popup does not use this value; it takes its item height from the control's
            ' Height in DrawMain.
            _ItemHeight = value
            RecalcSizes()
        End Set
    End Property

    Public Property ColumnSpace() As Integer
        Get
            Return _ColumnSpace
        End Get
        Set(ByVal value As Integer)
            ' Negative spacing is clamped to 0. No redraw happens here.
            If value < 0 Then
                _ColumnSpace = 0
            Else
                _ColumnSpace = value
            End If
        End Set
    End Property

    'Font property
    Public Property HeaderFont() As Font
        Get
            Return _FntHeader
        End Get
        Set(ByVal value As Font)
            _FntHeader = value
            ' Nothing is replaced by a bold font derived from the control's Font, so the header
            ' font is never Nothing.
            If _FntHeader Is Nothing Then
                _FntHeader = New Font(Font, FontStyle.Bold)
            End If
        End Set
    End Property

    Public Property DataFont() As Font
        Get
            Return _FntData
        End Get
        Set(ByVal value As Font)
            _FntData = value
            ' Nothing is replaced by a regular font derived from the control's Font.
            If _FntData Is Nothing Then
                _FntData = New Font(Font, FontStyle.Regular)
            End If
        End Set
    End Property

    'Insert item to list
    Public Function InsertItem(ByVal Data As Object) As Boolean
        Try
            ' A QuavitoCcListRow is added as it is; any other object becomes the only cell of a
            ' new row.
            If TypeOf Data Is QuavitoCcListRow Then
                _data.Add(DirectCast(Data, QuavitoCcListRow))
            Else
                Dim objRw As QuavitoCcListRow = _data.Add()
                objRw.Add(Data)
            End If
            Return True
        Catch ex As Exception
            ' Failures are reported by the return value, not by an exception.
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

    ''' <summary>
    ''' Gets or Sets the selected row. When an invalid row is taken in, the selection gets deleted
    ''' </summary>
    Public Property SelectedRow() As QuavitoCcListRow
        Get
            Return _data.SelectedRow
        End Get
        Set(ByVal value As QuavitoCcListRow)
            Try
                ' A Nothing row, or any row whose Index cannot be applied, lands in the Catch and
                ' clears the selection.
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
            _IntExpanded = value
            ' Setting True opens the popup through DrawMain, subject to the empty-list rule.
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

    Public Property DontOpenOnEmpty() As Boolean
        Get
            Return _NoEmptyOpen
        End Get
        Set(ByVal value As Boolean)
            _NoEmptyOpen = value
        End Set
    End Property

    Public Sub ClearSelection()
        _data.ResetSelected()
    End Sub

    <System.ComponentModel.Browsable(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            Refresh()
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

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawTotal(e.Graphics)
    End Sub

    'Resets backcolor after it is changed somehow by another way.
    Private Sub ccQuavitoCombo_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        ' Setting BackColor below raises this event again; the flag stops that recursion and is
        ' cleared in Finally.
        If _IsInternal Then Exit Sub

        Try
            _IsInternal = True
            ' Any outside change of BackColor is reverted to the input background color.
            BackColor = quavitoGuiColors.CtrlBckgdInp
        Catch ex As Exception
        Finally
            _IsInternal = False
        End Try
    End Sub


    Private Sub ccQuavitoCombo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        Focus()
        ' With ExpandOnFocus set, entering the control by Tab or by click opens the list.
        If _ExpandOnFocus Then _IntExpanded = True
        DrawMain(Nothing)
    End Sub

    Private Sub ccQuavitoCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' KeyData includes modifiers, so Shift+Down or Ctrl+Up fall to Case Else and do not
            ' move the selection.
            Select Case e.KeyData
                Case Keys.Down 'Select the next row
                    _data.SelectNext()
                    If _data.SelectedIndex > -1 Then
                        ' The box always shows the first cell of the selected row.
                        MyBase.Text = _data.SelectedRow(0).ToString()
                        DrawMain(Nothing)
                    End If
                    e.Handled = True
                    ' Marks the key as consumed so the KeyPress that follows the same keystroke is
                    ' swallowed instead of starting a type-ahead search.
                    _KeyHandled = True

                Case Keys.Up 'Select the previous row
                    _data.SelectPrev()
                    If _data.SelectedIndex > -1 Then
                        MyBase.Text = _data.SelectedRow(0).ToString()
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

                Case Keys.Enter 'Tabulate forward
                    ' Enter moves focus to the next control by sending a Tab keystroke.
                    SendKeys.Send("{TAB}")
                    e.Handled = True
                    _KeyHandled = True

                Case Else
                    _KeyHandled = False
            End Select

        Catch ex As Exception
            e.Handled = False
            _KeyHandled = False
        End Try

    End Sub

    ''' <summary>
    ''' Treating every key except Tab, Enter and Escape as input keeps arrow keys in KeyDown instead
    ''' of letting them move focus to another control.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Tab, Keys.Shift Or Keys.Tab, Keys.Enter, Keys.Escape
                Return False
            Case Else
                Return True
        End Select
    End Function


    Private Sub ccQuavitoCombo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' One-shot flag: it is reset here, so only the KeyPress right after a handled KeyDown is
        ' suppressed.
        If _KeyHandled Then
            e.Handled = True
            _KeyHandled = False
            Return
        End If

        ' Type-ahead matches the typed character against the first column.
        _data.FindNextItem(e.KeyChar.ToString(), _data.Columns(0), True, False)
        If _data.SelectedIndex > -1 Then
            MyBase.Text = _data.SelectedRow(0).ToString()
            DrawMain(Nothing)
        End If
    End Sub

    Private Sub ccQuavitoCombo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Losing focus marks the list collapsed and redraws the box.
        _IntExpanded = False
        Try
        Finally
            DrawMain(Nothing)
        End Try
    End Sub

    Private Sub ccQuavitoCombo_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Focus()

        ' A click on the arrow or on the main area toggles the list; clicks anywhere else are
        ' ignored.
        If _RectArrow.Contains(e.Location) Or _RectMain.Contains(e.Location) Then
            _IntExpanded = Not _IntExpanded
            DrawTotal(Nothing)
        Else
            'Under the main area, finish
        End If
    End Sub

    Private Sub ccQuavitoCombo_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        Focus()
    End Sub

    Private Sub ccQuavitoCombo_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' The collapsed size is only recorded while the list is closed.
        If Not _IntExpanded Then _CollapsedSize = Size
        RecalcSizes()
    End Sub

    Private Sub Internal_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Hovering does not change the color; the same input background is reapplied on enter and
        ' leave.
        BackColor = quavitoGuiColors.CtrlBckgdInp
        DrawMain(Nothing)
    End Sub

    Private Sub Internal_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        BackColor = quavitoGuiColors.CtrlBckgdInp
        DrawMain(Nothing)
    End Sub

    Private Sub _frmList_SelClosing(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _frmList.SelClosing
        Try
            Try
                If _frmList.ComboList.DisplayedRows.SelectedIndex > -1 Then
                    MyBase.Text = _frmList.ComboList.DisplayedRows.SelectedRow(0).ToString()
                Else
                    MyBase.Text = ""
                End If
                ' Rows now returns the popup's collection, and because _data is declared
                ' WithEvents, SelectionChanged is handled on that collection from here on.
                _data = _frmList.ComboList.Rows
                _frmList.Close()
                _frmList.Dispose()
                ' The reference is cleared so the next DrawMain that finds the list expanded
                ' builds a new frmList2.
                _frmList = Nothing
                Try
                    Me.Parent.Refresh()
                Catch ex As Exception

                End Try

                RaiseEvent QuavitoListCollapsed(Me, New System.EventArgs)
            Catch ex As Exception

            End Try
        Finally
            ' This runs in Finally, so the control is marked collapsed and redrawn even when
            ' closing the popup throws.
            _IntExpanded = False
            DrawMain(Nothing)
        End Try
    End Sub

    Private Sub _frmList_SelNotVisible(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _frmList.SelNotVisible
        Try
            If _frmList.ComboList.DisplayedRows.SelectedIndex > -1 Then
                ' Same hand-back as SelClosing, but without refreshing the parent or raising
                ' QuavitoListCollapsed.
                MyBase.Text = _frmList.ComboList.DisplayedRows.SelectedRow(0).ToString()
            Else
                MyBase.Text = ""
            End If
            _data = _frmList.ComboList.Rows
            _frmList.Close()
            _frmList.Dispose()
            _frmList = Nothing
        Catch ex As Exception

        Finally
            _IntExpanded = False
            DrawMain(Nothing)
        End Try
    End Sub

    Private Sub DrawTotal(ByVal grf As Graphics)
        DrawMain(grf)
    End Sub

    ''' <summary>
    ''' drawing main part
    ''' </summary>
    Private Sub DrawMain(ByVal Grf As Graphics)
        Dim SelfCreat As Boolean = False
        Try
            RecalcSizes()
            If Grf Is Nothing Then
                SelfCreat = True
                Grf = CreateGraphics()
            End If

            _drwHlp.DrawComboMain(Grf, ClientRectangle, _RectArrow, Font, BackColor, _IntExpanded, Focused, Enabled, MyBase.Text)

            'Display result list if necessary
            If (_data.Count = 0 And _NoEmptyOpen) And _IntExpanded Then
                _IntExpanded = False
            End If

            'paint if necessary
            If _IntExpanded Then
                If _frmList Is Nothing Then
                    _frmList = New frmList2
                End If
                ' The popup is bound to the current row collection every time it is shown.
                _frmList.ComboList.InternRows = _data

                Dim ShownHeight As Integer
                ' Screen space reserved for the popup, one control height per item; with the
                ' defaults that is 6 * 15 = 90 pixels. Positioning and the popup both use
                ' _ItemsShown.
                ShownHeight = _ItemsShown * Height

                _frmList.ShownListItems = _ItemsShown

                ' Popup rows take the control's Height, not the ItemHeight property.
                _frmList.ComboList.ItemHeight = Height
                _frmList.Width = Width
                _frmList.StartPosition = FormStartPosition.Manual
                Dim SR As Integer
                SR = _frmList.ComboList.Rows.Count

                Dim Al As Rectangle = New Rectangle(Left, Top, Width, Height)
                ' Left and Top are parent coordinates, so a Parent is required. Without one, the
                ' outer Catch ends the draw and no popup is shown.
                Al = Me.Parent.RectangleToScreen(Al)

                ' The popup opens above the box if its bottom would pass the working-area bottom
                ' of the screen holding the box. For example, with Bottom 1000, ShownHeight 90 and
                ' a working-area bottom of 1040, 1090 is greater than 1040, so the top becomes
                ' Top - 90 - Height.
                If Al.Bottom + ShownHeight > Screen.FromRectangle(Al).WorkingArea.Bottom Then
                    _frmList.Location = New Point(Al.Left, Al.Top - ShownHeight - Height)
                Else
                    _frmList.Location = New Point(Al.Left, Al.Bottom)
                End If


                ' Showing with Me as owner ties the popup window to the form that holds this
                ' control.
                If Not _frmList.Visible Then
                    _frmList.Show(Me)
                    Try
                        Parent.Refresh()
                    Catch ex As Exception

                    End Try
                End If
            End If
        Catch ex As Exception

        Finally
            ' Only a Graphics created here is disposed. The one passed in from OnPaint belongs to
            ' the paint event.
            If SelfCreat AndAlso Grf IsNot Nothing Then Grf.Dispose()
        End Try
    End Sub

    Private Sub _data_SelectionChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _data.SelectionChanged
        Try
            Try

                If Not _data.SelectedRow Is Nothing Then
                    ' Text is set before the events are raised, so handlers already read the new
                    ' text. Setting Text also refreshes the control.
                    Text = _data.SelectedRow(0).ToString()
                Else
                    Text = String.Empty
                End If

                RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                ' An exception thrown by any subscriber is swallowed here, and later subscribers
                ' of that event are not called. The redraw in Finally still runs.
                RaiseEvent QuavitoSelectedIndexChanged(Me, New QuavitoCcListEventArgs(_data.SelectedRow, _Headers(0)))

            Catch ex As Exception

            End Try
        Finally
            ' Redraws in Finally, so the box reflects the selection even if a handler failed.
            DrawMain(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Plain event raised together with QuavitoSelectedIndexChanged, for handlers that need no row
    ''' arguments.
    ''' </summary>
    Public Event SelectedIndexChanged(ByVal Sender As Object, ByVal e As EventArgs)

End Class
