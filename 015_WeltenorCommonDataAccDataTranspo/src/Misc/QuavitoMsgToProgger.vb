' Carries one message record (IDs, user name, subject, realm, text and date) and copies it through
' BinaryFormatter, either into a new object or as a Base64 string. The string and byte-array
' Deserial overloads wrap their input in a MemoryStream and pass it to the stream overload. That
' overload rewinds the stream and reads it with a binder that accepts only the type names of this
' class and its field types. Each copy and read method catches its exceptions and returns Nothing
' or an empty string instead.
Imports Weltenor.Common.Tools.Misc
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace Misc
  <Serializable()> _
  Public Class QuavitoMsgToProgger

#Region "Object Declarations"
    ''' <summary>
    ''' Lock for the two clone methods, so clone calls on one instance run one at a time; the
    ''' property setters do not take it. Being a field, it is serialized too, which is why the
    ''' binder admits System.Object.
    ''' </summary>
    Private _thrdObj As New Object
#End Region
#Region "Properties And Stuff"
    Public Property ID As Integer
    Public Property UserID As Integer

    Private _UserName As String = String.Empty
    Public Property UserName As String
      Get
        Return _UserName
      End Get
      Set(value As String)
        _UserName = QuavitoTools.StringTrim(value, 128)
      End Set
    End Property

    Private _Subject As String = String.Empty
    Public Property Subject As String
      Get
        Return _Subject
      End Get
      Set(value As String)
        _Subject = QuavitoTools.StringTrim(value, 128)
      End Set
    End Property

    Public Property RealmID As Integer

    Private _RealmStr As String = String.Empty
    Public Property RealmStr As String
      Get
        Return _RealmStr
      End Get
      Set(value As String)
        ' Turns Nothing into an empty string but, unlike Message, keeps surrounding spaces.
        _RealmStr = String.Empty & value
      End Set
    End Property

    Private _Msg As String = String.Empty
    Public Property Message As String
      Get
        Return _Msg
      End Get
      Set(value As String)
        _Msg = (String.Empty & value).Trim
      End Set
    End Property

    Private _Date As Date = #1/1/1900#
    Public Property [Date] As Date
      Get
        Return _Date
      End Get
      Set(value As Date)
        _Date = value
      End Set
    End Property
#End Region
#Region "Common Methods"
    ''' <summary>
    ''' Makes a deep copy by serializing this instance into memory and reading it back from position
    ''' 0. Any failure returns Nothing.
    ''' </summary>
    Public Function MyClone() As QuavitoMsgToProgger
      SyncLock _thrdObj
        Try
          Dim bformat As New BinaryFormatter
          Dim stream = New MemoryStream
          bformat.Serialize(stream, Me)
          stream.Position = 0
          Return bformat.Deserialize(stream)
        Catch ex As Exception
          Return Nothing
        End Try
      End SyncLock
    End Function
    ''' <summary>
    ''' Same serialization as MyClone, returned as Base64 in the form Deserial(String) reads.
    ''' </summary>
    Public Function MyCloneStrB64() As String
      SyncLock _thrdObj
        Try
          Dim bformat As New BinaryFormatter
          Dim stream = New MemoryStream
          bformat.Serialize(stream, Me)
          stream.Position = 0
          Return Convert.ToBase64String(stream.ToArray)
        Catch ex As Exception
          Return String.Empty
        End Try
      End SyncLock
    End Function
    Public Shared Function Deserial(DataB64 As String) As QuavitoMsgToProgger
      Try
        Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function
    Public Shared Function Deserial(Data As Byte()) As QuavitoMsgToProgger
      Try
        Return Deserial(New MemoryStream(Data))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function
    Public Shared Function Deserial(MS As MemoryStream) As QuavitoMsgToProgger
      Try
        Dim bf1 As New BinaryFormatter
        bf1.Binder = New OwnTypeBinder
        ' Rewinds first, so a stream that was just written can be passed in without resetting it.
        MS.Position = 0
        ' A stream whose root object is another allowed type, such as a String, fails this cast
        ' and yields Nothing.
        Return DirectCast(bf1.Deserialize(MS), QuavitoMsgToProgger)
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ' Only the types this class is made of may be read back from a stream.
    Private NotInheritable Class OwnTypeBinder
      Inherits SerializationBinder
      Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        ' Matches the full type name only and ignores assemblyName. System.Int32 and
        ' System.DateTime cover the ID and Date fields. Any other name throws, which the calling
        ' Deserial turns into Nothing.
        For Each AllowedType As Type In {GetType(QuavitoMsgToProgger), GetType(Object), GetType(String), GetType(Integer), GetType(Date)}
          If AllowedType.FullName = typeName Then Return AllowedType
        Next
        Throw New SerializationException("Type not allowed: " & typeName)
      End Function
    End Class
#End Region
  End Class
End Namespace
