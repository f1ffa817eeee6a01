''' <summary>
''' Draws a horizontal progress bar. A green-to-blue gradient fills the whole area, a gray gradient
''' covers the part right of the current value, and the Text is centered on top in white. Bounds and
''' value live in three integer fields. Setting CurrentValue clamps it and repaints at once through
''' CreateGraphics, while OnPaint redraws the same way on normal paint requests. Before the cover is
''' measured, ChkVals swaps reversed bounds and re-clamps the value.
''' </summary>
Public Class UcQuavitoPrgBar

    Private _drwHlp As quavitoCciItemDraw
    Private _MinVal As Integer
    Private _MaxVal As Integer
    Private _CrntVal As Integer

    Public Sub New()
        MyBase.New()
        _drwHlp = New quavitoCciItemDraw
        _MinVal = 0
        _MaxVal = 100
        _CrntVal = 0
        Me.InitializeComponent()
    End Sub

    Public Property MinimunValue As Integer
        Get
            Return _MinVal
        End Get
        Set(ByVal Value As Integer)
            _MinVal = Value
        End Set
    End Property

    Public Property MaximumValue As Integer
        Get
            Return _MaxVal
        End Get
        Set(ByVal Value As Integer)
            _MaxVal = Value
        End Set
    End Property

    Public Property CurrentValue As Integer
        Get
            Return _CrntVal
        End Get
        Set(ByVal Value As Integer)
            Dim nVal As Integer = 0
            ' Clamps against the bounds as they are now; with 0..100, 150 is stored as 100 and -5
            ' as 0.
            Select Case Value
                Case Is < _MinVal : nVal = _MinVal
                Case Is > _MaxVal : nVal = _MaxVal
                Case Else : nVal = Value
            End Select
            ' Draws only when the stored value really changes, so assigning the same value again
            ' paints nothing.
            If _CrntVal <> nVal Then
                _CrntVal = nVal
                'Neu zeichnen
                Using g As Graphics = Me.CreateGraphics
                    ' Paints straight onto a new Graphics so the bar updates immediately instead
                    ' of waiting for the next paint message.
                    PaintValue(g)
                End Using
            End If
        End Set
    End Property

    'Für die Visual-Studio Designer Eigenschaften
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            ' Forces an immediate repaint so the new caption shows on the bar.
            Me.Refresh()
        End Set
    End Property

#Region "Paint"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        PaintValue(e.Graphics)
    End Sub

    Private Sub ChkVals()
        ' Swapping keeps the range non-negative, so nTotal below is never negative.
        If _MaxVal < _MinVal Then
            Dim t As Integer = _MinVal
            _MinVal = _MaxVal
            _MaxVal = t
        End If
        Select Case _CrntVal
            Case Is < _MinVal : _CrntVal = _MinVal
            Case Is > _MaxVal : _CrntVal = _MaxVal
        End Select
    End Sub

    Private Function GetCoverRect(ByVal Grf As Graphics) As Rectangle
        'Prüfung vorab
        ChkVals()

        'Was nicht verdeckt gezeichnet wird
        Dim nTotal As Integer = _MaxVal - _MinVal
        ' Equals _CrntVal - _MinVal. Example: width 202, range 0..100, value 25 gives nVl 25 and
        ' nCoverWidth CInt(200 * 0.25) + 1 = 51, so the cover starts 51 pixels in and is 149 wide.
        Dim nVl As Integer = nTotal - (_MaxVal - _CrntVal)
        Dim nCoverWidth As Integer
        'Prozentzahl
        nCoverWidth = CInt((Me.ClientRectangle.Width - 2) * (nVl / nTotal)) + 1
        'Rect
        Return New Rectangle(Me.ClientRectangle.X + nCoverWidth, Me.ClientRectangle.Y + 1, Me.ClientRectangle.Width - 2 - nCoverWidth, Me.ClientRectangle.Height - 2)
    End Function

    'Zeichnet den Fortschrittsbalken
    Private Sub PaintValue(ByVal grf As Graphics)

        Dim rect As Rectangle
        Dim rectCvr As Rectangle

        Dim brsF As Brush = Nothing '"Drawing2D.LinearGradientBrush"
        Dim brsG As Brush = Nothing '"Drawing2D.LinearGradientBrush"
        Dim brsT As Brush = Nothing
        Dim pnB As Pen = Nothing
        Dim sTxt As StringFormat = Nothing

        Try

            'Farben-Rechteck und Verlauf
            rect = New Rectangle(Me.ClientRectangle.X + 1, Me.ClientRectangle.Y + 1, Me.ClientRectangle.Width - 2, Me.ClientRectangle.Height - 2)
            brsF = New Drawing2D.LinearGradientBrush(rect, quavitoGuiColors.QuavitoGreen, quavitoGuiColors.QuavitoBlue, Drawing2D.LinearGradientMode.Horizontal)
            grf.FillRectangle(brsF, rect)

            'Deckende Fläche
            If (_MaxVal - _MinVal) = 0 Then
                ' A zero range would make GetCoverRect divide by zero, so the whole bar is grayed
                ' instead.
                rectCvr = rect
            Else
                rectCvr = GetCoverRect(grf)
            End If

            ' At the maximum the cover width works out negative (200 - 201 = -1 for width 202), so
            ' no gray is drawn and the full gradient shows.
            If rectCvr.Width > 0 Then
                brsG = New Drawing2D.LinearGradientBrush(rectCvr, quavitoGuiColors.QuavitoGray, quavitoGuiColors.CtrlBckgdEnd, Drawing2D.LinearGradientMode.Vertical)
                grf.FillRectangle(brsG, rectCvr)
            End If

            'Rahmen
            pnB = New Pen(quavitoGuiColors.CtrlBorder, 2)
            grf.DrawRectangle(pnB, Me.ClientRectangle)

            'Text
            If Not String.IsNullOrEmpty(MyBase.Text) Then
                brsT = New SolidBrush(Color.White)
                sTxt = _drwHlp.GetFormatClass(ContentAlignment.MiddleCenter)
                'Malen
                grf.DrawString(MyBase.Text, MyBase.Font, brsT, rect, sTxt)
            End If

        Catch ex As Exception

        Finally
            ' Releases the brushes and pen created above whether drawing succeeded or threw.
            If brsG IsNot Nothing Then brsG.Dispose()
            If brsF IsNot Nothing Then brsF.Dispose()
            If pnB IsNot Nothing Then pnB.Dispose()
            If brsT IsNot Nothing Then brsT.Dispose()
        End Try
    End Sub

#End Region

End Class
