''' <summary>
''' Input box with a fixed single border and a fixed input background color that turns Enter into a
''' Tab keystroke so focus moves on, unless a QuavitoEnterPressed handler sets e.Handled. KeyDown
''' records in _KeyHandled that Enter was consumed, and KeyPress then swallows the character that
''' follows it. The background color is locked: hovering swaps in a highlight color under the
''' _IsInternal guard, and the BackColorChanged handler pushes any other change back to the input
''' color.
''' </summary>
Public Class ccQuavitoTextBox
    Inherits System.Windows.Forms.TextBox
    ''' <summary>
    ''' Set only while this control changes its own color, so the BackColorChanged handler lets that
    ''' change stand.
    ''' </summary>
    Private _IsInternal As Boolean = False
    Private _InternalAbbord As Boolean = False
    Public Sub New()
        MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        MyBase.BackColor = tmxGuiColors.CtrlBckgdInp
        MyBase.FontHeight = 10
    End Sub
    ''' <summary>
    ''' True from an Enter KeyDown until the next KeyPress, which it suppresses.
    ''' </summary>
    Private _KeyHandled As Boolean = False
    Private _FireEnterEvent As Boolean = False
    Public Property FireEnterEvent() As Boolean
        Get
            Return _FireEnterEvent
        End Get
        Set(ByVal value As Boolean)
            _FireEnterEvent = value
        End Set
    End Property
    ''' <summary>
    ''' On Enter, handlers of QuavitoEnterPressed can set e.Handled to keep the focus here. Otherwise a
    ''' Tab keystroke moves to the next control.
    ''' </summary>
    Private Sub ccTmxTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Enter
                If Not _InternalAbbord Then
                    If _FireEnterEvent Then RaiseEvent QuavitoEnterPressed(Me, e)
                    If Not e.Handled Then
                        ' The queued Tab moves focus as if the user had tabbed, and setting
                        ' e.Handled stops Enter itself from reaching the box.
                        System.Windows.Forms.SendKeys.Send("{TAB}")
                        e.Handled = True
                    End If
                End If
                _KeyHandled = True 'Avoid the keypressed422 straglers...
            Case System.Windows.Forms.Keys.Tab
                ' Tab raises the same event but leaves _KeyHandled and the keystroke untouched.
                If _FireEnterEvent Then RaiseEvent QuavitoEnterPressed(Me, e)
            Case Else
                _KeyHandled = False
        End Select
    End Sub
    Private Sub ccTmxTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' The flag is cleared after one use, so only the first KeyPress after Enter is swallowed.
        If _KeyHandled Then
            _KeyHandled = False
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    Public Event QuavitoEnterPressed As QuavitoCcCtrlKeyEventHandler
    Private Sub ReturnToSender(ByVal Reset As Boolean)
        ' Focus comes back here only while _InternalAbbord is set, and Reset clears that flag
        ' afterwards.
        If _InternalAbbord Then
            Me.Focus()
            Me.Select()
            If Reset Then _InternalAbbord = False
        End If
    End Sub
    Private Sub Internal_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Try
            _IsInternal = True
            MyBase.BackColor = tmxGuiColors.CtrlItemListLineDark
        Finally
            _IsInternal = False
        End Try
    End Sub
    Private Sub Internal_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' This is set without the guard, so BackColorChanged writes the same input color again and
        ' nothing changes.
        MyBase.BackColor = tmxGuiColors.CtrlBckgdInp
    End Sub
    Private Sub Internal_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        If Not _IsInternal Then
            Try
                _IsInternal = True
                MyBase.BackColor = tmxGuiColors.CtrlBckgdInp
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub
End Class
