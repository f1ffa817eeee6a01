' Carries the fields of a borrowing record together with a licence text, a client name and
' counters, and copies itself through a BinaryFormatter round trip. MyCloneStrB64 produces Base64
' text that the string Deserial overload reads back. All three Deserial overloads end in the
' MemoryStream one, which binds only the names InfoItemBinder lists. Failures on either side come
' back as Nothing or an empty string, not as exceptions.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace BorrowCabs

<Serializable()> _
Public Class QuavitoBorrowCabInfoItem

  Dim _ThrdObj As New Object

  Public Property ID As Integer
  Public Property fkVehicleID As Integer
  Public Property fkClientID As Integer
  Public Property Start As Date = New DateTime(1900, 1, 1)
  Public Property [End] As Date = New DateTime(2100, 12, 31)
  Public Property Deleted As Boolean = False

  Dim _Kennz As String = String.Empty
  Public Property TrafficLicence As String
    Get
      Return _Kennz
    End Get
    Set(value As String)
      ' Concatenating with String.Empty turns a Nothing value into an empty string before Trim, so
      ' the property never returns Nothing; "  AB 12 " is stored as "AB 12".
      _Kennz = (String.Empty & value).Trim
    End Set
  End Property

  Public Property LicenceID As Integer

  Dim _cltName As String = String.Empty
  Public Property ClientName As String
    Get
      Return _cltName
    End Get
    Set(value As String)
      ' Same normalisation as TrafficLicence: Nothing becomes empty, and outer spaces are dropped.
      _cltName = (String.Empty & value).Trim
    End Set
  End Property

  Public Property Bcnt As Integer
  Public Property LicenceArea As Integer = 0
  Public Property BCntID As Integer = 0

  ReadOnly Property IsBorrowed As Boolean
    Get
      ' Only a positive Bcnt counts; 0, the default, and any negative value give False.
      Return Bcnt > 0
    End Get
  End Property

  Public Function MyClone() As QuavitoBorrowCabInfoItem

    Dim re As QuavitoBorrowCabInfoItem
    SyncLock _ThrdObj
      Try
        Dim bf As New BinaryFormatter
        Dim ms As New MemoryStream
        bf.Serialize(ms, Me)

        ' Rewound so the formatter reads the copy from the first byte.
        ms.Position = 0
        re = CType(bf.Deserialize(ms), QuavitoBorrowCabInfoItem)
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
        ' ToArray copies the whole buffer, and the result is the text that Deserial(String) reads
        ' back.
        Dim m() As Byte = ms.ToArray
        Return Convert.ToBase64String(m)
      Catch ex As Exception
        Return String.Empty
      End Try
    End SyncLock

  End Function

  Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoBorrowCabInfoItem
    Try
      Dim b() As Byte = Convert.FromBase64String(DataB64)
      Return Deserial(New MemoryStream(b))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoBorrowCabInfoItem
    Try
      Return Deserial(New MemoryStream(Data))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoBorrowCabInfoItem
    Try
      Dim bf As New BinaryFormatter
      bf.Binder = New InfoItemBinder

      ' The caller's stream is read from offset 0; a bad stream or a wrong root type returns
      ' Nothing.
      MS.Position = 0
      Return CType(bf.Deserialize(MS), QuavitoBorrowCabInfoItem)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function


  Private NotInheritable Class InfoItemBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
      ' Matches the full type name only and ignores assemblyName. The six names cover the class,
      ' the field types it declares and Object; any other name throws, which Deserial turns into
      ' Nothing.
      Select Case typeName
        Case GetType(QuavitoBorrowCabInfoItem).FullName
          Return GetType(QuavitoBorrowCabInfoItem)
        Case GetType(Object).FullName
          Return GetType(Object)
        Case GetType(String).FullName
          Return GetType(String)
        Case GetType(Integer).FullName
          Return GetType(Integer)
        Case GetType(Boolean).FullName
          Return GetType(Boolean)
        Case GetType(Date).FullName
          Return GetType(Date)
      End Select
      Throw New SerializationException("Type not allowed: " & typeName)
    End Function
  End Class

End Class
End Namespace
