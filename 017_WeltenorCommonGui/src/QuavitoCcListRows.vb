''' <summary>
''' Keeps an ordered, index-addressable list of QuavitoCcListRow objects and tracks one selected and
''' one hovered position, each -1 when none. Every Add or Insert renumbers all rows and hands them
''' the collection's Columns object, and every Remove renumbers them and pulls the selected index
''' back into range. Selection changes go through SetSelection and hover changes through
''' SetHoovered. These mark the affected rows and raise SelectionChanged or HooveredChanged only
''' when the stored index changes. Sorting and filtering build new collections from the same row
''' objects instead of reordering this one.
''' </summary>
Public Class QuavitoCcListRows
    Inherits CollectionBase
    ''' <summary>
    ''' Passed to every row by OnInsertComplete, so all rows share this one instance.
    ''' </summary>
    Private _Columns As New QuavitoCcListColumns
    ''' <summary>
    ''' -1 means no selection; only SetSelection and OnRemoveComplete change it.
    ''' </summary>
    Private _SelectedIndex As Integer = -1
    Private _HooveredIndex As Integer = -1
    ''' <summary>
    ''' Raised from SetSelection and SetHoovered, never for a call that leaves the index unchanged.
    ''' </summary>
    Friend Event SelectionChanged(ByVal Sender As Object, ByVal e As EventArgs)
    Friend Event HooveredChanged(ByVal Sender As Object, ByVal e As EventArgs)
    Public Sub New()

    End Sub
    Default Public Property Item(ByVal Index As Integer) As QuavitoCcListRow
        Get
            ' Any failed lookup, such as index -1 or one past the end, yields Nothing instead of
            ' an exception, so SelectedRow, SetSelection and SetHoovered get Nothing for a bad
            ' index.
            Try
                Return List(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As QuavitoCcListRow)
            List(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Creates an empty row and appends it, so OnInsertComplete numbers it, then returns it for the
    ''' caller to fill.
    ''' </summary>
    Public Function Add() As QuavitoCcListRow
        Dim NewRow As New QuavitoCcListRow
        List.Add(NewRow)
        Return NewRow
    End Function
    Public Sub Add(ByVal Row As QuavitoCcListRow)
        List.Add(Row)
    End Sub
    Public Sub Insert(ByVal Index As Integer, ByVal Row As QuavitoCcListRow)
        List.Insert(Index, Row)
    End Sub
    Public Sub Remove(ByVal Row As QuavitoCcListRow)
        List.Remove(Row)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        List.RemoveAt(Index)
    End Sub
    Public Function Contains(ByVal Row As QuavitoCcListRow) As Boolean
        Return List.Contains(Row)
    End Function
    ''' <summary>
    ''' Returns a new collection in sorted order, leaving this collection's own order and selection
    ''' as they are; any failure yields an empty collection.
    ''' </summary>
    Friend Function GetSortedRows(ByVal Column As QuavitoCcListColumn) As QuavitoCcListRows

        Try
            Dim LocalList As ArrayList
            LocalList = New ArrayList
            'Set CompareColumn in Rows
            For Each Row As QuavitoCcListRow In List
                ' Each row gets the column to compare by before sorting; the parameterless Sort
                ' compares the rows themselves through IComparable, the other overload uses the
                ' column's comparer.
                Row.CompareColum = Column
                LocalList.Add(Row)
            Next
            'Sort with Comparer
            If Column.Comparer Is Nothing Then
                LocalList.Sort()
            Else
                LocalList.Sort(Column.Comparer)
            End If
            Dim NewRows As New QuavitoCcListRows

            'Fill the Lists in Order of Comparer
            For Each Row As QuavitoCcListRow In LocalList
                ' Each Add fires the new collection's OnInsertComplete, which rewrites RowIdxFnd
                ' on these shared row objects to their sorted positions and sets their ColumnsFnd
                ' to the new collection's Columns.
                NewRows.Add(Row)
            Next
            Return NewRows
        Catch ex As Exception
            Return New QuavitoCcListRows
        End Try

    End Function
    Friend Sub ResetVisble()

        For Each Row As QuavitoCcListRow In List
            Row.IsVisibleFnd = False
        Next

    End Sub
    Friend Sub ResetSelected()

        For Each Row As QuavitoCcListRow In List
            Row.Selected = False
        Next

    End Sub
    ''' <summary>
    ''' Keeps rows whose cell in the given column compares equal to SearchExp; a row whose
    ''' comparison throws is skipped rather than ending the search.
    ''' </summary>
    Friend Function GetFiltertList(ByVal SearchExp As Object, ByVal Column As QuavitoCcListColumn) As QuavitoCcListRows

        Try
            Dim NRows As New QuavitoCcListRows
            For Each Row As QuavitoCcListRow In List
                Row.CompareColum = Column
                Try
                    If Row(Column.ColumnIDX).CompareTo(SearchExp) = 0 Then
                        NRows.Add(Row)
                    End If
                Catch ex As Exception

                End Try

            Next
            Return NRows
        Catch ex As Exception
            Return New QuavitoCcListRows
        End Try

    End Function
    ''' <summary>
    ''' When not case-sensitive both sides are lowercased, so searching "ab" with OnlyStart matches
    ''' a cell "ABC" as "abc". Unlike the object overload, an exception on any one row discards all
    ''' matches and returns an empty collection.
    ''' </summary>
    Friend Function GetFiltertList(ByVal SearchExp As String, ByVal Column As QuavitoCcListColumn, ByVal CaseSensetiv As Boolean, ByVal Mode As StringSearchMode) As QuavitoCcListRows

        Try
            Dim NRows As New QuavitoCcListRows
            If Not CaseSensetiv Then
                SearchExp = SearchExp.ToLower
            End If
            Dim LoadStr As String

            For Each Row As QuavitoCcListRow In List
                Try
                    LoadStr = String.Empty
                    ' A cell whose value is not a String is compared as an empty string.
                    If TypeOf (Row(Column.ColumnIDX).Value) Is String Then
                        LoadStr = String.Concat(String.Empty, CType(Row(Column.ColumnIDX).Value, String))
                        If Not CaseSensetiv Then
                            LoadStr = LoadStr.ToLower
                        End If
                    End If
                    Select Case Mode
                        Case StringSearchMode.Exact
                            If SearchExp.Equals(LoadStr) Then
                                NRows.Add(Row)
                            End If
                        Case StringSearchMode.OnlyEnd
                            If LoadStr.EndsWith(SearchExp) Then
                                NRows.Add(Row)
                            End If
                        Case StringSearchMode.OnlyStart
                            If LoadStr.StartsWith(SearchExp) Then
                                NRows.Add(Row)
                            End If
                        Case StringSearchMode.SomeWhereIn
                            If LoadStr.IndexOf(SearchExp) > -1 Then
                                NRows.Add(Row)
                            End If
                    End Select

                Catch ex As Exception
                    Return New QuavitoCcListRows
                End Try
            Next
            Return NRows
        Catch ex As Exception
            Return New QuavitoCcListRows
        End Try

    End Function
    ''' <summary>
    ''' Moves the selection to the next row whose cell text starts with SearchExp, searching after
    ''' the current selection and, with Wrap, from the top back to and including the current row.
    ''' Returns True on a match; with no match it returns False and leaves the selection alone.
    ''' Example: with 5 rows and row 3 selected, rows 4 and then 0 to 3 are tried.
    ''' </summary>
    Friend Function FindNextItem(ByVal SearchExp As String, ByVal Column As QuavitoCcListColumn, ByVal Wrap As Boolean, ByVal CaseSensitive As Boolean) As Boolean

        Try
            Dim Result As Integer
            Result = -1
            If Not CaseSensitive Then
                SearchExp = SearchExp.ToLower
            End If

            ' With nothing selected this starts at 0 and covers every row, and the wrap loop below
            ' then runs zero times.
            For x As Integer = _SelectedIndex + 1 To Me.Count - 1
                Try
                    If CaseSensitive Then
                        If Me.Item(x).ListItem(Column.ColumnIDX).Value.ToString.StartsWith(SearchExp) Then
                            Result = x
                            Exit For
                        End If
                    Else
                        If Me.Item(x).ListItem(Column.ColumnIDX).Value.ToString.ToLower.StartsWith(SearchExp) Then
                            Result = x
                            Exit For
                        End If
                    End If
                Catch
                End Try
            Next
            If Result < 0 And Wrap Then
                For x As Integer = 0 To _SelectedIndex
                    Try
                        If CaseSensitive Then
                            If Me.Item(x).ListItem(Column.ColumnIDX).Value.ToString.StartsWith(SearchExp) Then
                                Result = x
                                Exit For
                            End If
                        Else
                            If Me.Item(x).ListItem(Column.ColumnIDX).Value.ToString.ToLower.StartsWith(SearchExp) Then
                                Result = x
                                Exit For
                            End If
                        End If
                    Catch
                    End Try
                Next
            End If
            If Result > -1 Then
                FindNextItem = True
                SetSelection(Result)
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    Friend Property SelectedRow() As QuavitoCcListRow
        Get
            ' With _SelectedIndex at -1 the Item getter's catch makes this Nothing.
            Return Me.Item(_SelectedIndex)
        End Get
        Set(ByVal value As QuavitoCcListRow)
            ' Rows from another collection are ignored; the position comes from the row's own
            ' Index.
            If List.Contains(value) Then
                SetSelection(value.Index)
            End If
        End Set
    End Property
    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(ByVal value As Integer)
            SetSelection(value)
        End Set
    End Property
    Friend Property HooverdIndex() As Integer
        Get
            Return _HooveredIndex
        End Get
        Set(ByVal value As Integer)
            SetHoovered(value)
        End Set
    End Property
    ''' <summary>
    ''' Steps forward with wrap-around: with 3 rows, 2 goes to 0, and no selection (-1) goes to 0.
    ''' </summary>
    Friend Sub SelectNext()

        If Count > 0 Then
            Dim NextIndex As Integer
            NextIndex = _SelectedIndex + 1
            If NextIndex = Count Then
                NextIndex = 0
            End If
            SetSelection(NextIndex)
        End If

    End Sub
    ''' <summary>
    ''' Steps back with wrap-around: with 3 rows, 0 goes to 2, and no selection (-1) becomes -2,
    ''' which also wraps to 2.
    ''' </summary>
    Friend Sub SelectPrev()

        If Count > 0 Then
            Dim PrevIndex As Integer
            PrevIndex = _SelectedIndex - 1
            If PrevIndex < 0 Then
                PrevIndex = Count - 1
            End If
            SetSelection(PrevIndex)
        End If

    End Sub
    Friend Property Columns() As QuavitoCcListColumns
        Get
            Return _Columns
        End Get
        Set(ByVal value As QuavitoCcListColumns)
            ' Nothing is replaced by an empty column set. Rows already in the list keep the
            ' previous object until the next insert passes the new one to all of them.
            If value Is Nothing Then
                _Columns = New QuavitoCcListColumns
            Else
                _Columns = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Runs after CollectionBase has removed the row, so List already holds the shifted rows.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        'Re set rowIdx
        For rowy As Integer = 0 To List.Count - 1
            Dim trow As QuavitoCcListRow
            trow = CType(List.Item(rowy), QuavitoCcListRow)
            trow.RowIdxFnd = rowy
            trow = Nothing
        Next

        'Redo SelectedIndex
        If index < _SelectedIndex Then
            ' A removal before the selection shifts it down, so the same row stays selected; for
            ' example, selected 4 with index 1 removed gives 3. SetSelection then sees an
            ' unchanged index and raises no event.
            _SelectedIndex -= 1
        End If
        ' Removing the selected last row clamps to the new last index, and an emptied list gives
        ' -1. Removing a selected row elsewhere leaves the index on the row that slid into its
        ' place.
        If _SelectedIndex > List.Count - 1 Then
            SetSelection(List.Count - 1)
        Else
            SetSelection(_SelectedIndex)
        End If
    End Sub
    ''' <summary>
    ''' Renumbers every row, not only those after index, and gives each row this collection's
    ''' Columns.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        For rowy As Integer = 0 To List.Count - 1
            Dim trow As QuavitoCcListRow
            trow = CType(List.Item(rowy), QuavitoCcListRow)
            trow.RowIdxFnd = rowy
            trow.ColumnsFnd = _Columns
            trow = Nothing
        Next

    End Sub
    ''' <summary>
    ''' Clears the old row's Selected flag, then marks the new one; a negative or out-of-range Index
    ''' leaves the selection at -1. Errors, such as clearing an old index that no longer exists
    ''' after a removal, are swallowed.
    ''' </summary>
    Private Sub SetSelection(ByVal Index As Integer)

        Try
            'Set Selection Capture Last Selcted Index
            Dim OldIndex As Integer = _SelectedIndex
            'Reset old SelectedIndex
            If _SelectedIndex > -1 Then
                Try
                    Me.Item(_SelectedIndex).Selected = False
                Catch ex As Exception

                End Try

            End If
            'Begin Set New Index
            _SelectedIndex = -1
            If Index > -1 Then
                Dim NewRow As QuavitoCcListRow = Me.Item(Index)
                If Not NewRow Is Nothing Then
                    NewRow.Selected = True
                    _SelectedIndex = Index
                Else
                    _SelectedIndex = -1
                End If
            End If

            'Raise Event If index is not old Index
            If OldIndex <> _SelectedIndex Then
                ' Comparing against OldIndex means reselecting the same index raises no event.
                RaiseEvent SelectionChanged(Me, New EventArgs)
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Same pattern as SetSelection for the hover mark, without its catch-all, since the Item
    ''' getter already turns bad indexes into Nothing.
    ''' </summary>
    Private Sub SetHoovered(ByVal Index As Integer)
        'Capture Last Hoovered Index
        Dim OldIndex As Integer = _HooveredIndex
        'Reset old HooveredIndex
        If _HooveredIndex > -1 Then
            Dim OldRow As QuavitoCcListRow = Me.Item(_HooveredIndex)
            If Not OldRow Is Nothing Then
                OldRow.IsHooveredFnd = False
            End If
            _HooveredIndex = -1
        End If
        'Begin Set New Index
        If Index > -1 Then
            Dim NewRow As QuavitoCcListRow = Me.Item(Index)
            If Not NewRow Is Nothing Then
                NewRow.IsHooveredFnd = True
                _HooveredIndex = Index
            Else
                _HooveredIndex = -1
            End If
        End If

        'Raise Event If index is not old Index
        If OldIndex <> _HooveredIndex Then
            RaiseEvent HooveredChanged(Me, New EventArgs)
        End If


    End Sub
    ''' <summary>
    ''' Match rule for the string overload of GetFiltertList.
    ''' </summary>
    Public Enum StringSearchMode
        OnlyStart = 0
        OnlyEnd = 1
        SomeWhereIn = 2
        Exact = 3
    End Enum
End Class
