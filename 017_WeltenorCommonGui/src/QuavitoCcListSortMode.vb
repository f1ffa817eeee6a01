#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

''' <summary>
''' Enumeration of the sort mode of a ITemColumn
''' </summary>
Public Enum QuavitoCcListSortMode
    ''' <summary>
    ''' SortDisabled is value 0, so it is the default of an unset field. NoSort is a separate
    ''' member.
    ''' </summary>
    SortDisabled
    Ascending
    Descending
    NoSort
    ' The other names the callers give the modes. The empty-km sheet cycles teslsmNumeric (ascending),
    ' teslsmAscend (descending) and teslsmAlphabetic (unsorted); columns reset to unsorted show the NoSort marker.
    None = SortDisabled
    teslsmNone = SortDisabled
    tmxclUseStandard = SortDisabled
    NotSortable = SortDisabled
    SdA01 = Ascending
    tmxclSortAsc = Ascending
    quavitoSrtASC = Ascending
    teslsmNumeric = Ascending
    SdD02 = Descending
    tmxclSortDesc = Descending
    quavitoSrtDESC = Descending
    teslsmAscend = Descending
    tmxclNoSort = NoSort
    quavitoSrtNothing = NoSort
    SearchField = NoSort
    teslsmAlphabetic = NoSort
End Enum
