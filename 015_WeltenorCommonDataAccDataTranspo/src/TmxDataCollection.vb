' Holds items of one concrete ITmxDataAccItem type, fixed by the prototype passed to the
' constructor, and converts between those items and multi-line text. FromDataLine parses each
' non-empty line into a fresh instance obtained from the prototype. ToDataLine writes each item
' back as one line, so the collection itself fits the same item interface. Add and Remove report
' failure by returning False instead of throwing.
Imports System.IO
Imports System.Text
Public Class TmxDataCollection
 Inherits CollectionBase
 Implements ITmxDataAccItem

 Private _ProtoType As ITmxDataAccItem

 Public Sub New(ByVal ProtoType As ITmxDataAccItem)
  _ProtoType = ProtoType
 End Sub

 Public Function Add(ByVal Line As String) As Boolean
  Dim _RetVal As Boolean

  Try
   _RetVal = True
   ' Each line gets a new instance from the prototype; the item is added only if FromDataLine
   ' accepts the line.
   Dim _Item As ITmxDataAccItem = _ProtoType.GetNewInstance
   If Not _Item.FromDataLine(Line) Then
    _RetVal = False
    Exit Try
   End If
   List.Add(_Item)
  Catch ex As Exception
   _RetVal = False
  End Try
  Return _RetVal
 End Function

 Public Function Add(ByVal Item As ITmxDataAccItem) As Boolean
  Dim _RetVal As Boolean
  Try
   _RetVal = True
   ' The type must match the prototype exactly, so a subclass is rejected; a Nothing Item throws
   ' inside the Try, and the method returns False.
   If Not Item.GetType.Equals(_ProtoType.GetType) Then
    _RetVal = False
    Exit Try
   End If

   List.Add(Item)
  Catch ex As Exception
   _RetVal = False
  End Try

  Return _RetVal
 End Function

 Public Function Remove(ByVal Index As Integer) As Boolean
  Dim _RetVal As Boolean

  Try
   _RetVal = True
   List.RemoveAt(Index)
  Catch ex As Exception
   _RetVal = False
  End Try

  Return _RetVal
 End Function

 Public Function Remove(ByVal Item As ITmxDataAccItem) As Boolean
  Dim _RetVal As Boolean

  Try
   _RetVal = True
   ' Removing an item that is not in the list makes CollectionBase throw, and the method returns
   ' False.
   List.Remove(Item)
  Catch ex As Exception
   _RetVal = False
  End Try

  Return _RetVal
 End Function

 Default Public ReadOnly Property Item(ByVal Index As Integer) As ITmxDataAccItem
  Get
   Try
    Item = CType(List(Index), ITmxDataAccItem)
   Catch ex As Exception
    Item = Nothing
   End Try
  End Get
 End Property

 Public Function FromDataLine(ByVal Data As String) As Boolean Implements ITmxDataAccItem.FromDataLine
  Dim _RetVal As Boolean = Nothing

  Try
   _RetVal = True
   ' Existing items are cleared first. If a line fails to parse, the method returns False but
   ' keeps the items added before it; for the three lines "a", "" and "b", two items are added.
   Me.Clear()

   Dim rdlDat As New StringReader(Data)
   Dim readLine As String = Nothing

   Do
    readLine = rdlDat.ReadLine
    If Not String.IsNullOrEmpty(readLine) Then
     If Not Add(readLine) Then
      Throw New ApplicationException
     End If
    End If

   Loop Until readLine Is Nothing
  Catch ex As Exception
   _RetVal = False
  End Try

  Return _RetVal
 End Function

 Public Function GetNewInstance() As ITmxDataAccItem Implements ITmxDataAccItem.GetNewInstance
  Return Nothing
 End Function

 Public Function ToDataLine() As String Implements ITmxDataAccItem.ToDataLine
  Return Me.ToDataLine(Nothing)
 End Function

 Public Function ToDataLine(ByRef IsOk As Boolean) As String Implements ITmxDataAccItem.ToDataLine
  Dim _RetVal As String = Nothing

  Try
   IsOk = True

   Dim sb As New StringBuilder
   Dim _ok As Boolean = Nothing
   For Each _Item As ITmxDataAccItem In List
    ' AppendLine ends every item with a line break, including the last one; a single failing item
    ' turns the whole result into an empty string with IsOk False.
    sb.AppendLine(_Item.ToDataLine(_ok))
    If Not _ok Then
     Throw New ApplicationException
    End If
   Next

   _RetVal = sb.ToString
  Catch ex As Exception
   IsOk = False
   _RetVal = String.Empty
  End Try

  Return _RetVal
 End Function

End Class
