''' <summary>
''' A transparent control that draws a red rectangle crossed by both diagonals, with its Text
''' centred in italic Arial; all drawing happens in OnPaintBackground, which OnPaint calls, and a
''' resize triggers a repaint at the new size.
''' </summary>
Public Class ucDelMarkerExt
    Inherits Control

    Private Const cFONTSIZE As Single = 20

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetStyle(ControlStyles.UserPaint, True)
        ' Setting BackColor to Transparent throws unless this style is enabled first.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent

    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Me.InvokePaintBackground(Me, e)
        Exit Sub

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = pevent.Graphics
        Dim rslvRect As New RectangleF(0, 0, Me.ClientSize.Width, Me.ClientSize.Height)
        g.FillRectangle(Brushes.Transparent, rslvRect)
        Dim penRed As New Pen(Color.Red, 3)
        Dim brushRed As Brush = Brushes.Red
        Dim fontArialRed As Font = New Font("Arial", cFONTSIZE, FontStyle.Italic)
        ' The width limit wraps long text to the client width, so the centred rectangle stays
        ' inside the control.
        Dim brushWidth As SizeF = g.MeasureString(Me.Text, fontArialRed, Me.ClientSize.Width, StringFormat.GenericDefault)
        ' For a 200x100 client and 80x30 text, the text box starts at (60,35).
        Dim strRect As New RectangleF((Me.ClientSize.Width - brushWidth.Width) / 2, (Me.ClientSize.Height - brushWidth.Height) / 2, brushWidth.Width, brushWidth.Height)
        g.DrawRectangle(penRed, 1, 1, Me.ClientSize.Width - 3, Me.ClientSize.Height - 3)
        g.DrawLine(penRed, 1, 1, Me.ClientSize.Width - 3, Me.ClientSize.Height - 3)
        g.DrawLine(penRed, 1, Me.ClientSize.Height - 3, Me.ClientSize.Width - 3, 1)

        g.DrawString(Me.Text, fontArialRed, brushRed, strRect)
        ' The font and pen are created on each paint, so they are disposed here, but the shared
        ' stock brush is not.
        fontArialRed.Dispose()
        penRed.Dispose()

    End Sub
    Private Sub ucDelMarkerExt_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move

    End Sub

    Private Sub ucDelMarkerExt_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Invalidate()
    End Sub
End Class
