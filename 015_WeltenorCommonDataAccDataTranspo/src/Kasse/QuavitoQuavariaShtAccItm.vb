' Carries an ID, a date, two Decimal amounts, an edit flag and person fields, and copies itself
' through a BinaryFormatter round trip. MyCloneStrB64 produces Base64 text that the string
' Deserial overload reads back. All three overloads end in the MemoryStream one, which binds only
' the names ShtAccItmBinder allows. Failures come back as Nothing or an empty string rather than
' exceptions.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Kasse

<Serializable()> _
Public Class QuavitoQuavariaShtAccItm

  Dim _thrdObj As New Object
  Public Property ID As Integer
  Public Property BuchDat As Date
  Public Property UmsKmpl As Decimal
  Public Property RestBetr As Decimal
  Public Property FreeForEdit As Boolean

  Public Property PersID As Integer
  Public Property PersNr As Integer

  Dim _PersName As String = String.Empty
  Public Property PersName As String
    Get
      Return _PersName
    End Get
    Set(value As String)
      ' Nothing becomes an empty string before Trim, so PersName never returns Nothing and
      ' surrounding spaces are dropped.
      _PersName = (String.Empty & value).Trim
    End Set
  End Property

  Public Function MyClone() As QuavitoQuavariaShtAccItm

    Dim re As QuavitoQuavariaShtAccItm
    ' Per-instance lock, so two clones of the same item do not run at once; a failure in either
    ' step yields Nothing.
    SyncLock _thrdObj
      Try
        Dim bf As New BinaryFormatter
        Dim ms As New MemoryStream
        bf.Serialize(ms, Me)

        ms.Position = 0
        re = CType(bf.Deserialize(ms), QuavitoQuavariaShtAccItm)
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
        ' The whole buffer is copied regardless of Position.
        Dim m() As Byte = ms.ToArray
        Return Convert.ToBase64String(m)
      Catch ex As Exception
        Return String.Empty
      End Try
    End SyncLock

  End Function

  Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoQuavariaShtAccItm
    Try
      Dim b() As Byte = Convert.FromBase64String(DataB64)
      Return Deserial(New MemoryStream(b))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoQuavariaShtAccItm
    Try
      Return Deserial(New MemoryStream(Data))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoQuavariaShtAccItm
    Try
      Dim bf As New BinaryFormatter
      bf.Binder = New ShtAccItmBinder

      ' Reading restarts at offset 0; bad input, a rejected name or a wrong root type gives
      ' Nothing.
      MS.Position = 0
      Return CType(bf.Deserialize(MS), QuavitoQuavariaShtAccItm)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Private NotInheritable Class ShtAccItmBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
      ' Only the class's own full name and Object are accepted, compared without assemblyName;
      ' every other name throws.
      If typeName = GetType(QuavitoQuavariaShtAccItm).FullName Then Return GetType(QuavitoQuavariaShtAccItm)
      If typeName = GetType(Object).FullName Then Return GetType(Object)
      Throw New SerializationException("Type not allowed: " & typeName)
    End Function
  End Class

End Class
End Namespace
