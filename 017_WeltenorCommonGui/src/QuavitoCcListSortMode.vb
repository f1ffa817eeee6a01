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
End Enum
