Namespace Global.Weltenor.Common.Gui

    ''' <summary>
    ''' Gauge of frmPrgrInfo that shows the data speed: a bar from MinimunValue to MaximumValue,
    ''' filled up to CurrentValue. The scale runs in StartColor up to StartSolidEnd, blends to
    ''' MiddleColor up to StartMiddle, stays MiddleColor up to EndMiddle, blends to EndColor up to
    ''' EndSolidStart and is EndColor from there on. The current value is written over the bar.
    ''' </summary>
    Public Class ucRangeDispl
        Inherits System.Windows.Forms.UserControl

        Private _MinVal As Integer = 0
        Private _MaxVal As Integer = 100
        Private _CrntVal As Integer = 0
        Private _StartSolidEnd As Integer = 10
        Private _StartMiddle As Integer = 40
        Private _EndMiddle As Integer = 60
        Private _EndSolidStart As Integer = 90
        Private _StartColor As Color = Color.Red
        Private _MiddleColor As Color = Color.Yellow
        Private _EndColor As Color = Color.Green

        Public Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            Me.MinimumSize = New Size(150, 40)
            Me.Size = New Size(378, 41)
        End Sub

        Public Property MinimunValue As Integer
            Get
                Return _MinVal
            End Get
            Set(ByVal value As Integer)
                _MinVal = value
                Me.Invalidate()
            End Set
        End Property

        Public Property MaximumValue As Integer
            Get
                Return _MaxVal
            End Get
            Set(ByVal value As Integer)
                _MaxVal = value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>The value shown; it is held within MinimunValue and MaximumValue.</summary>
        Public Property CurrentValue As Integer
            Get
                Return _CrntVal
            End Get
            Set(ByVal value As Integer)
                Dim nVal As Integer = Math.Max(Math.Min(_MinVal, _MaxVal), Math.Min(value, Math.Max(_MinVal, _MaxVal)))
                If nVal <> _CrntVal Then
                    _CrntVal = nVal
                    Me.Invalidate()
                End If
            End Set
        End Property

        Public Property StartSolidEnd As Integer
            Get
                Return _StartSolidEnd
            End Get
            Set(ByVal value As Integer)
                _StartSolidEnd = value
                Me.Invalidate()
            End Set
        End Property

        Public Property StartMiddle As Integer
            Get
                Return _StartMiddle
            End Get
            Set(ByVal value As Integer)
                _StartMiddle = value
                Me.Invalidate()
            End Set
        End Property

        Public Property EndMiddle As Integer
            Get
                Return _EndMiddle
            End Get
            Set(ByVal value As Integer)
                _EndMiddle = value
                Me.Invalidate()
            End Set
        End Property

        Public Property EndSolidStart As Integer
            Get
                Return _EndSolidStart
            End Get
            Set(ByVal value As Integer)
                _EndSolidStart = value
                Me.Invalidate()
            End Set
        End Property

        Public Property StartColor As Color
            Get
                Return _StartColor
            End Get
            Set(ByVal value As Color)
                _StartColor = value
                Me.Invalidate()
            End Set
        End Property

        Public Property MiddleColor As Color
            Get
                Return _MiddleColor
            End Get
            Set(ByVal value As Color)
                _MiddleColor = value
                Me.Invalidate()
            End Set
        End Property

        Public Property EndColor As Color
            Get
                Return _EndColor
            End Get
            Set(ByVal value As Color)
                _EndColor = value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>Colour of the scale at a value.</summary>
        Friend Function ColorAt(ByVal Value As Integer) As Color
            Select Case Value
                Case Is <= _StartSolidEnd : Return _StartColor
                Case Is < _StartMiddle : Return Blend(_StartColor, _MiddleColor, Value - _StartSolidEnd, _StartMiddle - _StartSolidEnd)
                Case Is <= _EndMiddle : Return _MiddleColor
                Case Is < _EndSolidStart : Return Blend(_MiddleColor, _EndColor, Value - _EndMiddle, _EndSolidStart - _EndMiddle)
                Case Else : Return _EndColor
            End Select
        End Function

        Private Shared Function Blend(ByVal C1 As Color, ByVal C2 As Color, ByVal Part As Integer, ByVal Total As Integer) As Color
            If Total <= 0 Then Return C2
            Dim f As Double = Math.Max(0.0, Math.Min(1.0, Part / Total))
            Return Color.FromArgb(CInt(C1.R + (CInt(C2.R) - C1.R) * f), CInt(C1.G + (CInt(C2.G) - C1.G) * f), CInt(C1.B + (CInt(C2.B) - C1.B) * f))
        End Function

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            Try
                Dim Rect As Rectangle = Me.ClientRectangle
                Rect.Inflate(-1, -1)
                If Rect.Width <= 0 OrElse Rect.Height <= 0 Then Exit Sub
                Dim Lo As Integer = Math.Min(_MinVal, _MaxVal)
                Dim Range As Integer = Math.Max(1, Math.Abs(_MaxVal - _MinVal))
                Dim FillTo As Integer = Rect.X + CInt(Rect.Width * (_CrntVal - Lo) / Range)
                ' The scale up to the current value in its zone colours, the rest covered.
                For x As Integer = Rect.X To Rect.Right - 1
                    If x < FillTo Then
                        Using Pn As New Pen(ColorAt(Lo + CInt(Range * (x - Rect.X) / Rect.Width)))
                            e.Graphics.DrawLine(Pn, x, Rect.Y, x, Rect.Bottom - 1)
                        End Using
                    Else
                        e.Graphics.DrawLine(Pens.Gainsboro, x, Rect.Y, x, Rect.Bottom - 1)
                    End If
                Next
                Using Pn As New Pen(quavitoGuiColors.CtrlBorder, 2)
                    e.Graphics.DrawRectangle(Pn, Me.ClientRectangle)
                End Using
                Using Sf As New StringFormat
                    Sf.Alignment = StringAlignment.Center
                    Sf.LineAlignment = StringAlignment.Center
                    e.Graphics.DrawString(_CrntVal.ToString, Me.Font, Brushes.Black, New RectangleF(Rect.X, Rect.Y, Rect.Width, Rect.Height), Sf)
                End Using
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Namespace
