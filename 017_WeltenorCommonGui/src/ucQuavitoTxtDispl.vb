' Displays a text that may be larger than the control. RecalcData measures the text and decides
' which of the two scroll bars to show. If either bar shows, the text is painted into a bitmap
' that becomes the background of a picture box inside PnlPic, and the bars shift that box by
' negative offsets. Otherwise the box and bitmap are released and the text is painted straight
' onto the control. Size, font and text changes all remeasure and then repaint.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

#End Region

Public Class ucQuavitoTxtDispl
    Inherits UserControl

#Region "Declarations"

    Private _drwHlp As quavitoCciItemDraw = New quavitoCciItemDraw
    Private _ShowVertScrl As Boolean = False
    Private _ShowHrzScrl As Boolean = False
    ''' <summary>
    ''' Set while a paint pass runs, so a nested OnPaint call does nothing until the pass ends.
    ''' </summary>
    Private _DrwFlag As Boolean = False
    Private _PicTxt As System.Windows.Forms.PictureBox = Nothing
    Private _BMP As Bitmap = Nothing
    Private Test As String = String.Empty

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

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The flag is cleared in Finally, so an exception in this pass cannot block later paints.
        If Not _DrwFlag Then
            _DrwFlag = True
            Try
                If scrlBarH.Visible Or scrlBarV.Visible Then
                    Test = Test & _PicTxt.Left.ToString & "|" & scrlBarH.Max.ToString & vbCrLf
                    Me.BackColor = quavitoGuiColors.CtrlWindowBackground
                    If _BMP IsNot Nothing Then _BMP.Dispose()
                    ' A new bitmap is made on each pass, sized like the box. It is not cleared, so
                    ' the box's white BackColor shows through wherever the text leaves pixels
                    ' transparent.
                    _BMP = New Bitmap(_PicTxt.Width, _PicTxt.Height)
                    Dim grf As Graphics = Nothing
                    Try
                        grf = Graphics.FromImage(_BMP)
                        PaintText(grf)
                        _PicTxt.BackgroundImage = _BMP
                    Catch ex As Exception
                    Finally
                        If grf IsNot Nothing Then grf.Dispose()
                    End Try
                Else
                    ' Without scroll bars the text is drawn directly on the control's surface, so
                    ' its background is set to white.
                    Me.BackColor = Color.White
                    PaintText(e.Graphics)
                End If
            Catch ex As Exception
            Finally
                _DrwFlag = False
            End Try
        End If
    End Sub

    Private Sub ucQuavitoTxtDispl_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        RecalcData()
        Refresh()
    End Sub

    Private Sub ucQuavitoTxtDispl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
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
            If MyBase.Text.Equals(value) Then Exit Property
            MyBase.Text = value
            RecalcData()
            Me.Refresh()
        End Set
    End Property

#End Region

#Region "Private methods & properties"

    Private Sub PaintText(ByVal Grf As Graphics)
        Dim lBrush As Brush = Nothing
        Try
            lBrush = New SolidBrush(Color.Black)
            Grf.DrawString(Me.Text, Me.Font, lBrush, 0, 0)
        Catch ex As Exception
        Finally
            Try
                If (lBrush IsNot Nothing) Then
                    lBrush.Dispose()
                    lBrush = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Sub

    Private Sub RecalcData()
        Dim sz As SizeF
        Using g As Graphics = Me.CreateGraphics
            sz = g.MeasureString(Me.Text, Me.Font)
        End Using
        Dim newSZ As Size = New Size
        newSZ.Width = CInt(sz.Width)
        newSZ.Height = CInt(sz.Height)

        ' Visibility is settled in three steps because each bar takes space from the other: first
        ' the width, then the height less the horizontal bar, then the width again less the
        ' vertical bar. With a 200x100 client area, 16-pixel bars and 190x110 text, the horizontal
        ' bar starts hidden, the vertical bar shows, and the recheck against 184 pixels shows the
        ' horizontal bar too.
        scrlBarH.Visible = (newSZ.Width > Me.ClientRectangle.Width)
        If scrlBarH.Visible Then
            scrlBarV.Visible = (newSZ.Height > Me.ClientRectangle.Height - scrlBarH.Height)
        Else
            scrlBarV.Visible = (newSZ.Height > Me.ClientRectangle.Height)
        End If
        If scrlBarV.Visible Then scrlBarH.Visible = (newSZ.Width > Me.ClientRectangle.Width - scrlBarV.Width)

        If scrlBarH.Visible Or scrlBarV.Visible Then
            ' The box is created once, at 0,0, and kept while the text overflows; later calls only
            ' resize it.
            If _PicTxt Is Nothing Then
                _PicTxt = New System.Windows.Forms.PictureBox
                _PicTxt.Location = New Point(0, 0)
                _PicTxt.Name = "TxtDspl"
                _PicTxt.BackColor = Color.White
                PnlPic.Controls.Add(_PicTxt)
                _PicTxt.Visible = True
            End If
            _PicTxt.Size = newSZ
            PnlPic.Visible = True
            With scrlBarV
                If .Visible Then
                    .Min = 0
                    If scrlBarH.Visible Then
                        ' Max is set to the overflow beyond the visible area. In the example
                        ' above, 110 − (100 − 16) gives 26 vertically and 190 − (200 − 16) gives 6
                        ' horizontally.
                        .Max = newSZ.Height - (Me.ClientRectangle.Height - scrlBarH.Height)
                    Else
                        .Max = newSZ.Height - Me.ClientRectangle.Height
                    End If
                    .Value = 0
                End If
            End With

            With scrlBarH
                If .Visible Then
                    .Min = 0
                    If scrlBarV.Visible Then
                        .Max = newSZ.Width - (Me.ClientRectangle.Width - scrlBarV.Width)
                    Else
                        .Max = newSZ.Width - Me.ClientRectangle.Width
                    End If

                    .Value = 0
                End If
            End With
        Else
            ' When the text fits, the box and its bitmap are removed and disposed, so the next
            ' overflow starts with a fresh box at 0,0.
            PnlPic.Visible = False
            If _PicTxt IsNot Nothing Then
                PnlPic.Controls.Remove(_PicTxt)
                _PicTxt.Dispose()
                _PicTxt = Nothing
                If _BMP IsNot Nothing Then _BMP.Dispose()
                _BMP = Nothing
            End If
        End If

    End Sub

#Region "Scrollbar events"

    Private Sub scrlBarH_QuavitoScroll(ByVal Sender As Object, ByVal e As Common.Gui.quavitoCcScrollBarEventArgs) Handles scrlBarH.QuavitoScroll
        If _PicTxt IsNot Nothing Then
            ' The box moves left by the scroll value. At Value 6, the horizontal overflow in the
            ' example, the last 6 pixels of the text come into view.
            _PicTxt.Left = scrlBarH.Value * -1
        End If
    End Sub

    Private Sub scrlBarV_QuavitoScroll(ByVal Sender As Object, ByVal e As Common.Gui.quavitoCcScrollBarEventArgs) Handles scrlBarV.QuavitoScroll
        If _PicTxt IsNot Nothing Then
            _PicTxt.Top = scrlBarV.Value * -1
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
