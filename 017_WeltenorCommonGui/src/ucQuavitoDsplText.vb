' Shows a text in a picture box that is sized to the measured text plus a 10-pixel margin, with
' the text drawn black on white into a bitmap. RecalcData must run before DrawText, because
' DrawText sizes the bitmap from the box. When the text is larger than the control, dragging with
' the left mouse button moves the box, and the cursor becomes a move cursor.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

#End Region

Public Class ucQuavitoDsplText
    Inherits UserControl

#Region "Declarations"

    ''' <summary>
    ''' Mouse position at the previous drag step. Each move shifts the box by the difference and
    ''' then stores the new position.
    ''' </summary>
    Private _LastPoint As Point = Nothing
    Private _MOuseDown As Boolean = False
    Private _BMP As Bitmap
    ''' <summary>
    ''' True when the measured box exceeds the client area in either direction. It enables dragging
    ''' and the move cursor, and it changes only in RecalcData.
    ''' </summary>
    Private _IsBigger As Boolean = False

#End Region

#Region "Standard Vb.Net code"

    Public Sub New()
        MyBase.New()
        'Dieser Aufruf ist für den Windows.Forms-Formular-Designer erforderlich.
        InitializeComponent()
    End Sub

#End Region

#Region "Control specific code"

#Region "Events"

    Private Sub ucQuavitoDsplText_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        RecalcData()
        DrawText()
        Refresh()
    End Sub

    Private Sub ucQuavitoDsplText_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = MouseButtons.Left Then
            _MOuseDown = True
            _LastPoint = e.Location
        End If
    End Sub

    Private Sub ucQuavitoDsplText_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        If _IsBigger Then
            Me.Cursor = Cursors.SizeAll
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ucQuavitoDsplText_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ucQuavitoDsplText_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If _IsBigger Then
            If e.Button = MouseButtons.Left And _MOuseDown Then
                ' The box moves opposite to the mouse: moving the mouse from x=40 to x=45 moves
                ' the box 5 pixels left.
                PicTxt.Left += (_LastPoint.X - e.Location.X)
                PicTxt.Top += (_LastPoint.Y - e.Location.Y)
                _LastPoint = e.Location
            End If
        End If
    End Sub

    Private Sub ucQuavitoDsplText_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If e.Button = MouseButtons.Left Then
            _MOuseDown = False
        End If
    End Sub

    ''' <summary>
    ''' Only remeasures: the text and font are unchanged, so the existing bitmap still fits, and
    ''' only the drag flag needs updating.
    ''' </summary>
    Private Sub ucQuavitoDsplText_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        RecalcData()
        Refresh()
    End Sub

#End Region

#Region "Properties"

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.[Visible])> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' An unchanged value returns early, skipping the remeasure and the redraw.
            If MyBase.Text.Equals(value) Then Exit Property
            MyBase.Text = value
            RecalcData()
            DrawText()
        End Set
    End Property

#End Region

#Region "Private methods & properties"

    Private Sub DrawText()
        Dim grf As Graphics = Nothing
        Dim br As Brush = Nothing
        Try
            ' The old bitmap is detached from the box before it is disposed, so the box never
            ' holds a disposed image.
            PicTxt.BackgroundImage = Nothing
            If (_BMP IsNot Nothing) Then _BMP.Dispose()
            _BMP = Nothing
            ' Subtracting the 10-pixel margin that RecalcData added makes the bitmap match the
            ' measured text. For example, text measuring 120.4 by 18.6 rounds to 120x19, which
            ' gives a 130x29 box and a 120x19 bitmap.
            _BMP = New Bitmap(PicTxt.Width - 10, PicTxt.Height - 10)
            grf = Graphics.FromImage(_BMP)
            grf.Clear(Color.White)

            br = New SolidBrush(Color.Black)

            grf.DrawString(Me.Text, Me.Font, br, 0, 0)

            PicTxt.BackgroundImage = _BMP
        Catch ex As Exception
        Finally
            If (grf IsNot Nothing) Then
                grf.Dispose()
                grf = Nothing
            End If
            If (br IsNot Nothing) Then
                br.Dispose()
                br = Nothing
            End If
        End Try
        PicTxt.Invalidate()
    End Sub

    Private Sub RecalcData()
        Dim sz As SizeF
        Using g As Graphics = Me.CreateGraphics()
            sz = g.MeasureString(Me.Text, Me.Font)
        End Using
        Dim newSZ As Size = New Size
        newSZ.Width = CInt(sz.Width) + 10
        newSZ.Height = CInt(sz.Height) + 10
        PicTxt.Size = newSZ
        If newSZ.Width > Me.ClientRectangle.Width Or newSZ.Height > Me.ClientRectangle.Height Then
            _IsBigger = True
        Else
            _IsBigger = False
        End If
    End Sub

#End Region

#End Region

End Class
