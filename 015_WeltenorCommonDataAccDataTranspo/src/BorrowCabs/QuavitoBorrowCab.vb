' Keeps one borrowing record (two integer keys, a start and an end date, a deleted flag) and adds
' change detection and a binary round trip. GetRowHashCode digests the instance through
' QuavitoDataAccHashing as SHA-256 Base64 text, and HasDataChanged compares that digest with the
' inherited RowHash. MyClone and MyCloneStrB64 write the instance with BinaryFormatter. Every
' Deserial overload ends in the MemoryStream one, which reads through the collection class's
' binder.
Imports Weltenor.Common.DataAcc.General
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Weltenor.Common.DataAcc.DataExchange

Namespace BorrowCabs
<Serializable()> _
Public Class QuavitoBorrowCab
  Inherits QuavitoDbAccBase

  ''' <summary>
  ''' Lock held by MyClone and MyCloneStrB64; it keeps two serializations of the same instance apart
  ''' but does not guard the property setters.
  ''' </summary>
  Dim _ThrdObj As New Object

  <QuavitoGenHashHandle(1)>
  Dim _fkFzgID As Integer
  <QuavitoGenHashHandle(2)>
  Dim _fkCltID As Integer
  <QuavitoGenHashHandle(3)>
  Dim _Start As Date = New DateTime(1900, 1, 1)
  <QuavitoGenHashHandle(4)>
  Dim _End As Date = New DateTime(2100, 12, 31)
  <QuavitoGenHashHandle(5)>
  Dim _Deleted As Boolean = False

  Public Overrides Function GetRowHashCode() As String
    Return QuavitoDataAccHashing.GetQuavitoHashB64(Me, QuavitoHashTypes.HashSHA256)
  End Function

  Public Overrides Function HasDataChanged() As Boolean
    ' An edit that is later undone yields the same digest again, so it counts as unchanged.
    Return Not RowHash.Equals(GetRowHashCode())
  End Function

  Public Property fkVehicleID As Integer
    Get
      Return _fkFzgID
    End Get
    Set(value As Integer)
      _fkFzgID = value
    End Set
  End Property

  Public Property fkClientID As Integer
    Get
      Return _fkCltID
    End Get
    Set(value As Integer)
      _fkCltID = value
    End Set
  End Property

  Public Property Start As Date
    Get
      Return _Start
    End Get
    Set(value As Date)
      _Start = value
    End Set
  End Property

  Public Property [End] As Date
    Get
      Return _End
    End Get
    Set(value As Date)
      _End = value
    End Set
  End Property

  Public Property Deleted As Boolean
    Get
      Return _Deleted
    End Get
    Set(value As Boolean)
      _Deleted = value
    End Set
  End Property

  Public Function MyClone() As QuavitoBorrowCab

    Dim re As QuavitoBorrowCab
    SyncLock _ThrdObj
      Try
        ' Writing to memory and reading back yields a separate object; any exception in either
        ' step makes the result Nothing.
        Dim bf As New BinaryFormatter
        Dim ms As New MemoryStream
        bf.Serialize(ms, Me)

        ms.Position = 0
        re = CType(bf.Deserialize(ms), QuavitoBorrowCab)
      Catch ex As Exception
        re = Nothing
      End Try
    End SyncLock

    Return re
  End Function

  Public Function MyCloneStrB64() As String

    SyncLock _ThrdObj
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

  Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoBorrowCab
    Try
      ' Bad Base64 or a Nothing argument throws here, and that also ends as Nothing.
      Dim b() As Byte = Convert.FromBase64String(DataB64)
      Return Deserial(New MemoryStream(b))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoBorrowCab
    Try
      Return Deserial(New MemoryStream(Data))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoBorrowCab
    Try
      Dim bf As New BinaryFormatter
      bf.Binder = New QuavitoBorrowCabCol.BorrowCabBinder

      ' Reading starts at offset 0 whatever position the caller left. A stream holding another
      ' allowed type, such as the collection, fails the cast and returns Nothing.
      MS.Position = 0
      Return CType(bf.Deserialize(MS), QuavitoBorrowCab)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function


End Class
End Namespace
