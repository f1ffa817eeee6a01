' Holds an ordered list of QuavitoBorrowCab items on top of CollectionBase and gives the list the
' same BinaryFormatter copy and Base64 round trip as a single item. Add, Remove and Item report
' failure as False or Nothing instead of throwing. The nested BorrowCabBinder limits which type
' names deserialization may build.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace BorrowCabs
<Serializable()> _
Public Class QuavitoBorrowCabCol
  Inherits CollectionBase
  Const cTAGID = &H31600

  Dim _thrdObj As New Object

  Public Function Add(ByVal Vehicle As QuavitoBorrowCab) As Boolean
    Try
      ' CollectionBase rejects a Nothing item with ArgumentNullException, so Add(Nothing) returns
      ' False.
      Me.List.Add(Vehicle)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public Function Remove(ByVal Vehicle As QuavitoBorrowCab) As Boolean
    Try
      ' Items are matched by Equals. An item not in the list makes CollectionBase throw
      ' ArgumentException, so the result is False.
      Me.List.Remove(Vehicle)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public Function Remove(ByVal Index As Integer) As Boolean
    Try
      ' An index below 0, or at Count or above, returns False and leaves the list as it was.
      Me.List.RemoveAt(Index)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Overloads ReadOnly Property Item(ByVal Index As Integer) As QuavitoBorrowCab
    Get
      Try
        ' An out-of-range index gives Nothing instead of an exception.
        Return CType(List(Index), QuavitoBorrowCab)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property


  Public Function MyClone() As QuavitoBorrowCabCol

    Dim re As QuavitoBorrowCabCol
    SyncLock _thrdObj
      Try
        Dim bf As New BinaryFormatter
        Dim ms As New MemoryStream
        bf.Serialize(ms, Me)

        ms.Position = 0
        re = CType(bf.Deserialize(ms), QuavitoBorrowCabCol)
      Catch ex As Exception
        re = Nothing
      End Try
    End SyncLock

    Return re
  End Function

  Public Function MyCloneStrB64() As String

    SyncLock _thrdObj
      Try
        Dim bf As New BinaryFormatter
        Dim ms As New MemoryStream
        bf.Serialize(ms, Me)

        ms.Position = 0
        Dim m() As Byte = ms.ToArray
        Return Convert.ToBase64String(m)
      Catch ex As Exception
        Return String.Empty
      End Try
    End SyncLock

  End Function

  Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoBorrowCabCol
    Try
      Dim b() As Byte = Convert.FromBase64String(DataB64)
      Return Deserial(New MemoryStream(b))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoBorrowCabCol
    Try
      Return Deserial(New MemoryStream(Data))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoBorrowCabCol
    Try
      Dim bf As New BinaryFormatter
      bf.Binder = New BorrowCabBinder

      ' Position is reset to 0 before reading. A binder rejection, a stream error or a wrong root
      ' type returns Nothing.
      MS.Position = 0
      Return CType(bf.Deserialize(MS), QuavitoBorrowCabCol)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ' Also used by QuavitoBorrowCab.Deserial: a borrow cab's types are a part of the collection's.
  Friend NotInheritable Class BorrowCabBinder
    Inherits System.Runtime.Serialization.SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
      ' Only the type name is compared and assemblyName is ignored, so the assembly recorded in
      ' the stream does not matter. ArrayList is listed because CollectionBase keeps its items in
      ' one.
      For Each t As Type In New Type() {GetType(QuavitoBorrowCabCol), GetType(QuavitoBorrowCab), GetType(ArrayList), GetType(Object)}
        If typeName = t.FullName Then Return t
      Next
      ' Every other name throws, and the calling Deserial turns that into Nothing.
      Throw New System.Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
    End Function
  End Class


End Class
End Namespace
