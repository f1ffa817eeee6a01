''' <summary>
''' <para Language="de">Repräsentiert einen Datenatz der CCL (QuavitoCcList)</para>
''' </summary>
<Serializable()> _
Public Class QuavitoCcListItem
  
  Implements IComparable
  
  ''' <summary>
  ''' One cell of a row. It compares by its Value through IComparable and gets its column only when
  ''' inserted into a QuavitoCcListRow.
  ''' </summary>
  Private _StandardColor As Boolean = True
  Private _StandardFont As Boolean = True
  Private _FontColor As Color
  Private _Font As Font
  Private _Alignment As ContentAlignment = ContentAlignment.MiddleLeft
  
  ''' <summary>
  ''' A new item starts empty and stays empty until a non-Nothing Value is assigned.
  ''' </summary>
  Private _IsEmpty As Boolean = True
  Private _DataFormat As String = String.Empty
  Private _Value As Object
  Private _Tag As Object
  
  Private _ColumnIDx As Integer = -1
  Private _ColumnName As String = String.Empty
  Private _Column As QuavitoCcListColumn
  
  Private _ImageKey As String = String.Empty
  Private _Checked As Boolean = False
  
  Private _RctAngl As Rectangle
  
#Region " (De)Konstruktor "
  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz</para>
  ''' </summary>
  Public Sub New()
  End Sub
  
  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz mit einem Wert</para>
  ''' </summary>
  Public Sub New(ByVal Value As Object)
    Me.Value = Value
  End Sub
  
  ''' <summary>
  ''' <para Language="de">Erstellt einen neun Datensatz mit einem Wert und darstellungsformat</para>
  ''' </summary>
  Public Sub New(ByVal Value As Object, ByVal DataFormat As String)
    Me.Value = Value
    Me.DataFormat = DataFormat
  End Sub
  
  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz mit den Werten, welche direkt angezeigt werden sollen</para>
  ''' </summary>
  Public Sub New(ByVal Value As Object,ByVal DataFormat As String,ByVal Checked As Boolean)
    Me.Value = Value
    Me.DataFormat = DataFormat
    Me.Checked = Checked
  End Sub
  
  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz mit den Werten, welche direkt angezeigt werden sollen, inkl. Key für ein Bild, welches ebenfalls angezeigt werden soll</para>
  ''' </summary>
  Public Sub New(ByVal Value As Object,ByVal DataFormat As String,ByVal Checked As Boolean,ByVal ImageKey As String)
    Me.Value = Value
    Me.DataFormat = DataFormat
    Me.Checked = Checked
    Me.ImageKey = ImageKey
  End Sub
  
  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz mit einem Wert</para>
  ''' </summary>
  Public Sub New(ByVal Value As String)
    ' A String argument binds to this overload; the stored value and emptiness are the same as
    ' through the Object overload.
    Me.Value = Value
    Checked =Checked
  End Sub

  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz mit einem Wert inkl. Father.Checked</para>
  ''' </summary>
  Public Sub New(ByVal Value As String,ByVal Checked As Boolean)
    Me.Value = Value
    Me.Checked = Checked
  End Sub
  
  ''' <summary>
  ''' <para Language="de">Erstellt einen neuen Datensatz mit einem Wert inkl. Father.Checked, inkl. Key für ein Bild, welches ebenfalls angezeigt werden soll</para>
  ''' </summary>
  Public Sub New(ByVal Value As String,ByVal Checked As Boolean,ByVal ImageKey As String)
    Me.Value = Value
    Me.Checked = Checked
    Me.ImageKey = ImageKey
  End Sub
#End Region
  
#Region " Eigenschaften "
  ''' <summary>
  ''' <para Language="de">Gibt an, ob die Standard Textfarbe verwendet werden soll</para>
  ''' </summary>
  Public Property UseStandardColor As Boolean
    Get
     Return _StandardColor
    End Get
    Set(ByVal Value As Boolean)
     _StandardColor = Value
   End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Gibt an, ob die Standard Schriftart verwendet werden soll</para>
  ''' </summary>
  Public Property UseStandardFont As Boolean
    Get
     Return _StandardFont
    End Get
    Set(ByVal Value As Boolean)
     _StandardFont = Value
     End Set
  End Property

  
  ''' <summary>
  ''' <para Language="de">Definiert die Textfarbe welche anstelle der Standard Textfarbe verwendet werden soll</para>
  ''' </summary>
  Public Property FontColor As Color
    Get
     Return _FontColor
    End Get
    Set(ByVal Value As Color)
     _FontColor = Value
   End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Definiert die Schriftart welche anstelle der Standard Schriftart verwendet werden soll</para>
  ''' </summary>
  Public Property Font As Font
    Get
     Return _Font
    End Get
    Set(ByVal Value As Font)
     _Font = Value
   End Set
  End Property
  
  
  ''' <summary>
  ''' <para Language="de">Gibt an, in welcher Ecke der Text dargestellt werden soll</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Die Ausrichtung des Textes</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">Die Ausrichtung des Textes</para>
  ''' </returns>
  Public Property Alignment As ContentAlignment
    Get
     Return _Alignment
    End Get
    Set(ByVal Value As ContentAlignment)
     _Alignment = Value
   End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Gibt an, ob der Datensatz leer ist</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">True, falls der Datensatz keinen Wert hat. Dies ist in der Regel wenn Value auf NULL gesetzt ist</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">True, falls der Datensatz keinen Wert hat. Dies ist in der Regel wenn Value auf NULL gesetzt ist</para>
  ''' </returns>
  Public Property IsEmptyData As Boolean
    Get
      Return _IsEmpty
    End Get
    Set(ByVal value As Boolean)
      _IsEmpty = value
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Übernimmt oder liefert den Wert des Datensatzes</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">NULL falls die Werte entfernt werden sollen, ansonsten irgendein Wert</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">Einen Objekt, falls Werte vorhanden sind, ansonsten NULL</para>
  ''' </returns>
  Public Property Value As Object
    Get
      Return _Value
    End Get
    Set(ByVal value As Object)
      Try
        ' Assigning Value always recomputes IsEmptyData. Nothing makes the item empty, and any
        ' other value, including an empty string or zero, makes it non-empty.
        _IsEmpty = value Is Nothing
        _Value = value
      Catch ex As Exception
        _Value = Nothing
        _IsEmpty = True
      End Try
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Übernimmt oder liefert das Darstellungsformat des Datensatzes</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Stringrepräsentation eines in .NET unterstützten Darstellungsformats</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">Stringrepräsentation eines in .NET unterstützten Darstellungsformats</para>
  ''' </returns>
  Public Property DataFormat As String
    Get
      Return _DataFormat
    End Get
    Set(ByVal Value As String)
      ' Concatenating with "" turns Nothing into an empty string, so DataFormat never returns
      ' Nothing and the IsNullOrEmpty check in ToString covers both cases.
      _DataFormat = "" & Value
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Übernimmt oder liefert die Zuweisung der Spalte</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">NULL falls die Zuweisung aufgehoben werden soll, ansonsten irgendein Wert</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">Einen Objekt, falls Zuweisungswerte vorhanden sind, ansonsten NULL</para>
  ''' </returns>
  Public Property Tag As Object
    Get
      Return _Tag
    End Get
    Set(ByVal value As Object)
      _Tag = value
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Gibt den Index der Spalte an. Falls dieser auf -1 steht, konnte die zugehörige Spalte nicht gefunden werden</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Index der Spalte</para>
  ''' </value>
  ''' <returns>
  '''  '''<para Language="de">Index der Spalte</para>
  ''' </returns>
  Public ReadOnly Property ColumnIDX As Integer
    Get
      ' The index is read from the bound column, not from the value stored through SetColumnIDX.
      ' -1 means no column is bound.
      If _Column Is Nothing Then
        Return -1
      End If
      Return _Column.ColumnIDX
    End Get
  End Property
  
  ''' <summary>
  ''' <para Language="de">Gibt den Spaltennamen an</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Name der Spalte</para>
  ''' </value>
  ''' <returns>
  '''  '''<para Language="de">Name der Spalte</para>
  ''' </returns>
  Public ReadOnly Property ColumnName As String
    Get
      ' The name likewise comes from the bound column; SetColumnName does not change what is
      ' returned here.
      If _Column Is Nothing Then
        Return String.Empty
      End If
      Return _Column.ColumnName
    End Get
  End Property
  
  ''' <summary>
  ''' <para Language="de">Definiert den Key des anzuzeigenden Bildes</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Key des in QuavitoCcl.ImageList() hinterlegten Bildes, welches angezeigt werden soll</para>
  ''' </value>
  ''' <returns>
  '''  '''<para Language="de">Key des in QuavitoCcl.ImageList() hinterlegten Bildes, welches angezeigt wird</para>
  ''' </returns>
  Public Property ImageKey As String
    Get
      Return _ImageKey
    End Get
    Set(ByVal Value As String)
      ' Nothing becomes an empty string and surrounding blanks are removed, so " ok " is stored as
      ' "ok".
      _ImageKey = ("" & Value).Trim
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Gibt an, ob die entsprechende Checkbox des Datensatzes aktiviert ist, falls dieser angezeiget wird</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">TRUE um die Checbox als aktiv zu markieren, ansonsten FALSE</para>
  ''' </value>
  ''' <returns>
  '''  '''<para Language="de">TRUE falls die Checkbox als aktiv markiert ist, ansonsten FALSE</para>
  ''' </returns>
  Public Property Checked As Boolean
    Get
      Return _Checked
    End Get
    Set(ByVal Value As Boolean)
      _Checked = Value
    End Set
  End Property
  
#End Region

#Region " Methoden "

  ''' <summary>
  ''' <para Language="de">Liefert den Typ des Datensatzes zurück</para>
  ''' </summary>
  ''' <returns>
  '''  '''<para Language="de">Interpretation des Wertes als quavitoCciListDataTypes Typ</para>
  ''' </returns>
  Public Function GetTypeOfValue() As quavitoCciListDataTypes
    Try
      ' With no value, the declared type of the bound column is reported. Unbound, the result is
      ' Unknown.
      If Value Is Nothing Then
        If _Column IsNot Nothing Then
          Return _Column.ColumnDataType
        End If
        Return quavitoCciListDataTypes.Unknown
      End If
      ' The first matching case wins. DateTime and TimeSpan both count as Date, and any other
      ' non-Nothing value, such as Boolean or Char, is Object.
      Select Case True 'Selecting the primitive types
        Case TypeOf Value Is Byte : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is SByte : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is Short : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is UShort : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is Integer : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is UInteger : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is Long : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is ULong : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is Decimal : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is Single : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is Double : Return quavitoCciListDataTypes.Numeric
        Case TypeOf Value Is DateTime : Return quavitoCciListDataTypes.Date
        Case TypeOf Value Is TimeSpan : Return quavitoCciListDataTypes.Date
        Case TypeOf Value Is String : Return quavitoCciListDataTypes.Text
        Case Else : Return quavitoCciListDataTypes.Object
      End Select
    Catch ex As Exception
      Return quavitoCciListDataTypes.Unknown
    End Try
  End Function
  
  ''' <summary>
  ''' <para Language="de">Liefert die formatierte Repräsentaiton des Wertes zurück</para>
  ''' </summary>
  ''' <returns>
  '''  '''<para Language="de">Darstellung der Werte, ohne angabe eines Types oder Formates</para>
  ''' </returns>
  Public Overrides Function ToString() As String
    Try
      ' Both flags are checked because IsEmptyData can be set independently of Value. An item
      ' marked empty shows nothing even while it still holds a value.
      If _IsEmpty Or _Value Is Nothing Then
        Return String.Empty
      End If
      If _Column IsNot Nothing Then
        ' DataFormat is applied only when the item is bound to a column whose data type is not
        ' Object. An unbound item always falls through to the plain ToString of its value.
        Select Case _Column.ColumnDataType
          Case quavitoCciListDataTypes.Object
            Return _Value.ToString
          Case Else
            If Not String.IsNullOrEmpty(_DataFormat) Then
              ' Dispatch is on the runtime type of the value, not the column type, so a String in
              ' a numeric column is shown unformatted. For example, Integer 5 with format "D3"
              ' gives "005". Number and date formats follow the current culture.
              Select Case Value.GetType.FullName
                Case GetType(Byte).FullName : Return (CByte(_Value)).ToString(_DataFormat)
                Case GetType(SByte).FullName : Return (CSByte(_Value)).ToString(_DataFormat)
                Case GetType(Short).FullName : Return (CShort(_Value)).ToString(_DataFormat)
                Case GetType(Integer).FullName : Return (CInt(_Value)).ToString(_DataFormat)
                Case GetType(Long).FullName : Return (CLng(_Value)).ToString(_DataFormat)
                Case GetType(UShort).FullName : Return (CUShort(_Value)).ToString(_DataFormat)
                Case GetType(UInteger).FullName : Return (CUInt(_Value)).ToString(_DataFormat)
                Case GetType(ULong).FullName : Return (CULng(_Value)).ToString(_DataFormat)
                Case GetType(Decimal).FullName : Return (CDec(_Value)).ToString(_DataFormat)
                Case GetType(Single).FullName : Return (CSng(_Value)).ToString(_DataFormat)
                Case GetType(Double).FullName : Return (CDbl(_Value)).ToString(_DataFormat)
                Case GetType(Date).FullName, GetType(DateTime).FullName : Return (CDate(_Value)).ToString(_DataFormat)
                ' TimeSpan and String values are shown without DataFormat.
                Case GetType(DateTime).FullName, GetType(TimeSpan).FullName : Return (CType(_Value, TimeSpan)).ToString
                Case GetType(String).FullName : Return (CStr(_Value)).ToString
                Case Else : Return _Value.ToString
              End Select
            End If
            Return _Value.ToString
        End Select
      End If
      Return _Value.ToString
    Catch ex As Exception
      ' A format string the value's ToString rejects raises FormatException. It is reported here
      ' as the text "<ERROR>" instead of propagating to the caller.
      Return "<ERROR>"
    End Try
  End Function
  
  Friend WriteOnly Property SetColumnIDX As Integer
    Set(value As Integer)
      ' Any negative index is normalised to -1, so -5 is stored as -1.
      If value < 0 Then
        _ColumnIDx = -1
      Else
        _ColumnIDx = value
      End If
    End Set
  End Property
  
  Friend WriteOnly Property SetColumnName As String
    Set(value As String)
      ' Nothing becomes an empty string and surrounding blanks are trimmed.
      _ColumnName = ("" & value).Trim
    End Set
  End Property
  
  Friend Property Column As QuavitoCcListColumn
    Get
      Return _Column
    End Get
    Set(value As QuavitoCcListColumn)
      _Column = value
    End Set
  End Property
  
  Friend Property DrawnRectangle As Rectangle
    Get
      Return _RctAngl
    End Get
    Set(ByVal value As Rectangle)
      _RctAngl = value
    End Set
  End Property

  Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
    Try
      ' An empty item compares equal to everything. The reverse is not symmetric: a non-empty item
      ' compared with an empty one gets 1, because the other side unwraps to Nothing.
      If _IsEmpty Or _Value Is Nothing Then
        Return 0
      End If
      If TypeOf obj Is QuavitoCcListItem Then
        ' Another item is unwrapped to its Value, so an item can be compared with an item or with
        ' a raw value. If that Value is Nothing, the primitive CompareTo returns 1 and places this
        ' item after it.
        obj = CType(obj, QuavitoCcListItem).Value
      End If
      ' The primitive CompareTo(Object) overloads accept only a boxed value of exactly the same
      ' type. Comparing Integer 5 with Long 5 therefore throws, is caught, and yields 0. Types not
      ' listed here also yield 0. String comparison follows the current culture.
      Select Case True 'Selecting the primitive types
        Case TypeOf _Value Is Byte : Return (CByte(_Value)).CompareTo(obj)
        Case TypeOf _Value Is SByte : Return (CSByte(_Value)).CompareTo(obj)
        Case TypeOf _Value Is Short : Return (CShort(_Value)).CompareTo(obj)
        Case TypeOf _Value Is Integer : Return (CInt(_Value)).CompareTo(obj)
        Case TypeOf _Value Is Long : Return (CLng(_Value)).CompareTo(obj)
        Case TypeOf _Value Is UShort : Return (CUShort(_Value)).CompareTo(obj)
        Case TypeOf _Value Is UInteger : Return (CUInt(_Value)).CompareTo(obj)
        Case TypeOf _Value Is ULong : Return (CULng(_Value)).CompareTo(obj)
        Case TypeOf _Value Is Decimal : Return (CDec(_Value)).CompareTo(obj)
        Case TypeOf _Value Is Single : Return (CSng(_Value)).CompareTo(obj)
        Case TypeOf _Value Is Double : Return (CDbl(_Value)).CompareTo(obj)
        Case TypeOf _Value Is DateTime : Return (CDate(_Value)).CompareTo(obj)
        Case TypeOf _Value Is TimeSpan : Return (CType(_Value, TimeSpan)).CompareTo(obj)
        Case TypeOf _Value Is String : Return (CStr(_Value)).CompareTo(obj)
      End Select
    Catch ex As Exception
    End Try
    Return 0
  End Function

  
#End Region
End Class

''' <summary>
''' <para Language="de">Repräsentiert einen Datensatz einer CCL</para>
''' </summary>
Public Class QuavitoCcListRow
  Inherits System.Collections.CollectionBase
  Implements IComparable
  
  ''' <summary>
  ''' Columns the items are bound to by position. When this is not set, the lookup in
  ''' OnInsertComplete fails for every item, so every Add returns Nothing.
  ''' </summary>
  Private _Columns As QuavitoCcListColumns

  Private _CompareColum As QuavitoCcListColumn
  
  Private _RowData As Object = Nothing
  Private _Tag As Object = Nothing
  Private _RowIdx As Integer = 0
  Private _DbIDX As Integer = 0
  Private _DbKey As String = String.Empty

  Private _RctAngl As Rectangle
  Private _IsSelected As Boolean = False  
  Private _IsVisible As Boolean = False
  Private _IsHoovered As Boolean = False
  
  Private _IsStrikeOut As Boolean = False
  Private _IsBold As Boolean = False
  Private _IsItalic As Boolean = False
  Private _IsUnderLine As Boolean = False
  Private _BackColor As Color = Color.Empty
  
#Region " (De)Konstruktor "
  ''' <summary>
  ''' Friend constructor: rows can only be created inside this assembly.
  ''' </summary>
  Friend Sub New()

  End Sub
#End Region
  
#Region " Eigenschaften "
  ''' <summary>
  ''' <para Language="de">Liefert das Element unter dem angegebenen Index zurück</para>
  ''' </summary>
  ''' <value>Index des Elements</value>
  ''' <returns>Element</returns>
  Default Public ReadOnly Property ListItem(ByVal Index As Integer) As QuavitoCcListItem
    Get
      Try
        ' An out-of-range index returns Nothing instead of throwing, so callers must check for
        ' Nothing.
        Return Me.List(Index)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property
  
  ''' <summary>
  ''' <para Language="de">Liefert das Element unter der angegebenen Spalte zurück</para> 
  ''' </summary>
  ''' <value>Spalte des Elements</value>
  ''' <returns>Element</returns>
  Default Public ReadOnly Property ListItem(ByVal Column as String) As QuavitoCcListItem
    Get
      Dim dummy As QuavitoCcListItem = Nothing
      For Each tmp As QuavitoCcListItem In List
        ' String.Equals is an exact, case-sensitive ordinal match against the bound column's name.
        ' The first match wins, and Nothing is returned when no item matches, including items with
        ' no column bound.
        If tmp.ColumnName.Equals(Column) = True Then
          dummy = tmp
          Exit For
        End If
      Next
      Return dummy
    End Get
  End Property
  
  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As Object) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value)
      ' List.Add runs OnInsertComplete, which can remove the item again when no column exists at
      ' its position. The Contains check catches that case, so Nothing is returned both for a
      ' missing column and for an exception.
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <param Name="DataFormat">
  ''' <para Language="de">Stringrepräsentation eines in Frameworks definierten Darstellungsformates</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As Object, ByVal DataFormat As String) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value,DataFormat)
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
  
  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <param Name="DataFormat">
  ''' <para Language="de">Stringrepräsentation eines in Frameworks definierten Darstellungsformates</para>
  ''' </param>
  ''' <param Name="Checked">
  ''' <para Language="de">True falls die Checkbox als aktiv markiert ist, ansonsten false</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As Object, ByVal DataFormat As String, ByVal Checked As Boolean) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value,DataFormat,Checked)
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
  
  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <param Name="DataFormat">
  ''' <para Language="de">Stringrepräsentation eines in Frameworks definierten Darstellungsformates</para>
  ''' </param>
  ''' <param Name="Checked">
  ''' <para Language="de">True falls die Checkbox als aktiv markiert ist, ansonsten false</para>
  ''' </param>
  ''' <param Name="ImageKey">
  ''' <para Language="de">Bildkey des anzuzeigenden Bildes</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As Object, ByVal DataFormat As String, ByVal Checked As Boolean, ByVal ImageKey As String) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value,DataFormat,Checked,ImageKey)
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
  
  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As String) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value)
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
  
  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <param Name="Checked">
  ''' <para Language="de">True falls die Checkbox als aktiv markiert ist, ansonsten false</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As String, ByVal Checked As Boolean) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value,Checked)
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' <para Language="de">Fügt einen neuen Datensatzb in der CCL hinzu</para>
  ''' </summary>
  ''' <param Name="Value">
  ''' <para Language="de">Wert des neuen Datensatzes</para>
  ''' </param>
  ''' <param Name="Checked">
  ''' <para Language="de">True falls die Checkbox als aktiv markiert ist, ansonsten false</para>
  ''' </param>
  ''' <param Name="ImageKey">
  ''' <para Language="de">Bildkey des anzuzeigenden Bildes</para>
  ''' </param>
  ''' <returns>
  ''' <para Language="de">Datensatz, falls dieser erfolgreich hinzugefügt werden konnte, ansoste NULL</para>
  ''' </returns>
  Public Function Add(ByVal Value As String, ByVal Checked As Boolean, ByVal ImageKey As String) As quavitoCcListItem
    Try
      Dim idx As Integer
      Dim Itm as New QuavitoCcListItem(Value,Checked,ImageKey)
      idx = List.Add(itm)
      If List.Contains(Itm) Then
        Return Itm
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' <para Language="de">Gibt an, ob der Datensatz aktuell selektiert ist</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">True falls der Datensatz selektiert ist, ansonst FALSE</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">True falls der Datensatz selektiert ist, ansonst FALSE</para>
  ''' </returns>
  Public Property Selected As Boolean
    Get
      Return _IsSelected
    End Get
    Set(ByVal Value As Boolean)
      _IsSelected = Value
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Definiert die Spalte nach welcher sortiert werden soll</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Instanz der Spalte, nach welcher sortiert werden soll</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">Instanz der Spalte, nach welcher sortiert werden soll</para>
  ''' </returns>
  Public Property CompareColum As QuavitoCcListColumn
    Get
      Return _CompareColum
    End Get
    Set(ByVal Value As QuavitoCcListColumn)
      _CompareColum = Value
    End Set
  End Property

  ''' <summary>
  ''' <para Language="de">Gibt die zusätzlichen Daten des Datensatzes an</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">Die zusätzlichen Daten des Datensatzes, oder NULL falls keine abgelegt wurden</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">Die zusätzlichen Daten des Datensatzes, oder NULL falls keine abgelegt wurden</para>
  ''' </returns>
  Public Property Tag As Object
    Get
      Return _Tag
    End Get
    Set(ByVal Value As Object)
      _Tag = Value
    End Set
  End Property
  
  ''' <summary>
  ''' <para Language="de">Gibt an ob der Datensatz angezeigt wird</para>
  ''' </summary>
  ''' <returns>
  ''' <para Language="de">True falls der Datensatz angezeigt wird, ansonsten FALSE</para>
  ''' </returns>
  Public ReadOnly Property IsVisible As Boolean
    Get
      Return _IsVisible
    End Get
  End Property

  ''' <summary>
  ''' <para Language="de">Gibt den aktuellen Index des Datensatzes an.</para>
  ''' </summary>
  ''' <value>Aktueller Index des Datensatzes</value>
  ''' <returns>Aktueller Index des Datensatzes</returns>
  Public ReadOnly Property Index As Integer
    Get
      Return _RowIdx
    End Get
  End Property

  Friend WriteOnly Property RowIdxFnd As Integer
    Set(ByVal Value As Integer)
      ' Negative indices are clamped to 0, so -3 becomes 0.
      If value<0 Then _RowIdx=0 else _RowIdx = Value
    End Set
  End Property
  
  Friend Property ColumnsFnd As quavitoCcListColumns
    Get
      Return _Columns
    End Get
    Set(value As quavitoCcListColumns)
      _Columns=value
    End Set
  End Property
  
  ''' <summary>
  ''' The public IsVisible is read-only; visibility changes only through this property.
  ''' </summary>
  Friend Property IsVisibleFnd As Boolean
    Get
      Return _IsVisible
    End Get
    Set(value As Boolean)
      _IsVisible =value 
    End Set
  End Property
  
  Friend Property IsHooveredFnd As Boolean
    Get
      Return _IsHoovered
    End Get
    Set(value As Boolean)
      _IsHoovered =value 
    End Set
  End Property
  
  Friend Property DrawnRectangle As Rectangle
    Get
      Return _RctAngl
    End Get
    Set(ByVal value As Rectangle)
      _RctAngl = value
    End Set
  End Property
  
  ''' <summary>
  ''' <para Language="de">Gibt an ob der Text mit Trough hervorgehoben werden soll</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">True falls der Text hervorgehoben werden soll</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">True falls der Text hervorgehoben werden soll</para>
  ''' </returns>
  Public Property IsStrikeOut As Boolean
    Get
      Return _IsStrikeOut
    End Get
    Set(ByVal Value As Boolean)
      _IsStrikeOut = Value
    End Set
  End Property
  
  ''' <summary>
  ''' <para Language="de">Gibt an ob der Text fett dargestellt werden soll</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">True falls der Tkext fett dargestellt wird</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">True falls der Text fett dargestellt wird</para>
  ''' </returns>
  Public Property IsBold As Boolean
    Get
      Return _IsBold
    End Get
    Set(ByVal Value As Boolean)
      _IsBold = Value
    End Set
  End Property

  ''' <summary>
  ''' Background of the row when it is not selected (the person list marks new persons with it).
  ''' Color.Empty keeps the list's dark/light alternation.
  ''' </summary>
  Public Property Backcolor As Color
    Get
      Return _BackColor
    End Get
    Set(ByVal Value As Color)
      _BackColor = Value
    End Set
  End Property
  
  ''' <summary>
  ''' <para Language="de">Gibt an ob der Text kursiv dargestellt werden soll</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">True falls der Tkext kursiv dargestellt wird</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">True falls der Text kursiv dargestellt wird</para>
  ''' </returns>
  Public Property IsItalic As Boolean
    Get
      Return _IsItalic
    End Get
    Set(ByVal Value As Boolean)
      _IsItalic = Value
    End Set
  End Property
  
  ''' <summary>
  ''' <para Language="de">Gibt an ob der Text unterstrichen dargestellt werden soll</para>
  ''' </summary>
  ''' <value>
  ''' <para Language="de">True falls der Text unterstrichen dargestellt wird</para>
  ''' </value>
  ''' <returns>
  ''' <para Language="de">True falls der Text unterstrichen dargestellt wird</para>
  ''' </returns>
  Public Property IsUnderline As Boolean
    Get
      Return _IsUnderLine
    End Get
    Set(ByVal Value As Boolean)
      _IsUnderLine = Value
    End Set
  End Property
  
#End Region
  
#Region " Interne Löschmethoden "
  ''' <summary>
  ''' <para Language="de">Stellt sicher, dass die Zeile in zu den angegebenen Spalten passt</para>
  ''' </summary>
  Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
    Try
      ' The item's position in the row selects its column, so the item inserted at index 2 is
      ' bound to _Columns(2). Whether that lookup yields Nothing or throws (including when
      ' _Columns is not set), the item is taken out again, so a row keeps no item without a
      ' column.
      Dim col As QuavitoCcListColumn = _Columns(index)
      If col Is Nothing = True Then
        'Spalte existiert nicht., muss gelöscht werden
        List.Remove(value)
      Else
        Dim itm as QuavitoCcListItem = Value
        ' Binding the column here is what gives the item its ColumnIDX, ColumnName and column data
        ' type. An item never inserted into a row reports -1, an empty name, and Unknown when its
        ' value is Nothing.
        itm.Column = col
      End If
    Catch ex As Exception
      Try
        List.Remove(value)
      Catch ex1 As Exception
      End Try
    End Try
  End Sub
#End Region
  
#Region " Vergleichsmethoden "


  Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
    ' Without a compare column, every pair of rows compares equal.
    If _CompareColum Is Nothing = True Then Return 0
    Try
      ' A comparer set on the column takes precedence and receives the two rows themselves, not
      ' their items.
      If _CompareColum.Comparer Is Nothing = False Then
        Return _CompareColum.Comparer.Compare(Me, obj)
      End If
      ' Without a custom comparer, rows are ordered by their items at the compare column's index,
      ' using the item comparison. A missing item at that index, or obj not being a row, ends in
      ' the catch and gives 0.
      Return Me(_CompareColum.ColumnIDX).CompareTo(CType(obj,QuavitoCcListRow)(_CompareColum.ColumnIDX))
    Catch ex As Exception
      Return 0
    End Try
  End Function
  
#End Region
  
End Class
