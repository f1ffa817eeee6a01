' Nothing is parsed or validated here: KeyDown only acts on Enter and Tab, and KeyPress uses
' _KeyHandled to swallow the character of an Enter that KeyDown already handled. The background is
' pinned to the input colour; BackColorChanged reverts outside changes, while _IsInternal lets the
' hover colour through.
Imports Weltenor.Common.Gui
#Region " using "

Imports System.Drawing

#End Region
Namespace Global.Weltenor.Common
Namespace Gui
''' <summary>
''' Multiline, word-wrapping text box in the shared input colour. Enter can raise
''' QuavitoEnterPressed and then moves on as if Tab were pressed.
''' </summary>
Public Class ccQuavitoTextBoxML
    Inherits TextBox

    Private _IsInternal As Boolean = False
    Private _InternalAbbord As Boolean = False
    ''' <summary>
    ''' Set on every Enter, including Ctrl+Enter, so the KeyPress that follows discards its
    ''' character.
    ''' </summary>
    Private _KeyHandled As Boolean = False
    Private _FireEnterEvent As Boolean = False
    Private _HandleTabInternal As Boolean = False

    Public Event QuavitoEnterPressed As QuavitoCcCtrlKeyEventHandler

    Public Sub New()
        MyBase.New()
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp

        'e.g. foreign languages
        Try
            Me.Font = New Font("Arial", 10)
        Catch ex As Exception
        End Try

        ' Multiline must be on for the box to show more than one line; no scroll bars are shown.
        Me.Multiline = True
        Me.WordWrap = True
        Me.ScrollBars = ScrollBars.None


    End Sub

    Public Property FireEnterEvent As Boolean
        Get
            Return _FireEnterEvent
        End Get
        Set(value As Boolean)
            _FireEnterEvent = value
        End Set
    End Property


    Public Property HandleTabInternal As Boolean
        Get
            Return _HandleTabInternal
        End Get
        Set(value As Boolean)
            _HandleTabInternal = value
        End Set
    End Property


    Private Sub ccQuavitoTextBoxML_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Ctrl+Enter skips both the event and the Tab move.
                If Not _InternalAbbord And Not e.Control Then
                    If Me._FireEnterEvent Then
                        RaiseEvent QuavitoEnterPressed(Me, e)
                    End If
                    If Not e.Handled Then
                        ' Unless a handler set Handled, Tab is sent so Enter moves focus onward.
                        Windows.Forms.SendKeys.Send("{TAB}")
                        e.Handled = True
                    End If
                End If
                _KeyHandled = True
            Case Keys.Tab
                ' Tab raises the event too but is never marked handled here.
                If Me._FireEnterEvent Then
                    RaiseEvent QuavitoEnterPressed(Me, e)
                End If
            Case Else
                _KeyHandled = False
        End Select
    End Sub

    Private Sub ccQuavitoTextBoxML_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If _KeyHandled Then
            _KeyHandled = False
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets Tab through to KeyDown when HandleTabInternal is on.
    ''' </summary>
    Protected Overrides Function IsInputKey(keyData As System.Windows.Forms.Keys) As Boolean
        'https://bytes.com/topic/visual-basic-net/answers/741678-cursor-textbox-does-not-move-up-down-line-line
        If _HandleTabInternal And keyData = Keys.Tab Then
            Return True
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    Private Sub ReturnToSender(Reset As Boolean)
        If _InternalAbbord Then
            Me.Focus()
            Me.Select()
            If Reset Then _InternalAbbord = False
        End If
    End Sub


    Private Sub Internal_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        Try
            ' The flag keeps BackColorChanged from reverting the hover colour; Finally clears it
            ' even if the assignment throws.
            _IsInternal = True
            Me.BackColor = quavitoGuiColors.CtrlItemListLineDark
        Finally
            _IsInternal = False
        End Try
    End Sub

    Private Sub Internal_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        ' Always returns to the fixed input colour, not to any colour assigned earlier.
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
    End Sub

    Private Sub Internal_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        ' Any BackColor change from outside is undone at once; the flag stops the reset from
        ' re-entering this handler.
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


End Class


End Namespace
End Namespace
