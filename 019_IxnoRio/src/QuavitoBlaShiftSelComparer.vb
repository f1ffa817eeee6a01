' Orders QuavitoBlaShiftItem objects for List.Sort and similar callers by ID, by SortDate, or by a
' combined text key of ID followed by SortDate. An optional descending flag is applied after the
' comparison.
Imports Weltenor.Common.DataAcc.DataTransportClasses.BLA
Friend Class QuavitoBlaShiftSelComparer
    Implements System.Collections.Generic.IComparer(Of QuavitoBlaShiftItem)
    Friend Enum SortMode
        [ID]
        [StartDate]
        [fkPersAndStart]
    End Enum
    Private _sortmode As SortMode = SortMode.ID
    ''' <summary>
    ''' Stored as the inverse of the ascending flag taken by the constructor and by SortAscending.
    ''' </summary>
    Private _Desc As Boolean = False

    Sub New()
    End Sub

    Sub New(ByVal xSort As SortMode, ByVal xAsc As Boolean)
        _sortmode = xSort
        _Desc = Not xAsc
    End Sub

    Public Function Compare(ByVal x As QuavitoBlaShiftItem, ByVal y As QuavitoBlaShiftItem) As Integer Implements System.Collections.Generic.IComparer(Of QuavitoBlaShiftItem).Compare
        Dim TmpVal1 As String
        Dim TmpVal2 As String
        Dim result As Integer = 0
        ' Nothing sorts before any item when ascending; after the sign flip below, it sorts last
        ' when descending.
        If x Is Nothing And y Is Nothing Then
            result = 0
        ElseIf x Is Nothing And Not y Is Nothing Then
            result = -1
        ElseIf Not x Is Nothing And y Is Nothing Then
            result = 1
        Else
            Select Case _sortmode
                Case SortMode.ID
                    result = x.ID.CompareTo(y.ID)
                Case SortMode.StartDate
                    result = x.SortDate.CompareTo(y.SortDate)
                Case SortMode.fkPersAndStart
                    ' Zero-padding keeps text order equal to numeric order for non-negative
                    ' values: IDs 42 and 123 give "0000000042" before "0000000123", whereas
                    ' unpadded "42" would sort after "123".
                    TmpVal1 = x.ID.ToString("0000000000") & x.SortDate.ToBinary.ToString("000000000000000000")
                    TmpVal2 = y.ID.ToString("0000000000") & y.SortDate.ToBinary.ToString("000000000000000000")
                    result = TmpVal1.CompareTo(TmpVal2)
            End Select
        End If
        If _Desc Then result *= -1
        Return result
    End Function
    Public Property Sort() As QuavitoBlaShiftSelComparer.SortMode
        Get
            Return _sortmode
        End Get
        Set(ByVal Value As QuavitoBlaShiftSelComparer.SortMode)
            _sortmode = Value
        End Set
    End Property
    Public Property SortAscending() As Boolean
        Get
            Return Not _Desc
        End Get
        Set(ByVal Value As Boolean)
            _Desc = Not Value
        End Set
    End Property
End Class
