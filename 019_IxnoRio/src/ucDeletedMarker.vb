''' <summary>
''' Paints a deleted marker: a red frame with a red X joining its corners, and the control's Text,
''' set to a fixed German label on load, centred over it in red 20-point italic Arial.
''' </summary>
Public Class ucDeletedMarker
    Private Const cFONTSIZE As Single = 20.0F

    Private _IsInternal As Boolean = False

    Private Sub ucDeletedMarker_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Text = "Gelöscht!"
    End Sub

    Private Sub ucDeletedMarker_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        With e.Graphics
            Dim laufPen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Red, 3.0F)
            Dim laufBrush As System.Drawing.Brush = System.Drawing.Brushes.Red
            Dim laufFont As System.Drawing.Font = New System.Drawing.Font("Arial", cFONTSIZE, System.Drawing.FontStyle.Italic)

            ' Background goes first so the frame, X and text are drawn over it.
            InvokePaintBackground(Me, e)

            Dim laufSizeF As SizeF
            ' Using the client width as wrap width lets long text wrap, so the measured height
            ' grows to fit.
            laufSizeF = .MeasureString(Me.Text, laufFont, Me.ClientSize.Width, StringFormat.GenericDefault)

            ' Centres the text, e.g. client 200×100 with text 120×30 gives origin (40, 35).
            Dim laufRectF As New System.Drawing.RectangleF((Me.ClientSize.Width - laufSizeF.Width) / 2.0F, (Me.ClientSize.Height - laufSizeF.Height) / 2.0F, laufSizeF.Width, laufSizeF.Height)

            .DrawRectangle(laufPen, 1, 1, Me.ClientSize.Width - 3, Me.ClientSize.Height - 3)
            .DrawLine(laufPen, 1, 1, Me.ClientSize.Width - 3, Me.ClientSize.Height - 3)
            .DrawLine(laufPen, 1, Me.ClientSize.Height - 3, Me.ClientSize.Width - 3, 1)

            .DrawString(Me.Text, laufFont, laufBrush, laufRectF)

            ' Pen and font are created on every paint, so they are disposed here; the brush is
            ' shared and is not disposed.
            laufPen.Dispose()
            laufFont.Dispose()
        End With
    End Sub

End Class
