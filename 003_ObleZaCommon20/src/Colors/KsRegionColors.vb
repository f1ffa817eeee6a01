' Holds one named set of nine colors for a screen region: one background, two border, three font
' and two selection colors. The colors can be set only through the nine-argument constructor and
' are read back through read-only properties. KsThemeColors stores these sets by region name.
Namespace Colors
Public Class KsRegionColors
    Private _Name As String
    Private _BckGrnd As Drawing.Color
    Private _BckGrndBrdr1 As Drawing.Color
    Private _BckGrndBrdr2 As Drawing.Color
    Private _FontColor1 As Drawing.Color
    Private _FontColor2 As Drawing.Color
    Private _FontColor3 As Drawing.Color
    Private _SelColor1 As Drawing.Color
    Private _SelColor2 As Drawing.Color

    ''' <summary>
    ''' The parameterless constructor leaves Name as Nothing and every color as Color.Empty.
    ''' KsThemeColors.AddRegion rejects such an instance, because its Name.ToLower call fails and
    ''' the error is caught as False.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal xNme As String, ByVal BackColor As Drawing.Color, ByVal Border1 As Drawing.Color, ByVal Border2 As Drawing.Color, ByVal Font1 As Drawing.Color, ByVal Font2 As Drawing.Color, ByVal Font3 As Drawing.Color, ByVal Select1 As Drawing.Color, ByVal Select2 As Drawing.Color)
        ' Concatenating with String.Empty turns a Nothing argument into an empty string before
        ' Trim, so Name is never Nothing after this constructor. For example, "  Main " is stored
        ' as "Main".
        _Name = (String.Empty + xNme).Trim
        _BckGrnd = BackColor
        _BckGrndBrdr1 = Border1
        _BckGrndBrdr2 = Border2
        _FontColor1 = Font1
        _FontColor2 = Font2
        _FontColor3 = Font3
        _SelColor1 = Select1
        _SelColor2 = Select2
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property BackColor() As Drawing.Color
        Get
            Return _BckGrnd
        End Get
    End Property

    Public ReadOnly Property BorderColor1() As Drawing.Color
        Get
            Return _BckGrndBrdr1
        End Get
    End Property

    Public ReadOnly Property BorderColor2() As Drawing.Color
        Get
            Return _BckGrndBrdr2
        End Get
    End Property

    Public ReadOnly Property FontColor1() As Drawing.Color
        Get
            Return _FontColor1
        End Get
    End Property

    Public ReadOnly Property FontColor2() As Drawing.Color
        Get
            Return _FontColor2
        End Get
    End Property

    Public ReadOnly Property FontColor3() As Drawing.Color
        Get
            Return _FontColor3
        End Get
    End Property

    Public ReadOnly Property SelectColor1() As Drawing.Color
        Get
            Return _SelColor1
        End Get
    End Property

    Public ReadOnly Property SelectColor2() As Drawing.Color
        Get
            Return _SelColor2
        End Get
    End Property

End Class
End Namespace
