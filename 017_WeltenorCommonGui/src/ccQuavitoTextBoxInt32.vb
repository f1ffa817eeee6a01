' Integer-only counterpart of the decimal text box. KeyPress lets through digits, one leading sign
' and Backspace. CheckValue parses, range-checks and reformats the text whenever Enter, Tab or
' focus validation asks for it. A failed check sets _InternalAbbord, which keeps Enter from moving
' on, and makes Validating hold focus. _KeyHandled carries the Enter keystroke from KeyDown to the
' following KeyPress so its character is discarded, and _IsInternal lets the hover colour change
' without overwriting the remembered input colour.
Imports Weltenor.Common.Gui
#Region " using "

Imports System.ComponentModel
Imports System.Drawing

#End Region
Namespace Global.Weltenor.Common
Namespace Gui
Public Class ccQuavitoTextBoxInt32
    Inherits TextBox

    Private Const cALLOWED As String = "0123456789"
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Consumed by the KeyPress right after an Enter so the Enter character never reaches the text.
    ''' </summary>
    Private _KeyHandled As Boolean = False
    Private _FireEnterEvent As Boolean = False
    Private _ShowWarning As Boolean = True
    Private _IgnoreWrongInp As Boolean = False
    Private _HandleTabInternal As Boolean = False
    ''' <summary>
    ''' Set by failed checks and by Validating; the next CheckValue that runs a real check clears it
    ''' first.
    ''' </summary>
    Private _InternalAbbord As Boolean = False
    ''' <summary>
    ''' Int32.TryParse with its default style reads only whitespace, an optional sign and digits, so
    ''' the format must yield text like that; a group separator would make the reformatted value
    ''' fail the next check.
    ''' </summary>
    Private _Format As String = "#0"
    Private _InpBackColor As Color = quavitoGuiColors.CtrlBckgdInp
    Private _MinVal As Int32 = Int32.MinValue
    Private _MaxVal As Int32 = Int32.MaxValue

    ''' <summary>
    ''' Raised with the KeyEventArgs of the Enter or Tab key; setting Handled in a handler cancels
    ''' the automatic Tab after Enter.
    ''' </summary>
    Public Event QuavitoEnterPressed As QuavitoGuiBaseEventHandler

    Public Sub New()
        MyBase.New
        Me.TextAlign = HorizontalAlignment.Right
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
        Me.FontHeight = 10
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


    Public Property ShowWarning As Boolean
        Get
            Return _ShowWarning
        End Get
        Set(value As Boolean)
            _ShowWarning = value
        End Set
    End Property


    Public Property IgnoreInpErrors As Boolean
        Get
            Return _IgnoreWrongInp
        End Get
        Set(value As Boolean)
            _IgnoreWrongInp = value
        End Set
    End Property


    ''' <summary>
    ''' Blank text gives True; parseable text and unparseable non-blank text both give False, e.g.
    ''' "-" alone returns False though Value reads it as 0.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Dim L_Val As Int32
            Try
                With Me
                    If Integer.TryParse(.Text, L_Val) Then Return False
                    Return String.IsNullOrEmpty(.Text.Trim)
                End With
            Catch ex As Exception
                Return True
            End Try
        End Get
    End Property


    Public Property MinimumValue As Int32
        Get
            Return _MinVal
        End Get
        Set(value As Int32)
            _MinVal = value
            ' Setting a minimum above the current maximum swaps the two: with Max 10, Minimum = 50
            ' gives the range 10..50.
            SortMinMax()
        End Set
    End Property


    Public Property MaximumValue As Int32
        Get
            Return _MaxVal
        End Get
        Set(value As Int32)
            _MaxVal = value
            SortMinMax()
        End Set
    End Property


    Public Property Format As String
        Get
            Return _Format
        End Get
        Set(value As String)
            ' "" & Nothing yields "", and Int32.ToString("") uses the general format.
            _Format = "" & value
        End Set
    End Property


    Public Property Value As Int32
        Get
            Dim L_Ret As Int32
            ' Blank, non-numeric and overflowing text, e.g. "99999999999", all read as 0.
            If Not Int32.TryParse(Me.Text, L_Ret) Then Return 0
            Return L_Ret
        End Get
        Set(value As Int32)
            Try
                'BoundsCheck
                Dim L_Val As Int32 = value
                ' Clamps instead of rejecting: with range 1..12, a value of 20 writes "12".
                If L_Val < _MinVal Then
                    value = _MinVal
                ElseIf L_Val > _MaxVal Then
                    value = _MaxVal
                End If
                Me.Text = value.ToString(_Format)
            Catch ex As Exception
                ' Reached only if formatting throws, e.g. on an invalid format string.
                Me.Text = "0"
            End Try
        End Set
    End Property


    Private Sub ccQuavitoTextBoxInt32_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' CheckValue may rewrite the text first; only a passing check with no abort
                ' pending lets Enter raise the event and advance.
                If CheckValue() Then
                    If Not _InternalAbbord Then
                        If _FireEnterEvent Then
                            RaiseEvent QuavitoEnterPressed(Me, e)
                        End If
                        ' A handler that set Handled keeps focus here; otherwise Tab is sent to
                        ' move focus onward.
                        If Not e.Handled Then
                            Windows.Forms.SendKeys.Send("{TAB}")
                            e.Handled = True
                        End If
                    End If
                Else
                    e.Handled = True
                End If
                ' Marks every Enter, passing or not, so KeyPress drops its character.
                _KeyHandled = True
            Case Keys.Tab
                ' Tab reaches here only when IsInputKey accepts it; a failed check marks it
                ' handled.
                If CheckValue() Then
                    If Not _InternalAbbord Then
                        If _FireEnterEvent Then
                            RaiseEvent QuavitoEnterPressed(Me, e)
                        End If

                    End If
                Else
                    e.Handled = True
                End If
            Case Else
                ' Any other key clears a leftover Enter mark.
                _KeyHandled = False
        End Select
    End Sub


    Private Sub ccQuavitoTextBoxInt32_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If _KeyHandled Then
            _KeyHandled = False
            e.Handled = True
        Else
            If cALLOWED.IndexOf(e.KeyChar) > -1 Then
                'OK
            Else
                Select Case e.KeyChar
                    Case "-"c, "+"c
                        ' The distance from caret to end survives the sign change: "45" with the
                        ' caret at 1 has tail 1; "+" gives "+45" and caret 3-1=2, still between 4
                        ' and 5.
                        Dim L_Tail As Integer = Me.Text.Length - Me.SelectionStart
                        If Me.Text.StartsWith("-") Or Me.Text.StartsWith("+") Then
                            ' A present sign is swapped rather than doubled, so "-7" becomes "+7"
                            ' on "+".
                            Me.Text = e.KeyChar.ToString & Me.Text.TrimStart("-+".ToCharArray)
                        Else
                            Me.Text = e.KeyChar.ToString & Me.Text
                        End If
                        Me.SelectionStart = Math.Max(1, Me.Text.Length - L_Tail)
                        ' The sign was already written into Text, so the keystroke itself is
                        ' dropped.
                        e.Handled = True
                    Case Else
                        ' Backspace passes; every other non-digit, including separators, is
                        ' blocked.
                        If e.KeyChar = vbBack Then
                            ' OK
                            e.Handled = False
                        Else
                            e.Handled = True
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' When HandleTabInternal is on, Tab becomes an input key so KeyDown's Tab branch sees it.
    ''' </summary>
    Protected Overrides Function IsInputKey(keyData As System.Windows.Forms.Keys) As Boolean
        'https://bytes.com/topic/visual-basic-net/answers/741678-cursor-textbox-does-not-move-up-down-line-line
        If _HandleTabInternal And keyData = Keys.Tab Then
            Return True
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    Private Sub ccQuavitoTextBoxInt32_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        ' A failed check cancels the focus change and pulls focus back with the abort flag left
        ' set.
        If Not CheckValue() Then
            e.Cancel = True
            Me._InternalAbbord = True
            ReturnToSender(False)
        End If
    End Sub

    Private Sub ReturnToSender(Reset As Boolean)
        ' Refocuses only after a failure; Reset True would also clear the flag, and Validating
        ' passes False.
        If _InternalAbbord Then
            Me.Focus()
            Me.Select()
            If Reset Then _InternalAbbord = False
        End If
    End Sub

    Private Sub SortMinMax()
        ' Keeps the minimum at or below the maximum after either bound changes.
        If _MinVal > _MaxVal Then
            Dim L_Temp As Int32 = _MinVal
            _MinVal = _MaxVal
            _MaxVal = L_Temp
        End If
    End Sub


    Private Function CheckValue() As Boolean
        ' Skips all checking and reformatting when input errors are ignored.
        If _IgnoreWrongInp Then Return True
        Dim B_Ret As Boolean
        Try
            B_Ret = True
            _InternalAbbord = False
            'Check whether textbox is empty - that is NOT an error
            If ("" & Me.Text).Trim.Length = 0 Then
                ' An empty box is valid and becomes 0 in the current format.
                Me.Text = 0.ToString(_Format)
                Return True
            End If

            'Integer?
            Dim L_Val As Int32
            ' Int32 overflow and stray characters both fail here; the text is reset to "0" and the
            ' abort flag is set.
            If Not Int32.TryParse(Me.Text, L_Val) Then
                B_Ret = False
                If _ShowWarning Then
                    MsgBox("Bitte überprüfen Sie Ihre Eingabe!", MsgBoxStyle.Exclamation, "Fehlerhaftes Eingabeformat")
                End If
                Me.Text = "0"
                _InternalAbbord = True
                Return B_Ret
            End If

            'In range of min / max?
            If L_Val < _MinVal Or L_Val > _MaxVal Then
                ' Out-of-range input is only reformatted, not clamped: with range 0..100, "250"
                ' fails and still shows 250.
                B_Ret = False
                If _ShowWarning Then
                    MsgBox("Bitte geben Sie einen Wert zwischen " & vbCrLf & vbCrLf & vbTab &
                                         _MinVal.ToString(_Format) & vbCrLf & vbCrLf & "und" & vbCrLf & vbCrLf & vbTab &
                                         _MaxVal.ToString(_Format) & vbCrLf & vbCrLf & "ein!", MsgBoxStyle.Exclamation,
                            "Eingabe außerhalb des zulässigen Bereiches")
                End If
                Me.Text = L_Val.ToString(_Format)
                _InternalAbbord = True
                Return B_Ret
            End If
            Me.Text = L_Val.ToString(_Format)
            Return True
        Catch ex As Exception
            ' Exceptions, such as from an invalid format string, fail the check without changing
            ' the text.
            If _ShowWarning Then
                MsgBox("Bitte überprüfen Sie Ihre Eingabe!", MsgBoxStyle.Exclamation, "Fehlerhaftes Eingabeformat")
            End If
            _InternalAbbord = True
            Return False
        End Try
    End Function


    Private Sub Internal_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        ' Marks the hover colour as temporary for BackColorChanged.
        _IsInternal = True
        Me.BackColor = quavitoGuiColors.CtrlItemListLineDark
        _IsInternal = False
    End Sub

    Private Sub Internal_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        ' Restores the last colour set from outside the hover handler.
        Me.BackColor = _InpBackColor
    End Sub

    Private Sub Internal_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        ' Records externally set colours, including the restore in MouseLeave, as the input
        ' colour.
        If Not _IsInternal Then _InpBackColor = Me.BackColor
    End Sub

End Class
End Namespace
End Namespace
