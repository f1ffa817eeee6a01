' Draws a check box from two bitmap resources plus a caption, and keeps a Checked flag that raises
' QuavitoCheckChanged on every real change. A mouse click or the space key toggles the flag, while
' Enter becomes a Tab press that moves focus on. KeyDown records in _KeyHandled whether it
' consumed the key, so the KeyPress that follows can swallow the matching character. OnPaint
' recalculates the layout on every paint and switches the background to _clrBckFocus while the
' control has focus.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D


Public Class ccQuavitoCheck
    Inherits System.Windows.Forms.Control

#Region "Declarations"


    'Constants
    Private Const cDISTANCE As Integer = 5
    ''' <summary>
    ''' This is the only character that toggles the box; KeyPress marks every other character as
    ''' handled.
    ''' </summary>
    Private Const cALLOWED As String = " "

    'Property Variables

    'Global Variables
    Private _RectChk As New Rectangle
    Private _RectTxt As New Rectangle
    Private _TextAlign As System.Drawing.ContentAlignment
    Private _Checked As Boolean = False

    Private _drwHlp As New quavitoCciItemDraw

    ''' <summary>
    ''' KeyDown sets this for Enter, and the next KeyPress reads it once and clears it.
    ''' </summary>
    Private _KeyHandled As Boolean = False


    ''' <summary>
    ''' When True, IsInputKey lets Tab reach the key events instead of moving focus.
    ''' </summary>
    Private _HandleTabInternal As Boolean = False
    Private _clrBckFocus As Color = Color.Azure

#End Region

#Region "Eventdeclaration"
    Public Event QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs)

#End Region

#Region "Constructor"
    Sub New()

        Me.InitializeComponent()
        With Me
            .MinimumSize = New Size(50, 16)
            .Height = 16
            .Width = 75
            .BackColor = System.Drawing.SystemColors.Control
            .ForeColor = quavitoGuiColors.CtrlFontNormal

            .Font = New Drawing.Font("Arial", 12, FontStyle.Regular)
            _TextAlign = ContentAlignment.MiddleLeft

        End With

        CalcSizes()

    End Sub
#End Region

#Region "Events"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        'first we'll get the correct colors.....
        Dim p As System.Drawing.Brush = Nothing

        Try
            ' Because the layout is recalculated on every paint, size and font changes need no
            ' separate handler.
            CalcSizes()

            If _Checked Then
                Using img As Image = My.Resources.check_sel_en
                    e.Graphics.DrawImage(img, _RectChk)
                End Using
            Else
                Using img As Image = My.Resources.check_unsel_en
                    e.Graphics.DrawImage(img, _RectChk)
                End Using
            End If

            Dim s As StringFormat
            s = _drwHlp.GetFormatClass(_TextAlign)

            p = New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, p, _RectTxt, s)
            p.Dispose()

            ' The background changes after drawing; setting BackColor to a new value invalidates
            ' the control, so the following paint uses it. Without a parent the read throws and is
            ' ignored.
            Try
                If Me.Focused Then
                    Me.BackColor = _clrBckFocus
                Else
                    Me.BackColor = Me.Parent.BackColor
                End If

            Catch Ex As Exception
            End Try

        Catch ex As Exception

        Finally


            Try
                ' p was already disposed after DrawString; this covers an exception before that
                ' point, and if p is still Nothing the call throws and is caught.
                p.Dispose()
            Catch Ex As Exception
            End Try

        End Try

    End Sub
#End Region

#Region "Properties"
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True)> Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Refresh()
        End Set
    End Property

    'Alignment of Caption
    Public Property TextAlign() As System.Drawing.ContentAlignment
        Get
            Return _TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            _TextAlign = Value
            Invalidate()
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the current value neither repaints nor raises QuavitoCheckChanged.
            If Value = _Checked Then Exit Property

            _Checked = Value
            Invalidate()
            RaiseEvent QuavitoCheckChanged(Me, New System.EventArgs())
        End Set
    End Property


#End Region

#Region "Private"

    ''' <summary>
    ''' The check box is a square as wide as the control is high. Example at 75 by 16: _RectChk is
    ''' (0,0,16,16), and the text starts at X 5+16 = 21, is 75-21-1 = 53 wide and 16-5 = 11 high,
    ''' with Y equal to 8 minus half the font height.
    ''' </summary>
    Private Sub CalcSizes()
        With Me

            _RectChk.Y = 0
            _RectChk.X = 0
            _RectChk.Width = .Height
            _RectChk.Height = _RectChk.Width

            _RectTxt.X = cDISTANCE + _RectChk.Width
            _RectTxt.Y = (.Height \ 2) - (Me.Font.Height \ 2)
            _RectTxt.Height = .Height - cDISTANCE

            _RectTxt.Width = .Width - _RectTxt.X - 1

        End With
    End Sub

    Private Sub ccQuavitoCheck_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Invalidate()
    End Sub

    Private Sub ccQuavitoCheck_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter

                If Not e.Handled Then
                    ' Sends a Tab keystroke so focus moves to the next control, unless another
                    ' handler already marked the key handled; _KeyHandled is set in both cases.
                    System.Windows.Forms.SendKeys.Send("{TAB}")
                    e.Handled = True
                End If
                _KeyHandled = True

            Case Else
                _KeyHandled = False
        End Select


    End Sub

    Private Sub ccQuavitoCheck_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Swallows the character that follows an Enter KeyDown, so Enter never reaches the toggle
        ' below.
        If _KeyHandled Then
            _KeyHandled = False
            e.Handled = True
            Exit Sub
        End If

        If cALLOWED.IndexOf(e.KeyChar) > -1 Then
            Me.Checked = Not Me.Checked
        Else
            e.Handled = True
        End If

    End Sub


    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If _HandleTabInternal And keyData = Keys.Tab Then
            Return True
        Else
            Return MyBase.IsInputKey(keyData)
        End If
    End Function

    Private Sub ccQuavitoCheck_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus

        Me.Invalidate()

    End Sub
    Private Sub ccQuavitoCheck_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Focus comes first so the focus background shows. The toggle goes through Checked so that
        ' QuavitoCheckChanged is raised.
        Me.Focus()
        Me.Checked = Not Me.Checked
    End Sub

#End Region


End Class
