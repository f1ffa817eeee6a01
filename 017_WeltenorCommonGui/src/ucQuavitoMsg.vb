' Message panel that shows a text label, an optional coloured symbol drawn to the left of it and
' up to three buttons. Each button's click or Enter key is turned into one of the panel's own
' three events. The symbol and the optional border are painted by the Paint handler from two
' fields, and the QuavitoSymbol and DrawBorder setters invalidate the control so the next paint
' picks up the change. The host screen sets the text, symbol and buttons, then listens to
' QuavitoButton1clicked through QuavitoButton3clicked to learn which answer was chosen.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Public Class ucQuavitoMsg

    ''' <summary>
    ''' Values 0 to 3 and 10 to 13 form two families of four colours each. Every alias below reuses
    ''' one of these eight values, so the Paint handler needs only the eight base cases plus None.
    ''' </summary>
    Public Enum SymbolMode
        None = -1
        AMPgruen = 0
        AMPgelb = 1
        AMPorange = 2
        AMProt = 3
        ARZgruen = 10
        ARZgelb = 11
        ARZorange = 12
        ARZrot = 13
        ' The other names the callers give the symbols: errors show the red symbol (as ShowError does for None),
        ' exclamations/attention orange, warnings and questions yellow, information and hints green.
        eSymbNone = None
        [Error] = ARZrot
        Err = ARZrot
        Error_ = ARZrot
        ErrorMessage = ARZrot
        Errormsg = ARZrot
        ErrorStop = ARZrot
        ErrorSymbol = ARZrot
        ResError = ARZrot
        Fehler = ARZrot
        Failure = ARZrot
        Exception = ARZrot
        ExclateError = ARZrot
        Problem = ARZrot
        MBError = ARZrot
        eSymbErr = ARZrot
        smError = ARZrot
        ctmxsymErr = ARZrot
        quavitoMsgSymbolError = ARZrot
        Critical = ARZrot
        Critic = ARZrot
        quavitoMsgSymbolCritical = ARZrot
        [Stop] = ARZrot
        Stop_ = ARZrot
        eSymbStop = ARZrot
        ctmxsymCross = ARZrot
        QuavitoCciMsgCross = ARZrot
        ctmxsymInvalid = ARZrot
        QuavitoCciMsgExclamationRed = ARZrot
        Exclamation = ARZorange
        ExclamationCircle = ARZorange
        quavitoMsgSymbolExclamation = ARZorange
        MBExclam = ARZorange
        QuavitoCciMsgExclamation = ARZorange
        ctmxsymExcla = ARZorange
        Attention = ARZorange
        eSymbAttention = ARZorange
        QuavitoCciMsgAttention = ARZorange
        Important = ARZorange
        Particular = ARZorange
        DangerWarning = ARZorange
        Warning = ARZgelb
        WarningSymbol = ARZgelb
        tmxWarning = ARZgelb
        smWarning = ARZgelb
        MBWarning = ARZgelb
        eSymbWarn = ARZgelb
        quavitoMsgSymbolWarning = ARZgelb
        Question = ARZgelb
        Questionmark = ARZgelb
        Qustion = ARZgelb
        QuavitoCciMsgQuestion = ARZgelb
        ctmxsymQuestion = ARZgelb
        Information = ARZgruen
        Info = ARZgruen
        eSymbInfo = ARZgruen
        QuavitoCciMsgInfo = ARZgruen
        Hint = ARZgruen
        MBHint = ARZgruen
        TMXMBSM_Hint = ARZgruen
        Notice = ARZgruen
        OK = ARZgruen
        Right = ARZgruen
        Auszeichnung = ARZgruen
    End Enum

    ''' <summary>
    ''' Starts with the green symbol of the second family, so a new message shows a symbol unless
    ''' the host sets None.
    ''' </summary>
    Private _Symbol As SymbolMode = SymbolMode.ARZgruen
    Private _DrawBorder As Boolean = False

    Public Event QuavitoButton1clicked As EventHandler
    Public Event QuavitoButton2clicked As EventHandler
    Public Event QuavitoButton3clicked As EventHandler

    ''' <summary>
    ''' These attributes show the overridden Text in the designer's property grid and save it into
    ''' the form's designer code.
    ''' </summary>
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text As String
        Get
            Return lblMsg.Text
        End Get
        Set(ByVal value As String)
            ' Trimming after concatenation turns Nothing into an empty label. Refresh repaints
            ' immediately instead of waiting for the next paint cycle.
            lblMsg.Text = (String.Empty & value).Trim
            Me.Refresh()
        End Set
    End Property

    Public Property QuavitoSymbol As SymbolMode
        Get
            Return _Symbol
        End Get
        Set(ByVal value As SymbolMode)
            _Symbol = value
            ' Invalidate only queues a repaint; the Paint handler reads _Symbol when it runs.
            Me.Invalidate()
        End Set
    End Property

    Private Sub ThisControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The background is set when the control loads, so a BackColor chosen in the designer is
        ' overwritten at run time.
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

    ''' <summary>
    ''' Draws the frame first and then the symbol. Any exception is caught and ignored, so it does
    ''' not propagate out of the paint event.
    ''' </summary>
    Private Sub ThisControl_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim SymbolRect As Rectangle
        Dim SymbolToDraw As System.Drawing.Image
        Try

            SymbolRect = Me.ClientRectangle
            ' The rectangle is pulled in by one pixel on each side so the 2-pixel pen stays inside
            ' the client area; a 200x100 control gives a 198x98 frame at (1,1).
            If _DrawBorder = True Then
                SymbolRect.X += 1
                SymbolRect.Y += 1
                SymbolRect.Height -= 2
                SymbolRect.Width -= 2
                Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                    e.Graphics.DrawRectangle(BorderPen, SymbolRect)
                End Using
            End If
            '
            If _Symbol <> SymbolMode.None Then
                ' The symbol is fixed at 64x64, centred in the strip left of the label and
                ' vertically in the control. With lblMsg.Left = 100 and a height of 120, X = (100
                ' - 64) \ 2 = 18 and Y = (120 - 64) \ 2 = 28. If the label starts left of 64
                ' pixels, X goes negative and the symbol is clipped.
                SymbolRect.Height = 64
                SymbolRect.Width = 64
                SymbolRect.X = (lblMsg.Left - SymbolRect.Width) \ 2
                SymbolRect.Y = (Me.ClientSize.Height - SymbolRect.Height) \ 2
                SymbolToDraw = Nothing
                ' Because aliases share these values, every named member lands on one of the eight
                ' cases. An integer outside them leaves SymbolToDraw Nothing, DrawImage then
                ' throws, and the Catch skips the symbol.
                Select Case _Symbol
                    Case SymbolMode.AMPgruen
                        SymbolToDraw = My.Resources.AMPgruen
                    Case SymbolMode.AMPgelb
                        SymbolToDraw = My.Resources.AMPgelb
                    Case SymbolMode.AMPorange
                        SymbolToDraw = My.Resources.AMPorange
                    Case SymbolMode.AMProt
                        SymbolToDraw = My.Resources.AMProt
                    Case SymbolMode.ARZgelb
                        SymbolToDraw = My.Resources.ARZgelb
                    Case SymbolMode.ARZgruen
                        SymbolToDraw = My.Resources.ARZgruen
                    Case SymbolMode.ARZorange
                        SymbolToDraw = My.Resources.ARZorange
                    Case SymbolMode.ARZrot
                        SymbolToDraw = My.Resources.ARZrot
                End Select
                e.Graphics.DrawImage(SymbolToDraw, SymbolRect)
                SymbolToDraw.Dispose()
            End If
            '
        Catch ex As Exception

        End Try
    End Sub

    Public Property DrawBorder As Boolean
        Get
            Return _DrawBorder
        End Get
        Set(ByVal value As Boolean)
            ' Returning early on an unchanged value avoids a needless repaint.
            If value = _DrawBorder Then Exit Property
            _DrawBorder = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Visibility, caption and type of each button pass straight through to btn1, btn2 or btn3; the
    ''' three groups behave identically, and captions are trimmed the same way as Text.
    ''' </summary>
    Public Property Button1visible As Boolean
        Get
            Return btn1.Visible
        End Get
        Set(ByVal value As Boolean)
            btn1.Visible = value
        End Set
    End Property

    Public Property Button1Text As String
        Get
            Return btn1.Text
        End Get
        Set(ByVal value As String)
            btn1.Text = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Button1Type As QuavitoCciButtonTypes
        Get
            Return btn1.QuavitoButtonType
        End Get
        Set(ByVal value As QuavitoCciButtonTypes)
            btn1.QuavitoButtonType = value
        End Set
    End Property

    Public Property Button2visible As Boolean
        Get
            Return btn2.Visible
        End Get
        Set(ByVal value As Boolean)
            btn2.Visible = value
        End Set
    End Property

    Public Property Button2Text As String
        Get
            Return btn2.Text
        End Get
        Set(ByVal value As String)
            btn2.Text = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Button2Type As QuavitoCciButtonTypes
        Get
            Return btn2.QuavitoButtonType
        End Get
        Set(ByVal value As QuavitoCciButtonTypes)
            btn2.QuavitoButtonType = value
        End Set
    End Property

    Public Property Button3visible As Boolean
        Get
            Return btn3.Visible
        End Get
        Set(ByVal value As Boolean)
            btn3.Visible = value
        End Set
    End Property

    Public Property Button3Text As String
        Get
            Return btn3.Text
        End Get
        Set(ByVal value As String)
            btn3.Text = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Button3Type As QuavitoCciButtonTypes
        Get
            Return btn3.QuavitoButtonType
        End Get
        Set(ByVal value As QuavitoCciButtonTypes)
            btn3.QuavitoButtonType = value
        End Set
    End Property

    ''' <summary>
    ''' A mouse click and the button's own Enter event raise the same public event, so hosts handle
    ''' one event per button however the user chose it. The sender is this message control, not the
    ''' inner button.
    ''' </summary>
    Private Sub btn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1.Click
        RaiseEvent QuavitoButton1clicked(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The key arguments are not passed on, so hosts cannot tell an Enter press from a click.
    ''' </summary>
    Private Sub btn1_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles btn1.QuavitoEnterPressed
        RaiseEvent QuavitoButton1clicked(Me, New EventArgs)
    End Sub

    Private Sub btn2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn2.Click
        RaiseEvent QuavitoButton2clicked(Me, New EventArgs)
    End Sub

    Private Sub btn2_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles btn2.QuavitoEnterPressed
        RaiseEvent QuavitoButton2clicked(Me, New EventArgs)
    End Sub

    Private Sub btn3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn3.Click
        RaiseEvent QuavitoButton3clicked(Me, New EventArgs)
    End Sub

    Private Sub btn3_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles btn3.QuavitoEnterPressed
        RaiseEvent QuavitoButton3clicked(Me, New EventArgs)
    End Sub

End Class
