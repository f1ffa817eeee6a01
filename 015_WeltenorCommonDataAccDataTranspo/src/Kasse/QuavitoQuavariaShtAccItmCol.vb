' Holds an ordered list of QuavitoQuavariaShtAccItm on top of CollectionBase, with Add, Remove and
' Item reporting failure as False or Nothing instead of throwing. It has the same binary copy and
' Base64 round trip as the single item. Deserialization resolves each recorded type from its name
' and assembly, then lets IsAllowed check it. Arrays and List(Of T) are judged by their element
' type; anything in this collection's assembly passes, as does a fixed set of core-library types.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Kasse
<Serializable()> _
Public Class QuavitoQuavariaShtAccItmCol
  Inherits CollectionBase

  Dim _thrdObj As New Object

  Public Function Add(ByVal Konto As QuavitoQuavariaShtAccItm) As Boolean
    Try
      ' CollectionBase throws on a Nothing item, so adding Nothing returns False.
      Me.List.Add(Konto)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public Function Remove(ByVal Konto As QuavitoQuavariaShtAccItm) As Boolean
    Try
      ' A missing item makes CollectionBase throw ArgumentException, so the call returns False
      ' rather than doing nothing.
      Me.List.Remove(Konto)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public Function Remove(ByVal Index As Integer) As Boolean
    Try
      Me.List.RemoveAt(Index)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Overloads ReadOnly Property Item(ByVal Index As Integer) As QuavitoQuavariaShtAccItm
    Get
      Try
        Return CType(List(Index), QuavitoQuavariaShtAccItm)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  Public Function MyClone() As QuavitoQuavariaShtAccItmCol

    Dim re As QuavitoQuavariaShtAccItmCol
    SyncLock _thrdObj
      Try
        Dim bf As New BinaryFormatter
        Dim ms As New MemoryStream
        bf.Serialize(ms, Me)

        ms.Position = 0
        re = CType(bf.Deserialize(ms), QuavitoQuavariaShtAccItmCol)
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

  Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoQuavariaShtAccItmCol
    Try
      Dim b() As Byte = Convert.FromBase64String(DataB64)
      Return Deserial(New MemoryStream(b))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoQuavariaShtAccItmCol
    Try
      Return Deserial(New MemoryStream(Data))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoQuavariaShtAccItmCol
    Try
      Dim bf As New BinaryFormatter
      bf.Binder = New AllowedTypesBinder

      ' Position is reset to 0, and a rejected type or a wrong root type returns Nothing.
      MS.Position = 0
      Return CType(bf.Deserialize(MS), QuavitoQuavariaShtAccItmCol)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function


  Private Class AllowedTypesBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
      ' Passing False makes Type.GetType return Nothing for a name it cannot load instead of
      ' throwing, so both cases end in the same SerializationException.
      Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
      If t Is Nothing OrElse Not IsAllowed(t) Then
        Throw New SerializationException("Type not allowed: " & typeName)
      End If
      Return t
    End Function

    Private Shared Function IsAllowed(ByVal t As Type) As Boolean
      ' Arrays are judged by element type, recursively, so Integer()() passes through two calls to
      ' reach Integer.
      If t.IsArray Then Return IsAllowed(t.GetElementType())
      If t.Assembly Is GetType(QuavitoQuavariaShtAccItmCol).Assembly Then Return True
      ' Outside this assembly, only types from the assembly that defines Object go on to the
      ' checks below.
      If t.Assembly IsNot GetType(Object).Assembly Then Return False
      ' Decimal and DateTime are not primitive, so they need the explicit entries on the next
      ' line.
      If t.IsPrimitive OrElse t.IsEnum Then Return True
      If t Is GetType(Object) OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(DateTime) OrElse t Is GetType(TimeSpan) OrElse t Is GetType(Guid) OrElse t Is GetType(ArrayList) Then Return True
      ' List(Of String) is allowed through its argument String, while Dictionary(Of K, V) fails
      ' the definition test and reaches False.
      If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(List(Of )) Then Return IsAllowed(t.GetGenericArguments()(0))
      Return False
    End Function
  End Class

End Class
End Namespace
