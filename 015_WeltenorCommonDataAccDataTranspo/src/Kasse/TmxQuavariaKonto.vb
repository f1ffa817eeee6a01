' Holds one account record and copies it through binary serialization. The record has a number, a
' personal number, a description, a DatevKto number, several yes/no flags, a recipient list, a
' remark, and audit fields for user, computer, program and time. The flags are kept as "1"/"0"
' strings behind Boolean properties, and the string setters trim their input and turn Nothing into
' an empty string. MyClone deep-copies in memory, and MyCloneStrB64 yields Base64 text. The
' Deserial overloads for Base64, bytes and stream all end in the stream overload, which restricts
' type resolution with KontoBinder. Failures come back as Nothing or an empty string rather than
' as exceptions.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization.Formatters.Binary

Namespace Kasse
<Serializable()> Public Class TmxQuavariaKonto

#Region "Definitions"
    ''' <summary>
    ''' Instance lock taken only by the two clone methods; as a field it is part of the serialized
    ''' graph.
    ''' </summary>
    Private _thrdObj As New Object
    ''' <summary>
    ''' A freshly constructed account has ID -1 until a caller assigns one.
    ''' </summary>
    Private _ID As Integer = -1
    Private _KtoNr As Integer
    Private _KtoPrsNr As Integer
    Private _KtoBez As String = String.Empty
    Private _DatevKto As Integer
    ''' <summary>
    ''' All six flag fields start at "0", so a new account reads False on every Boolean property.
    ''' </summary>
    Private _IsBook As String = "0"
    Private _IsSystem As String = "0"
    Private _IsDeAct As String = "0"
    Private _IsUsed As String = "0"
    Private _EingSoll As String = "0"
    Private _Empf As String = String.Empty
    Private _Bem As String = String.Empty
    Private _Deleted As String = "0"
    Private _DataUser As Integer
    Private _DataComp As String = String.Empty
    Private _DataProg As String = String.Empty
    ''' <summary>
    ''' Stays at DateTime.MinValue until DataTime is set.
    ''' </summary>
    Private _DataTime As DateTime
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Public Methods"
    Public Property ID() As Integer
        Set(ByVal value As Integer)
            _ID = value
        End Set
        Get
            Return _ID
        End Get
    End Property
    Public Property KtoNr() As Integer
        Set(ByVal value As Integer)
            _KtoNr = value
        End Set
        Get
            Return _KtoNr
        End Get
    End Property
    Public Property KtoPersNr() As Integer
        Set(ByVal value As Integer)
            _KtoPrsNr = value
        End Set
        Get
            Return _KtoPrsNr
        End Get
    End Property
    Public Property KtoBez() As String
        Set(ByVal value As String)
            _KtoBez = (String.Empty & value).Trim
        End Set
        Get
            Return _KtoBez
        End Get
    End Property
    Public Property DatevKto() As Integer
        Set(ByVal value As Integer)
            _DatevKto = value
        End Set
        Get
            Return _DatevKto
        End Get
    End Property
    Public Property IsBook() As Boolean
        Set(ByVal value As Boolean)
            ' Only "1" or "0" is ever written. The getter compares with "1", so only an exact "1"
            ' reads as True.
            If value Then
                _IsBook = "1"
            Else
                _IsBook = "0"
            End If
        End Set
        Get
            Return _IsBook.Equals("1")
        End Get
    End Property
    Public Property IsSystem() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                _IsSystem = "1"
            Else
                _IsSystem = "0"
            End If
        End Set
        Get
            Return _IsSystem.Equals("1")
        End Get
    End Property
    Public Property IsDeAct() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                _IsDeAct = "1"
            Else
                _IsDeAct = "0"
            End If
        End Set
        Get
            Return _IsDeAct.Equals("1")
        End Get
    End Property
    Public Property IsUsed() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                _IsUsed = "1"
            Else
                _IsUsed = "0"
            End If
        End Set
        Get
            Return _IsUsed.Equals("1")
        End Get
    End Property
    Public Property EingSoll() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                _EingSoll = "1"
            Else
                _EingSoll = "0"
            End If
        End Set
        Get
            Return _EingSoll.Equals("1")
        End Get
    End Property
    Public Property Empfang() As String
        Set(ByVal value As String)
            ' Nothing becomes empty and surrounding spaces are removed before the delimiters are
            ' checked.
            _Empf = (String.Empty & value).Trim
            ' An empty result is stored as is; anything else is wrapped in semicolons, so " a;b "
            ' becomes ";a;b;" and "a;" becomes ";a;", leaving each entry between two semicolons.
            If (String.IsNullOrEmpty(_Empf) = False) Then
                If _Empf.StartsWith(";") = False Then _Empf = (";" & _Empf)
                If _Empf.EndsWith(";") = False Then _Empf = (_Empf & ";")
            End If
        End Set
        Get
            Return _Empf
        End Get
    End Property
    Public Property Bem() As String
        Set(ByVal value As String)
            ' Same null-to-empty and trim rule as the other string setters.
            _Bem = (String.Empty & value).Trim
        End Set
        Get
            Return _Bem
        End Get
    End Property
    Public Property Deleted() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                _Deleted = "1"
            Else
                _Deleted = "0"
            End If
        End Set
        Get
            Return _Deleted.Equals("1")
        End Get
    End Property
    Public Property DataUser() As Integer
        Set(ByVal value As Integer)
            _DataUser = value
        End Set
        Get
            Return _DataUser
        End Get
    End Property
    Public Property DataComp() As String
        Set(ByVal value As String)
            _DataComp = (String.Empty & value).Trim
        End Set
        Get
            Return _DataComp
        End Get
    End Property
    Public Property DataProg() As String
        Set(ByVal value As String)
            _DataProg = (String.Empty & value).Trim
        End Set
        Get
            Return _DataProg
        End Get
    End Property
    Public Property DataTime() As DateTime
        Set(ByVal value As DateTime)
            _DataTime = value
        End Set
        Get
            Return _DataTime
        End Get
    End Property

#Region "Clone"
    Public Function MyClone() As TmxQuavariaKonto
        ' Concurrent clone calls on this instance run one at a time; setters do not take this
        ' lock.
        SyncLock (_thrdObj)
            Try
                ' serialize object...
                Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim Strm As New System.IO.MemoryStream
                ' Serialize leaves the stream at its end, so it is rewound before Deserialize
                ' reads it back.
                BinForm.Serialize(Strm, Me) : Strm.Position = 0

                ' deserialize to copy...
                Return DirectCast(BinForm.Deserialize(Strm), TmxQuavariaKonto)
            Catch ex As Exception
            End Try
            ' out...
            Return Nothing
        End SyncLock
    End Function
    ' my version of clone string base64 form
    Public Function MyCloneStrB64() As String
        SyncLock (_thrdObj)
            Try
                ' serialize object...
                Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim Strm As New System.IO.MemoryStream
                BinForm.Serialize(Strm, Me) : Strm.Position = 0

                ' ToArray returns the whole buffer independent of Position; Deserial(String)
                ' reverses this step.
                Return Convert.ToBase64String(Strm.ToArray)
            Catch ex As Exception
            End Try
            ' out...
            Return String.Empty
        End SyncLock
    End Function
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxQuavariaKonto
        Try
            ' A Nothing or malformed Base64 string throws inside the call and is caught, yielding
            ' Nothing.
            Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    Public Shared Function Deserial(ByVal Data() As Byte) As TmxQuavariaKonto
        Try
            ' A Nothing array fails in the MemoryStream constructor and likewise yields Nothing.
            Return Deserial(New System.IO.MemoryStream(Data))
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxQuavariaKonto
        Try
            ' deserialize to copy...
            Dim BinForm As New BinaryFormatter
            ' Unlike MyClone, this path resolves every type name through KontoBinder.
            BinForm.Binder = New KontoBinder
            ' Reading always starts at offset 0, so the caller's stream position does not matter.
            MS.Position = 0
            ' If the binder rejects a type or the root object is not a TmxQuavariaKonto, the
            ' exception is caught below and Nothing is returned.
            Return DirectCast(BinForm.Deserialize(MS), TmxQuavariaKonto)
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    ' only the types of this class graph are bound
    Private NotInheritable Class KontoBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Only the full type name is checked and assemblyName is not used, so the local type
            ' is returned whatever assembly the stream names.
            If typeName = GetType(TmxQuavariaKonto).FullName Then Return GetType(TmxQuavariaKonto)
            If typeName = GetType(Object).FullName Then Return GetType(Object)
            ' Any name other than the two above throws here, which Deserial(MemoryStream) turns
            ' into Nothing.
            Throw New System.Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
        End Function
    End Class
#End Region

#End Region

End Class
End Namespace
