' A header-style tab control that can be nested inside other tabs of its own type and lays out its
' header, expander arrow and label rectangles. When the parent changes, it works out its nesting
' level, takes the label width and area from a parent tab, and then recomputes the rectangles. The
' rectangles depend on the item height, the per-level column space and the label width. The
' expanded and collapsed events are declared for listeners to subscribe to.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ccQuavitoHTab

#Region "Privates"
    ''' <summary>
    ''' The LabelWidth setter raises smaller values to this floor, so setting 30 stores 50.
    ''' </summary>
    Private Const cLABELMINWIDTH As Integer = 50
    ''' <summary>
    ''' The ItemHeight setter floor, so setting 4 stores 10.
    ''' </summary>
    Private Const cITEMMINHEIGHT As Integer = 10

    Private _IsExpanded As Boolean
    Private _RectHeader As Rectangle
    Private _RectData As Rectangle
    Private _RectArrow As Rectangle
    Private _RectLabel As Rectangle
    Private _RectParent As Rectangle        ' Parent-ClientRectangle

    ''' <summary>
    ''' Indent per nesting level, since the label's X is _ColumnSpace * _TabLevel and level 2
    ''' therefore starts at 30.
    ''' </summary>
    Private _ColumnSpace As Integer = 15    ' Default - LabelSpace: CellPadding, LabelWidth: CellWidth
    Private _ItemHeight As Integer = 20     ' Default - heigt od row
    Private _LabelWidth As Integer = 120    ' Default - with od Label (no shift)
    ''' <summary>
    ''' Set to 1 for a tab on a non-tab parent and to parent level + 1 when nested; 0 marks a failed
    ''' parent change.
    ''' </summary>
    Private _TabLevel As Integer = 1        ' first sublevel
#End Region

#Region "Properties a. EventHandler"

    ' Bubble Events
    Public Event QuavitoTabExpanded As QuavitoGuiBaseEventHandler
    Public Event QuavitoTabCollapsed As QuavitoGuiBaseEventHandler

    ''' <summary>
    ''' Nested child tabs copy this rectangle as their parent area.
    ''' </summary>
    Public ReadOnly Property ClientControlRect() As Rectangle
        Get
            Return _RectData
        End Get
    End Property


    Public ReadOnly Property TabLevel() As Integer
        Get
            Return _TabLevel
        End Get
    End Property

    Public Property LabelWidth() As Integer
        Get
            Return _LabelWidth
        End Get
        Set(ByVal value As Integer)
            If value < cLABELMINWIDTH Then
                _LabelWidth = cLABELMINWIDTH
            Else
                _LabelWidth = value
            End If
        End Set
    End Property

    Public Property ItemHeight() As Integer
        Get
            Return _ItemHeight
        End Get
        Set(ByVal value As Integer)
            If value < cITEMMINHEIGHT Then
                _ItemHeight = cITEMMINHEIGHT
            Else
                _ItemHeight = value
            End If
        End Set
    End Property

#End Region

#Region "Paint eMove eResize"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub


    ''' <summary>
    ''' When the parent is Nothing, reading Parent.ClientRectangle throws and the catch leaves the
    ''' level at 0.
    ''' </summary>
    Private Sub ccQuavitoHTab_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        Try
            If TypeOf Parent Is ccQuavitoHTab Then
                Dim tab As ccQuavitoHTab = CType(Parent, ccQuavitoHTab)

                _TabLevel = tab.TabLevel + 1
                ' Goes through the property setter, so the minimum width still applies.
                Me.LabelWidth = tab.LabelWidth
                _RectParent = tab.ClientControlRect
                tab = Nothing
            Else
                _TabLevel = 1
                _RectParent = Parent.ClientRectangle
            End If
            ' Runs last because the layout uses the level and label width set above.
            RecalcSizes()
        Catch ex As Exception
            _TabLevel = 0
        End Try
    End Sub

    Private Sub RecalcSizes()
        Try
            Try
                _RectHeader.X = 0
                _RectHeader.Y = 0
                _RectHeader.Height = _ItemHeight
                ' The header is the top strip, one item high and as wide as the parent's client
                ' area.
                _RectHeader.Width = Parent.ClientSize.Width

                ' Places the arrow 5 px right of the label, e.g. level 2 with a 120 px label gives
                ' 15*2+120+5 = 155.
                _RectArrow.X = _ColumnSpace * _TabLevel + _LabelWidth + 5
                ' The arrow is a square a third of the item height, pushed down by the same third
                ' (integer division: item height 20 gives Y 6, size 6).
                _RectArrow.Y = _ItemHeight \ 3
                _RectArrow.Height = _ItemHeight \ 3
                _RectArrow.Width = _ItemHeight \ 3

                _RectLabel.X = _ColumnSpace * _TabLevel
                ' The label fills the middle half vertically: item height 20 gives Y 5 and height
                ' 10.
                _RectLabel.Y = CInt(_ItemHeight * 0.25)
                _RectLabel.Height = CInt(_ItemHeight * 0.5)
                _RectLabel.Width = _LabelWidth

                If _IsExpanded Then
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' unhandled Error
        End Try

    End Sub

#End Region

End Class
