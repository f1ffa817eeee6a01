' Horizontal scrollbar control with a 23-pixel arrow button at each end and a slider on the track
' between them, all drawn by a shared draw helper. The Min, Max and Value setters keep Value
' inside Min..Max. DrawSlider turns Value into the slider's place and width, and OnPaint and each
' mouse handler call it. Arrow clicks and wheel turns move Value through the Value property, while
' presses and drags on the track work on the slider rectangle's pixels and derive Value from them.
' Arrow clicks, drags and wheel turns report changes through QuavitoValueChanged and
' QuavitoScroll, passing the new and the old value.
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing

Public Class ccQuavitoScrollbarH
    Inherits Control

    '--Draw-Helper 
    Private ReadOnly _drwHlp As New quavitoCciItemDraw
    '--
    Private _SldRct As Rectangle
    ''' <summary>
    ''' Pointer X at the last press or drag step on the slider. MouseMove moves the slider by the
    ''' distance from this X, so a drag relies on MouseDown having set it on the slider first.
    ''' </summary>
    Private _crntMouseVal As Integer
    '-Scrollbar_Properties
    Private _Min As Int32 = 0
    Private _Max As Int32 = 100
    ''' <summary>
    ''' Value change per arrow click; the setter ignores zero and negative widths.
    ''' </summary>
    Private _Step As Int32 = 10
    ''' <summary>
    ''' Value change per wheel notch; zero is accepted and leaves the wheel without effect.
    ''' </summary>
    Private _WheelWidth As Int32 = 3

    '-Scrollbar_Proc
    Private _Value As Int32 = 0
    ''' <summary>
    ''' Units covered by one view. It sets the slider's share of the track and, during a drag, caps
    ''' Value at Max - ShownItems + 1 (68 for 0..100 with 33).
    ''' </summary>
    Private _ShownItems As Int32 = 33


    Public Event QuavitoScroll As quavitoCcScrollBarScrollEventHandler
    Public Event QuavitoValueChanged As QuavitoCcScrollBarValueChangedEventHandler

    Public Sub New()
        '-Sets the default Pos of svb
        InitializeComponent()
        Me.MinimumSize = New Size(100, 25)
        Me.Size = New Size(150, 25)
        Me.DoubleBuffered = True
    End Sub


#Region "Properties"

    ''' <summary>
    ''' A Min above Max swaps the two, so Min &lt;= Max holds and DrawSlider's divisor Max - Min + 1
    ''' stays at least 1. For example, Min 150 with Max 100 gives Min 100 and Max 150. Value is then
    ''' clamped, but nothing is redrawn.
    ''' </summary>
    Public Property Min As Int32
        Get
            Return _Min
        End Get
        Set(value As Int32)
            _Min = value
            If _Min > _Max Then
                Dim Swapped As Int32 = _Min
                _Min = _Max
                _Max = Swapped
            End If
            If _Value < _Min Then _Value = _Min
            If _Value > _Max Then _Value = _Max
        End Set
    End Property

    ''' <summary>
    ''' A Max below Min swaps the two, as in Min, then Value is clamped without a redraw.
    ''' </summary>
    Public Property Max As Int32
        Get
            Return _Max
        End Get
        Set(value As Int32)
            _Max = value
            If _Max < _Min Then
                Dim Swapped As Int32 = _Max
                _Max = _Min
                _Min = Swapped
            End If
            If _Value < _Min Then _Value = _Min
            If _Value > _Max Then _Value = _Max
        End Set
    End Property

    Public Property StepWidth As Int32
        'Führt unteren Balken weiter
        Get
            Return _Step
        End Get
        Set(value As Int32)
            If value > 0 Then _Step = value
        End Set
    End Property

    Public Property WheelWidth As Int32
        'Führt unteren Balken weiter
        Get
            Return _WheelWidth
        End Get
        Set(value As Int32)
            If value >= 0 Then _WheelWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Clamps to Min..Max and redraws the slider at once through CreateGraphics. It raises no
    ''' event, so the mouse handlers compare old and new Value themselves.
    ''' </summary>
    Public Property Value As Int32
        Get
            Return _Value
        End Get
        Set(value As Int32)
            _Value = value
            If _Value < _Min Then _Value = _Min
            If _Value > _Max Then _Value = _Max
            DrawSlider(Me.CreateGraphics)
        End Set
    End Property

    Public Property ShownItems As Int32
        Get
            Return _ShownItems
        End Get
        Set(value As Int32)
            ' Taken as given, with no check and no redraw.
            _ShownItems = value
        End Set
    End Property

#End Region


#Region "Paint functions"

    ''' <summary>
    ''' Each repaint recomputes the slider from Value, so a position left by a drag is replaced by
    ''' the one Value implies.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        'draw bg
        With _drwHlp
            '-Pfeil links
            .tmxDrawArrow(e.Graphics, New Rectangle(0, 0, 23,
                                                    Me.ClientSize.Height), quavitoCciDirection.Left)
            '-Pfeil rechts
            .tmxDrawArrow(e.Graphics, New Rectangle(Me.ClientSize.Width - 23,
                                                    0, 23, Me.ClientSize.Height), quavitoCciDirection.Right)
            '-slider
            DrawSlider(e.Graphics)
        End With
    End Sub

    Private Sub DrawSlider(grf As Graphics, Optional Rct As Rectangle = Nothing)
        ' Without the rectangle of a drag, the slider is placed from Value: of the track it takes
        ' the share ShownItems / (Max - Min + 1) and starts at the share (Value - Min) / (Max -
        ' Min + 1), held inside the track.
        If Rct.IsEmpty Then
            ' Track width between the two 23-pixel arrows. Width 150, ShownItems 33, range 0..100
            ' and Value 50 give Trk 104 and Len 3432 \ 101 = 33. Pos is min(71, 5200 \ 101 = 51) =
            ' 51, so the slider spans X 74 to 107.
            Dim Trk As Int32 = Me.ClientSize.Width - 46
            Dim Len As Int32 = Math.Min(Trk, Trk * _ShownItems \ (_Max - _Min + 1))
            Dim Pos As Int32 = Math.Max(0, Math.Min(Trk - Len, Trk * (_Value - _Min) \ (_Max - _Min + 1)))
            _SldRct = New Rectangle(23 + Pos, 0, Len, Me.ClientSize.Height)
        End If
        With _drwHlp
            '-Slider bg
            .tmxDrawScrbSlideBar(grf, New Rectangle(23, 0, Me.ClientSize.Width - 46, Me.ClientSize.Height))
            .tmxDrawScrbSlider(grf, _SldRct, False)
        End With
    End Sub


#End Region


#Region "Scrollbar-Mode"

    ''' <summary>
    ''' Clicks left of X 23 or right of Width - 23 step Value by StepWidth through the setter, which
    ''' clamps and redraws; clicks on the track change nothing here.
    ''' </summary>
    Private Sub quavitoScrollbarH_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        'links/rechts
        Dim OldValue As Int32 = _Value
        Dim OldSliderY As Int32 = _SldRct.Y

        If e.X < 23 Then
            Me.Value -= _Step
            DrawSlider(Me.CreateGraphics)
        ElseIf e.X > Me.ClientSize.Width - 23 Then
            Me.Value += _Step
            DrawSlider(Me.CreateGraphics)
        End If
        ' Fires only when the clamped Value really moved, so a click at either end of the range
        ' stays silent.
        If _Value <> OldValue Then RaiseEvent QuavitoValueChanged(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
        If OldSliderY <> _SldRct.Y Then RaiseEvent QuavitoScroll(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
    End Sub

    Private Sub quavitoScrollbarH_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If Not Me.Focused Then Me.Focus()

        'Slider
        Dim _Crn As Int32 = e.X
        If _Crn >= 0 AndAlso _Crn <= 23 Then Exit Sub

        ' Arrow zones are left to MouseClick. With X limited to 24..Width - 24, the value computed
        ' below stays inside Min..Max, because (Trk - 1) * n \ Trk is at most n - 1.
        If _Crn >= Me.ClientSize.Width - 23 AndAlso _Crn <= Me.ClientSize.Width Then Exit Sub

        ' A press on the track outside the slider moves the slider's start there and Value with
        ' it: width 150, X 60, range 0..100 gives (60 - 23) * 101 \ 104 = 35.
        If Not (e.X > _SldRct.X And e.X < _SldRct.X + _SldRct.Width) Then
            'turn slider to pos
            _Value = _Min + (e.X - 23) * (_Max - _Min + 1) \ (Me.ClientSize.Width - 46)
        Else
            ' The press landed on the slider, so its X becomes the drag anchor for MouseMove.
            _crntMouseVal = e.X
        End If
        'draw movement
        DrawSlider(Me.CreateGraphics)

    End Sub

    ''' <summary>
    ''' Drags only with the left button and only while the pointer is inside the slider. The slider
    ''' moves by the pointer's X change since _crntMouseVal, so the grab point on the slider is
    ''' kept.
    ''' </summary>
    Private Sub quavitoScrollbarH_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not Me.Focused Then Me.Focus()
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim OldValue As Int32 = _Value
            Dim OldSliderX As Int32 = _SldRct.X

            Dim _Crn As Int32 = e.X
            If _Crn >= 0 AndAlso _Crn <= 23 Then Exit Sub
            If _Crn >= Me.ClientSize.Width - 23 AndAlso _Crn <= Me.ClientSize.Width Then Exit Sub

            'ClickedOnSlider
            If e.X > _SldRct.X And e.X < _SldRct.X + _SldRct.Width Then
                Dim _CrntX As Int32 = e.X
                Dim _CrnSldX As Int32 = _SldRct.X + (_CrntX - _crntMouseVal)
                _crntMouseVal = e.X

                'adjust start Pnt
                If _CrnSldX < 23 Then
                    ' Keeps the slider's left edge between 23 and Width - 23 - slider width.
                    _CrnSldX = 23
                ElseIf _CrnSldX > Me.ClientSize.Width - 23 - _SldRct.Width Then
                    _CrnSldX = Me.ClientSize.Width - 23 - _SldRct.Width
                End If

                _SldRct.X = _CrnSldX

                ' Passing the moved rectangle makes DrawSlider draw it as is instead of
                ' recomputing it from Value.
                DrawSlider(Me.CreateGraphics, _SldRct)

                'calc value 
                _Value = _Min + (_CrnSldX - 23) * (_Max - _Min + 1) \ (Me.ClientSize.Width - 46)
                ' A slider left edge at 60 in a 150-wide bar gives (60 - 23) * 101 \ 104 = 35.
                ' Values above the last full view, 68 for 0..100 with 33 shown, are cut to it.
                If _Value > _Max - _ShownItems + 1 Then _Value = _Max - _ShownItems + 1
                If _Value <> OldValue Then RaiseEvent QuavitoValueChanged(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
                ' Follows pixel movement, so it can fire even when integer division leaves Value
                ' unchanged.
                If OldSliderX <> _SldRct.X Then RaiseEvent QuavitoScroll(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A wheel turn with negative Delta raises Value by WheelWidth, and a positive one lowers it.
    ''' The setter clamps and draws, and both events fire only on a real change, QuavitoScroll
    ''' first.
    ''' </summary>
    Private Sub quavitoScrollbarH_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim OldValue As Int32 = _Value
        If e.Delta < 0 Then
            Me.Value += _WheelWidth
        ElseIf e.Delta > 0 Then
            Me.Value -= _WheelWidth
        End If

        If _Value <> OldValue Then
            Me.DrawSlider(Me.CreateGraphics())
            RaiseEvent QuavitoScroll(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
            RaiseEvent QuavitoValueChanged(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
        End If
    End Sub

#End Region

End Class
