' Draws a title strip: a vertical colour gradient between two border lines, with the text centred
' on it. Colours and font are fixed in the constructor, the colour setters ignore assignments, and
' changing Text repaints at once.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

#End Region

Public Class ccTitleLable
    Inherits Control

    Private _drwHlp As quavitoCciItemDraw = New quavitoCciItemDraw
    Private _drwRct As ccQuavitoDrawRndRect = New ccQuavitoDrawRndRect

#Region "Standard Vb.Net code"

    Public Sub New()
        MyBase.New()
        'Dieser Aufruf ist für den Windows.Forms-Formular-Designer erforderlich.
        InitializeComponent()
        ' Assigned through MyBase because this class's own BackColor and ForeColor setters discard
        ' their value.
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
        MyBase.Font = New Font("Arial", 14.0, FontStyle.Regular)
        MyBase.ForeColor = quavitoGuiColors.CtrlFontActive
    End Sub

#End Region

#Region "Control overriden code"
    ''' <summary>
    ''' The setter is empty, so assignments from the designer or from callers leave the
    ''' constructor's colour in place.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim lBrush As Brush = Nothing
        Dim pTc As Pen = Nothing
        Dim bTh As Brush = Nothing
        Try
            ' Rct leaves 2 pixels above and below the band. A 300x30 client area gives a
            ' 0,2,300,26 band, and the border lines at y=1 and y=29 fall in those strips. With a
            ' client height of 4 or less the band has no height, the gradient brush constructor
            ' throws, and the catch skips the rest of the paint.
            Dim Rct As Rectangle = New Rectangle(ClientRectangle.X, _
                                                 ClientRectangle.Y + 2, _
                                                 ClientRectangle.Width, _
                                                 ClientRectangle.Height - 4)
            lBrush = New Drawing2D.LinearGradientBrush(Rct, _
                                                       quavitoGuiColors.CtrlActiveStart, _
                                                       quavitoGuiColors.CtrlActiveEnd, _
                                                       Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(lBrush, Rct)
            'Draw 3D Outside border
            pTc = New Pen(quavitoGuiColors.CtrlBorder, 2.0)
            With ClientRectangle
                e.Graphics.DrawLine(pTc, .X, .Y + 1, .Right, .Y + 1)
                e.Graphics.DrawLine(pTc, .X, .Bottom - 1, .Right, .Bottom - 1)
            End With

            bTh = New System.Drawing.SolidBrush(Me.ForeColor)
            Dim format As StringFormat = _drwHlp.GetFormatClass(Drawing.ContentAlignment.MiddleCenter)
            e.Graphics.DrawString(MyBase.Text, MyBase.Font, bTh, Rct, format)
        Catch ex As Exception

        Finally
            ' Disposed here so that an exception part way through still releases every drawing
            ' object already created.
            If Not lBrush Is Nothing Then lBrush.Dispose()
            If Not pTc Is Nothing Then pTc.Dispose()
            If Not bTh Is Nothing Then bTh.Dispose()
        End Try
    End Sub

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.[Visible])> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' Refresh repaints synchronously, so the new title is visible before the setter
            ' returns.
            Refresh()
        End Set
    End Property

#End Region

End Class
