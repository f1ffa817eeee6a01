''' <summary>
''' One column of the list control (header or footer): its width, name, caption, alignments, data
''' type, format, check box and sort mark. The column collection numbers it (ColumnIDX) and the
''' list places it (Start, the absolute x where the column begins).
''' </summary>
<Serializable()> _
Public Class QuavitoCcListColumn

  Private _ColumnIDx As Integer = -1
  Private _Start As Integer = 0
  Private _ColumnWidth As Integer = 100
  Private _ColumnName As String = String.Empty
  Private _Text As String = String.Empty
  Private _HeaderAlignment As ContentAlignment = ContentAlignment.MiddleLeft
  Private _RowAlignment As ContentAlignment = ContentAlignment.MiddleLeft
  Private _DataType As quavitoCciListDataTypes = quavitoCciListDataTypes.Unknown
  Private _HeaderFont As Font
  Private _DataFormat As String = String.Empty
  Private _ColumnChecked As Boolean = False
  Private _CheckChangeByClick As Boolean = True
  Private _RowFont As New Font("Arial", 10, FontStyle.Regular)
  Private _SortMode As QuavitoCcListSortMode = QuavitoCcListSortMode.SortDisabled
  Private _CanEdit As Boolean = False
  Private _Comparer As IComparer
  Private _Tag As Object

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Position in its collection, set when the column is added; -1 while it belongs to none.
  ''' </summary>
  Public ReadOnly Property ColumnIDX As Integer
    Get
      Return _ColumnIDx
    End Get
  End Property

  Friend WriteOnly Property SetColumnIDX As Integer
    Set(value As Integer)
      If value < 0 Then _ColumnIDx = -1 Else _ColumnIDx = value
    End Set
  End Property

  ''' <summary>
  ''' Absolute x of the column's left edge, laid out by the list from the widths of the columns
  ''' before it.
  ''' </summary>
  Public Property Start As Integer
    Get
      Return _Start
    End Get
    Friend Set(value As Integer)
      _Start = value
    End Set
  End Property

  Public Property ColumnWidth As Integer
    Get
      Return _ColumnWidth
    End Get
    Set(value As Integer)
      If value < 0 Then _ColumnWidth = 0 Else _ColumnWidth = value
    End Set
  End Property

  Public Property ColumnName As String
    Get
      Return _ColumnName
    End Get
    Set(value As String)
      _ColumnName = ("" & value).Trim
    End Set
  End Property

  Public Property Text As String
    Get
      Return _Text
    End Get
    Set(value As String)
      _Text = "" & value
    End Set
  End Property

  Public Property HeaderAlignment As ContentAlignment
    Get
      Return _HeaderAlignment
    End Get
    Set(value As ContentAlignment)
      _HeaderAlignment = value
    End Set
  End Property

  Public Property RowAlignment As ContentAlignment
    Get
      Return _RowAlignment
    End Get
    Set(value As ContentAlignment)
      _RowAlignment = value
    End Set
  End Property

  Public Property ColumnDataType As quavitoCciListDataTypes
    Get
      Return _DataType
    End Get
    Set(value As quavitoCciListDataTypes)
      _DataType = value
    End Set
  End Property

  Public Property HeaderFont As Font
    Get
      Return _HeaderFont
    End Get
    Set(value As Font)
      _HeaderFont = value
    End Set
  End Property

  ''' <summary>
  ''' Format handed to the items of this column that have none of their own.
  ''' </summary>
  Public Property DataFormat As String
    Get
      Return _DataFormat
    End Get
    Set(value As String)
      _DataFormat = "" & value
    End Set
  End Property

  ''' <summary>
  ''' True draws a check box in front of each cell of the column; a click on it toggles the item.
  ''' </summary>
  Public Property ColumnChecked As Boolean
    Get
      Return _ColumnChecked
    End Get
    Set(value As Boolean)
      _ColumnChecked = value
    End Set
  End Property

  ''' <summary>
  ''' False keeps the check boxes of the column as a display: a click on them selects the row but
  ''' does not toggle them.
  ''' </summary>
  Public Property ColumnCheckChangeByClick As Boolean
    Get
      Return _CheckChangeByClick
    End Get
    Set(value As Boolean)
      _CheckChangeByClick = value
    End Set
  End Property

  ''' <summary>
  ''' Font of the column's cells; by default the list's data font (Arial 10).
  ''' </summary>
  Public Property RowFont As Font
    Get
      Return _RowFont
    End Get
    Set(value As Font)
      If value IsNot Nothing Then _RowFont = value
    End Set
  End Property

  Public Property SortMode As QuavitoCcListSortMode
    Get
      Return _SortMode
    End Get
    Set(value As QuavitoCcListSortMode)
      _SortMode = value
    End Set
  End Property

  Public Property CanEdit As Boolean
    Get
      Return _CanEdit
    End Get
    Set(value As Boolean)
      _CanEdit = value
    End Set
  End Property

  ''' <summary>
  ''' Optional comparer for sorting; it receives the two rows.
  ''' </summary>
  Public Property Comparer As IComparer
    Get
      Return _Comparer
    End Get
    Set(value As IComparer)
      _Comparer = value
    End Set
  End Property

  Public Property Tag As Object
    Get
      Return _Tag
    End Get
    Set(value As Object)
      _Tag = value
    End Set
  End Property

End Class

''' <summary>
''' The columns of a list, numbered by position: adding or removing renumbers ColumnIDX, which the
''' rows use to bind their items.
''' </summary>
<Serializable()> _
Public Class QuavitoCcListColumns
  Inherits System.Collections.CollectionBase

  ''' <summary>
  ''' An index out of range gives Nothing.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal Index As Integer) As QuavitoCcListColumn
    Get
      If Index < 0 Or Index >= List.Count Then Return Nothing
      Return CType(List(Index), QuavitoCcListColumn)
    End Get
  End Property

  ''' <summary>
  ''' The first column whose ColumnName equals Name (case-sensitive), or Nothing.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal Name As String) As QuavitoCcListColumn
    Get
      For Each Col As QuavitoCcListColumn In List
        If Col.ColumnName.Equals(Name) Then Return Col
      Next
      Return Nothing
    End Get
  End Property

  Public Function Add(ByVal Column As QuavitoCcListColumn) As QuavitoCcListColumn
    List.Add(Column)
    Return Column
  End Function

  Public Sub Remove(ByVal Column As QuavitoCcListColumn)
    List.Remove(Column)
  End Sub

  Public Function Contains(ByVal Column As QuavitoCcListColumn) As Boolean
    Return List.Contains(Column)
  End Function

  Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
    Renumber()
  End Sub

  Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
    CType(value, QuavitoCcListColumn).SetColumnIDX = -1
    Renumber()
  End Sub

  Private Sub Renumber()
    For idx As Integer = 0 To List.Count - 1
      CType(List(idx), QuavitoCcListColumn).SetColumnIDX = idx
    Next
  End Sub

End Class
