' Vertical scrollbar control with 23-pixel up and down arrows around a track, where the slider's
' size and place follow Value within Min..Max. The Min, Max and Value setters keep Min <= Max and
' Value in range. StepWidth, WheelWidth and ShownItems keep the click and wheel steps no larger
' than one view. DrawSlider is called from OnPaint, from the Value setter once the handle exists,
' and from each mouse handler; it rebuilds the slider rectangle from Value unless a drag hands it
' a rectangle to draw as is. Arrow clicks, track presses, drags and wheel turns report changes
' through QuavitoValueChanged and QuavitoScroll.
Imports System.Windows.Forms
Imports System.Drawing

Public Class ccQuavitoScrollbarV
    Inherits Control

    '--Draw-Helper 
    Private ReadOnly _drwHlp As New quavitoCciItemDraw
    ''' <summary>
    ''' Track height in pixels, the client height minus both arrows. Every DrawSlider call that
    ''' places the slider from Value refreshes it.
    ''' </summary>
    Private _NettoLength As Int32 = 0
    '--
    Private _SldRct As Rectangle
    ''' <summary>
    ''' Pointer Y at the last press or drag step on the slider; MouseMove moves the slider by the
    ''' change from it.
    ''' </summary>
    Private _crntMouseVal As Integer
    '-Scrollbar_Properties
    Private _Min As Int32 = 0
    Private _Max As Int32 = 100
    Private _Step As Int32 = 10
    Private _WheelWidth As Int32 = 3
    Private _SliderDrawn As Boolean = True
    '-Scrollbar_Proc
    Private _Value As Int32 = 0
    ''' <summary>
    ''' Units covered by one view. It sets the slider's share of the track, caps Value during a drag
    ''' at Max - ShownItems + 1, and bounds StepWidth and WheelWidth.
    ''' </summary>
    Private _ShownItems As Int32 = 33


    Public Event QuavitoScroll As quavitoCcScrollBarScrollEventHandler
    Public Event QuavitoValueChanged As QuavitoCcScrollBarValueChangedEventHandler

    Public Sub New()
        '-Sets the default Pos of svb
        InitializeComponent()
        Me.MinimumSize = New Size(17, 50)
        Me.Size = New Size(17, 150)
        Me.DoubleBuffered = True
    End Sub


#Region "Properties"

    ''' <summary>
    ''' A Min above Max swaps the two, so the divisor Max - Min + 1 stays at least 1; Value is then
    ''' clamped without a redraw.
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
    ''' A Max below Min swaps the two, as in Min, and Value is clamped without a redraw.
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
            ' Non-positive widths are ignored, and larger ones are cut to ShownItems; 50 with
            ' ShownItems 33 becomes 33.
            If value > 0 Then
                _Step = value
                If _Step > _ShownItems Then _Step = _ShownItems
            End If
        End Set
    End Property

    Public Property WheelWidth As Int32
        'Führt unteren Balken weiter
        Get
            Return _WheelWidth
        End Get
        Set(value As Int32)
            ' Zero is allowed and keeps the wheel from moving Value; widths above ShownItems are
            ' cut to it.
            If value >= 0 Then
                _WheelWidth = value
                If _WheelWidth > _ShownItems Then _WheelWidth = _ShownItems
            End If
        End Set
    End Property

    Public Property Value As Int32
        Get
            Return _Value
        End Get
        Set(value As Int32)
            _Value = value
            If _Value < _Min Then _Value = _Min
            If _Value > _Max Then _Value = _Max
            ' Drawing waits for the window handle, so Value can be set before the control is
            ' shown, and the first paint then places the slider.
            If IsHandleCreated Then DrawSlider(Me.CreateGraphics)
        End Set
    End Property

    Public Property ShownItems As Int32
        Get
            Return _ShownItems
        End Get
        Set(value As Int32)
            ' Lowering ShownItems pulls StepWidth and WheelWidth down to it, so ShownItems 5 turns
            ' Step 10 into 5. Raising it leaves both unchanged.
            _ShownItems = value
            If _Step > _ShownItems Then _Step = _ShownItems
            If _WheelWidth > _ShownItems Then _WheelWidth = _ShownItems
        End Set
    End Property

#End Region


#Region "Paint functions"

    ''' <summary>
    ''' Each repaint places the slider from Value, replacing any position left by a drag.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        'draw bg
        With _drwHlp
            '-Pfeil oben
            .tmxDrawArrow(e.Graphics, New Rectangle(0, 0, Me.ClientSize.Width, 23),
                          quavitoCciDirection.Up)
            '-pfeil unten
            .tmxDrawArrow(e.Graphics, New Rectangle(0, Me.ClientSize.Height - 23,
                                                    Me.ClientSize.Width, 23),
                          quavitoCciDirection.Down)
            '-slider
            DrawSlider(e.Graphics)
        End With
    End Sub

    Private Sub DrawSlider(grf As Graphics, Optional Rct As Rectangle = Nothing)
        ' Without the rectangle of a drag, the slider is placed from Value: of the track's
        ' _NettoLength pixels it takes the share ShownItems / (Max - Min + 1) and starts at the
        ' share (Value - Min) / (Max - Min + 1), held inside the track.
        If Rct.IsEmpty Then
            ' Height 150, ShownItems 33, range 0..100 and Value 80 give _NettoLength 104 and Len
            ' 33. Pos is min(71, 8320 \ 101 = 82) = 71, so the slider sits at the bottom end, Y 94
            ' to 127.
            _NettoLength = Me.ClientSize.Height - 46
            Dim Len As Int32 = Math.Min(_NettoLength, _NettoLength * _ShownItems \ (_Max - _Min + 1))
            Dim Pos As Int32 = Math.Max(0, Math.Min(_NettoLength - Len, _NettoLength * (_Value - _Min) \ (_Max - _Min + 1)))
            _SldRct = New Rectangle(0, 23 + Pos, Me.ClientSize.Width, Len)
        End If
        With _drwHlp
            '-Slider bg
            '-slider
            .tmxDrawScrbSlideBar(grf, New Rectangle(0, 23, Me.ClientSize.Width, Me.ClientSize.Height - 46))
            .tmxDrawScrbSlider(grf, _SldRct, True)
        End With
    End Sub


#End Region


#Region "Scrollbar-Mode"

    ''' <summary>
    ''' Clicks above Y 23 or below Height - 23 step Value by StepWidth through the clamping setter;
    ''' clicks on the track change nothing here.
    ''' </summary>
    Private Sub quavitoScrollbarV_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        'calc new value
        Dim OldValue As Int32 = _Value
        Dim OldSliderY As Int32 = _SldRct.Y

        If e.Y < 23 Then
            Me.Value -= _Step
            DrawSlider(Me.CreateGraphics)
        ElseIf e.Y > Me.ClientSize.Height - 23 Then
            Me.Value += _Step
            DrawSlider(Me.CreateGraphics)
        End If
        If _Value <> OldValue Then RaiseEvent QuavitoValueChanged(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
        If OldSliderY <> _SldRct.Y Then RaiseEvent QuavitoScroll(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
    End Sub

    Private Sub quavitoScrollbarV_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If Not Me.Focused Then Me.Focus()
        ' Old value and slider top are kept so that the press can report what it changed after
        ' redrawing.
        Dim OldValue As Int32 = _Value
        Dim OldSliderY As Int32 = _SldRct.Y

        'Slider
        Dim _Crn As Int32 = e.Y
        ' Presses on either arrow zone are left to MouseClick.
        If _Crn >= 0 AndAlso _Crn <= 23 Then Exit Sub

        If _Crn >= Me.ClientSize.Height - 23 AndAlso _Crn <= Me.ClientSize.Height Then Exit Sub
        ' A press on the track outside the slider moves the slider's top there and Value with it:
        ' height 150, Y 100, range 0..100 gives (100 - 23) * 101 \ 104 = 74.
        If Not (e.Y > _SldRct.Y And e.Y < _SldRct.Y + _SldRct.Height) Then
            'turn slider to pos
            _Value = _Min + (e.Y - 23) * (_Max - _Min + 1) \ (Me.ClientSize.Height - 46)
        Else
            ' The press landed on the slider, so its Y becomes the drag anchor for MouseMove.
            _crntMouseVal = e.Y
        End If
        'draw movement
        DrawSlider(Me.CreateGraphics)
        ' Each event fires only on a real change: ValueChanged for Value, Scroll for the slider's
        ' top pixel.
        If _Value <> OldValue Then RaiseEvent QuavitoValueChanged(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
        If OldSliderY <> _SldRct.Y Then RaiseEvent QuavitoScroll(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
    End Sub

    ''' <summary>
    ''' Drags only with the left button and only while the pointer stays inside the slider, so a
    ''' drag has to start with a MouseDown on the slider.
    ''' </summary>
    Private Sub quavitoScrollbarV_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not Me.Focused Then Me.Focus()
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim OldValue As Int32 = _Value
            Dim OldSliderY As Int32 = _SldRct.Y

            Dim _Crn As Int32 = e.Y
            If _Crn >= 0 AndAlso _Crn <= 23 Then Exit Sub
            If _Crn >= Me.ClientSize.Height - 23 AndAlso _Crn <= Me.ClientSize.Height Then Exit Sub

            'Test for grb
            If e.Y > _SldRct.Y And e.Y < _SldRct.Y + _SldRct.Height Then
                Dim _CrntY As Int32 = e.Y
                ' The new top is the old top plus the pointer's Y change since the last step,
                ' which keeps the grab point on the slider.
                Dim _CrnSldY As Int32 = _SldRct.Y + (_CrntY - _crntMouseVal)
                _crntMouseVal = e.Y

                'adjust start Pnt
                If _CrnSldY < 23 Then
                    ' Keeps the slider's top between 23 and Height - 23 - slider height.
                    _CrnSldY = 23
                ElseIf _CrnSldY > Me.ClientSize.Height - 23 - _SldRct.Height Then
                    _CrnSldY = Me.ClientSize.Height - 23 - _SldRct.Height
                End If
                'set new val
                _SldRct.Y = _CrnSldY

                ' The moved rectangle is drawn as is rather than rebuilt from Value.
                DrawSlider(Me.CreateGraphics, _SldRct)

                'calc value 
                _Value = _Min + (_CrnSldY - 23) * (_Max - _Min + 1) \ (Me.ClientSize.Height - 46)

                ' A slider top of 100 in a 150-high bar gives (100 - 23) * 101 \ 104 = 74. This is
                ' above the last full view, 68 for 0..100 with 33 shown, so it becomes 68.
                If _Value > _Max - _ShownItems + 1 Then _Value = _Max - _ShownItems + 1

                If _Value <> OldValue Then RaiseEvent QuavitoValueChanged(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
                ' Follows pixel movement, so it can fire while integer division leaves Value
                ' unchanged.
                If OldSliderY <> _SldRct.Y Then RaiseEvent QuavitoScroll(Me, New quavitoCcScrollBarEventArgs(_Value, OldValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Negative Delta raises Value by WheelWidth, and positive Delta lowers it. Both events fire
    ''' only on a real change, QuavitoScroll first.
    ''' </summary>
    Private Sub quavitoScrollbarV_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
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
