''' <summary>
''' Keeps an ordered list of navigation items and lays them out end to end, either stacked downward
''' when IsSideBar is true or in a row otherwise, starting at OffSet with ItemDistance between
''' neighbours. RecalcData does the layout: it moves each item's rectangle along the stacking axis,
''' renumbers the items, recomputes the total draw size and reapplies the first, last, hovered and
''' selected flags from the stored indexes. Selection and hover are held as indexes, with -1 meaning
''' none, and are mirrored into the items' flags. Any change raises SelectionChanged or
''' HoveredChanged with the old and new index. Add, Insert, Remove and Clear go through the
''' CollectionBase hooks and so relayout automatically, but setting ItemDistance or IsSideBar does
''' not, so RecalcData must be called afterwards.
''' </summary>
Public Class QuavitoCcNavSelectItems
    Inherits System.Collections.CollectionBase


    ''' <summary>
    ''' Set only by RecalcData. Along the stacking axis it is the far edge of the last item,
    ''' including the start offset, so offset 10, heights 20 and 30 and distance 5 give items at Y
    ''' 10 and 35 and a total height of 65. Across the axis it is the largest item size.
    ''' </summary>
    Private _TotalDrawWidth As Integer = 0
    Private _TotalDrawHeight As Integer = 0


    Private _ItemDistance As Integer = 0

    Private _IsSideBar As Boolean = True

    ''' <summary>
    ''' Coordinate along the stacking axis where the first item starts.
    ''' </summary>
    Private _Offset As Integer = 0
    ''' <summary>
    ''' Both indexes use -1 for none and are clamped to Count - 1 by the setters and by RecalcData.
    ''' </summary>
    Private _SelectedIDX As Integer = -1
    Private _HoveredIDX As Integer = -1
    Friend Event SelectionChanged As QuavitoCcNavMarkEventHandler
    Friend Event HoveredChanged As QuavitoCcNavMarkEventHandler


    Public Property ItemDistance() As Integer
        Get
            Return _ItemDistance
        End Get
        Set(ByVal value As Integer)
            _ItemDistance = value
        End Set
    End Property

    Public Property IsSideBar() As Boolean
        Get
            Return _IsSideBar
        End Get
        Set(ByVal value As Boolean)
            _IsSideBar = value
        End Set
    End Property


    Public Property OffSet() As Integer
        Get
            Return _Offset
        End Get
        Set(ByVal value As Integer)
            ' Only a changed value triggers a relayout.
            If value <> _Offset Then
                _Offset = value
                RecalcData()
            End If
        End Set
    End Property

    Default Public Property Item(ByVal Index As Integer) As QuavitoCcNavSelectItem
        Get
            ' A bad index returns Nothing instead of throwing. The setter has no such guard and
            ' does not relayout the replaced item.
            Try
                Return List.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As QuavitoCcNavSelectItem)
            List.Item(Index) = value
        End Set
    End Property

    Public ReadOnly Property HoveredItem() As QuavitoCcNavSelectItem
        Get
            Try
                If _HoveredIDX > -1 Then
                    Return List.Item(_HoveredIDX)
                Else
                    Return Nothing
                End If
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As QuavitoCcNavSelectItem
        Get
            Try
                If _SelectedIDX > -1 Then
                    Return List.Item(_SelectedIDX)
                Else
                    Return Nothing
                End If
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public Function Add(ByVal SelectItem As QuavitoCcNavSelectItem) As Integer
        Return List.Add(SelectItem)
    End Function

    ''' <summary>
    ''' The insert hook runs RecalcData during List.Add, so the returned item is already positioned
    ''' and numbered. A failure in construction or layout returns Nothing.
    ''' </summary>
    Public Function Add(ByVal xTxt As String, ByVal xFctId As Integer) As QuavitoCcNavSelectItem
        Try
            Dim retItem As New QuavitoCcNavSelectItem(xTxt, xFctId)
            List.Add(retItem)
            Return retItem
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Add(ByVal xTxt As String, ByVal xFctId As Integer, ByVal xToolTip As String) As QuavitoCcNavSelectItem
        Try
            Dim retItem As New QuavitoCcNavSelectItem(xTxt, xFctId, xToolTip)
            List.Add(retItem)
            Return retItem
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' RecalcData overwrites the stacking-axis coordinate of Rect, so only its size and its
    ''' cross-axis position are kept.
    ''' </summary>
    Public Function Add(ByVal Rect As Rectangle) As QuavitoCcNavSelectItem
        Try
            Dim retItem As New QuavitoCcNavSelectItem(Rect)
            List.Add(retItem)
            Return retItem
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Add(ByVal xTxt As String, ByVal xFctId As Integer, ByVal Rect As Rectangle) As QuavitoCcNavSelectItem
        Try
            Dim retItem As New QuavitoCcNavSelectItem(xTxt, xFctId, Rect)
            List.Add(retItem)
            Return retItem
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Add(ByVal xTxt As String, ByVal xFctId As Integer, ByVal xToolTip As String, ByVal Rect As Rectangle) As QuavitoCcNavSelectItem
        Try
            Dim retItem As New QuavitoCcNavSelectItem(xTxt, xFctId, xToolTip, Rect)
            List.Add(retItem)
            Return retItem
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Contains(ByVal SelectItem As QuavitoCcNavSelectItem) As Boolean
        Return List.Contains(SelectItem)
    End Function

    Public Function GetItemAtLocation(ByVal Point As Point) As QuavitoCcNavSelectItem
        Dim retItem As QuavitoCcNavSelectItem = Nothing
        ' Returns the first item in list order whose laid-out rectangle contains the point. If
        ' there is none, the result is Nothing.
        For Each NavItem As QuavitoCcNavSelectItem In List
            If NavItem.MyRect.Contains(Point) Then
                retItem = NavItem : Exit For
            End If
        Next
        Return retItem
    End Function

    Public Function GetItemAtLocation(ByVal X As Integer, ByVal Y As Integer) As QuavitoCcNavSelectItem
        Return GetItemAtLocation(New Point(X, Y))
    End Function

    Public Sub ResetHovered()
        ' The event fires only if something was hovered. It carries the old index and -1, and it
        ' is raised before the field is cleared, so handlers still read the old HoveredIndex.
        Dim fireEvent As Boolean = _HoveredIDX <> -1
        For Each NavItem As QuavitoCcNavSelectItem In List
            If NavItem.IsHoovered Then NavItem.IsHoovered = False
        Next
        If fireEvent Then RaiseEvent HoveredChanged(Me, New QuavitoCcNavMarkEventArgs(_HoveredIDX, -1))
        _HoveredIDX = -1
    End Sub

    Public Sub ResetSelected()
        Dim fireEvent As Boolean = _SelectedIDX <> -1
        For Each NavItem As QuavitoCcNavSelectItem In List
            If NavItem.IsSelected Then NavItem.IsSelected = False
        Next
        If fireEvent Then RaiseEvent SelectionChanged(Me, New QuavitoCcNavMarkEventArgs(_SelectedIDX, -1))
        _SelectedIDX = -1
    End Sub


    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIDX
        End Get
        Set(ByVal iIndex As Integer)
            ' Out-of-range values are clamped rather than rejected. With three items, 5 becomes 2
            ' and -4 becomes -1; with no items, every value becomes -1.
            Select Case iIndex
                Case Is < 0
                    iIndex = -1
                Case Is >= Count
                    iIndex = (Count - 1)
            End Select

            If iIndex <> _SelectedIDX Then
                ' The previous item is cleared before the new one is flagged, so at most one item
                ' carries IsSelected.
                If _SelectedIDX > -1 Then Me.Item(_SelectedIDX).IsSelected = False
                If iIndex > -1 Then Me.Item(iIndex).IsSelected = True

                ' The arguments are built before the field changes so that they carry the old
                ' index as well as the new one.
                Dim cNavEventArg As New QuavitoCcNavMarkEventArgs(_SelectedIDX, iIndex)

                _SelectedIDX = iIndex

                RaiseEvent SelectionChanged(Me, cNavEventArg)
            End If
        End Set
    End Property

    Public Property HoveredIndex() As Integer
        Get
            Return _HoveredIDX
        End Get
        Set(ByVal iIndex As Integer)
            ' The same clamping as SelectedIndex, for example 7 with two items becomes 1.
            Select Case iIndex
                Case Is < 0
                    iIndex = -1
                Case Is >= Count
                    iIndex = (Count - 1)
            End Select

            If iIndex <> _HoveredIDX Then
                If _HoveredIDX > -1 Then Me.Item(_HoveredIDX).IsHoovered = False
                If iIndex > -1 Then Me.Item(iIndex).IsHoovered = True

                Dim cNavEventArg As New QuavitoCcNavMarkEventArgs(_HoveredIDX, iIndex)

                _HoveredIDX = iIndex

                RaiseEvent HoveredChanged(Me, cNavEventArg)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The stored indexes are kept as numbers, so inserting before the selected or hovered position
    ''' leaves the same index on a shifted item.
    ''' </summary>
    Public Sub Insert(ByVal Index As Integer, ByVal SelectItem As QuavitoCcNavSelectItem)
        List.Insert(Index, SelectItem)
    End Sub

    Public Sub Remove(ByVal SelectItem As QuavitoCcNavSelectItem)
        List.Remove(SelectItem)
    End Sub

    Public Sub Remove(ByVal Index As Integer)
        List.RemoveAt(Index)
    End Sub


    Public Sub RecalcData()
        ' The indexes are captured so that change events fire only when this pass actually moves
        ' them.
        Dim mOffset As Integer = _Offset
        Dim hIDX As Integer = _HoveredIDX
        Dim sIDX As Integer = _SelectedIDX
        _TotalDrawWidth = 0 : _TotalDrawHeight = 0
        For idx As Integer = 0 To (List.Count - 1)
            Dim selItem As QuavitoCcNavSelectItem = CType(List.Item(idx), QuavitoCcNavSelectItem)
            selItem.IsLast = False : selItem.IsFirst = False
            ' Every flag is cleared here and reapplied after the loop from the stored indexes.
            selItem.IsHoovered = False : selItem.IsSelected = False
            selItem.Index = idx

            If _IsSideBar Then
                ' In side-bar mode only Y is rewritten; X, width and height come from the item
                ' itself.
                selItem.MyRect = New Rectangle(selItem.MyRect.X, mOffset, selItem.MyRect.Width, selItem.MyRect.Height)

                If selItem.MyRect.Width > _TotalDrawWidth Then _TotalDrawWidth = selItem.MyRect.Width

                ' The next item starts one gap below this item's bottom.
                mOffset = selItem.MyRect.Bottom + _ItemDistance
            Else
                selItem.MyRect = New Rectangle(mOffset, selItem.MyRect.Y, selItem.MyRect.Width, selItem.MyRect.Height)

                If selItem.MyRect.Height > _TotalDrawHeight Then _TotalDrawHeight = selItem.MyRect.Height

                mOffset = selItem.MyRect.Right + _ItemDistance
            End If
        Next
        ' Removes the gap added after the last item. With no items this leaves the offset minus
        ' one gap.
        If _IsSideBar Then
            _TotalDrawHeight = mOffset - _ItemDistance
        Else
            _TotalDrawWidth = mOffset - _ItemDistance
        End If

        If Count > 0 Then
            Me.Item(0).IsFirst = True
            Me.Item(Count - 1).IsLast = True

            ' Clamps indexes left past the end by removals, for example a selection of 3 becomes 2
            ' when only three items remain.
            If _SelectedIDX >= Count Then _SelectedIDX = Count - 1
            If _HoveredIDX >= Count Then _HoveredIDX = Count - 1

            If _HoveredIDX > -1 Then Me.Item(_HoveredIDX).IsHoovered = True
            If _SelectedIDX > -1 Then Me.Item(_SelectedIDX).IsSelected = True
        Else
            _SelectedIDX = -1
            _HoveredIDX = -1
        End If

        ' Raised after all flags are consistent, so handlers see the finished layout.
        If _HoveredIDX <> hIDX Then RaiseEvent HoveredChanged(Me, New QuavitoCcNavMarkEventArgs(hIDX, _HoveredIDX))
        If _SelectedIDX <> sIDX Then RaiseEvent SelectionChanged(Me, New QuavitoCcNavMarkEventArgs(sIDX, _SelectedIDX))
    End Sub

    Public ReadOnly Property TotalDrawWidth() As Integer
        Get
            Return _TotalDrawWidth
        End Get
    End Property

    Public ReadOnly Property TotalDrawHeight() As Integer
        Get
            Return _TotalDrawHeight
        End Get
    End Property

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        ' Removing an item before the selection shifts the index down, so the same item stays
        ' selected. For example, a selection of 2 becomes 1 when item 0 is removed.
        Dim sIDX As Integer = _SelectedIDX
        If index < _SelectedIDX Then _SelectedIDX -= 1
        RecalcData()
        ' When the selected item itself is removed and the index still fits, it now points at the
        ' next item. The event is then raised with equal old and new indexes to report that the
        ' selected item changed. If RecalcData clamped the index instead, it has already raised
        ' the event, and this check skips a second one.
        If index = sIDX AndAlso _SelectedIDX = sIDX Then RaiseEvent SelectionChanged(Me, New QuavitoCcNavMarkEventArgs(sIDX, _SelectedIDX))
    End Sub

    Protected Overrides Sub OnClearComplete()
        ' After Clear, RecalcData resets both indexes to -1 and raises change events for any that
        ' were set.
        RecalcData()
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RecalcData()
    End Sub

End Class
