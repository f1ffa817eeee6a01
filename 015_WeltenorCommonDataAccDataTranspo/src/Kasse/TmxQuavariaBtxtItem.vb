' Holds one text line of a cash booking (incoming and outgoing amount, tax rate, a focus index,
' account reference and a deletion flag) and copies it through binary serialization. MyClone makes
' an in-memory deep copy, and MyCloneStrB64 turns the same serialized bytes into Base64 text. The
' three Deserial overloads read Base64 text, a byte array or a stream, and all funnel into the
' stream overload, which installs ItemBinder so that only listed type names resolve. The copy and
' read paths report failure by returning Nothing or an empty string instead of throwing.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization.Formatters.Binary

Namespace Kasse
<Serializable()> Public Class TmxQuavariaBtxtItem

#Region "Definitions"
    ''' <summary>
    ''' Instance lock used only by the two clone methods; property setters do not take it, and as a
    ''' field it is serialized along with the item.
    ''' </summary>
    Private _thrdObj As New Object
    Private _ID As Integer
    Private _BText As String = String.Empty
    Private _Eing As Decimal
    Private _Ausg As Decimal
    Private _MwStSatz As Decimal
    Private _FokusFeld As Integer
    Private _KtoID As Integer
    Private _KtoNr As Integer
    Private _KtoBez As String
    Private _IsToDel As Boolean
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
    Public Property BText() As String
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so a
            ' null value is stored as empty and "  Miete " becomes "Miete".
            _BText = (String.Empty & value).Trim
        End Set
        Get
            Return _BText
        End Get
    End Property
    Public Property Eingang() As Decimal
        Set(ByVal value As Decimal)
            _Eing = value
        End Set
        Get
            Return _Eing
        End Get
    End Property
    Public Property Ausgang() As Decimal
        Set(ByVal value As Decimal)
            _Ausg = value
        End Set
        Get
            Return _Ausg
        End Get
    End Property
    Public Property MwStSatz() As Decimal
        Set(ByVal value As Decimal)
            _MwStSatz = value
        End Set
        Get
            Return _MwStSatz
        End Get
    End Property
    Public Property FokusFeld() As Integer
        Set(ByVal value As Integer)
            _FokusFeld = value
        End Set
        Get
            Return _FokusFeld
        End Get
    End Property
    Public Property KtoID() As Integer
        Set(ByVal value As Integer)
            _KtoID = value
        End Set
        Get
            Return _KtoID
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
    Public Property KtoBez() As String
        Set(ByVal value As String)
            _KtoBez = value
        End Set
        Get
            Return _KtoBez
        End Get
    End Property
    ' misc flags..
    Public Property IsToDel() As Boolean
        Set(ByVal value As Boolean)
            _IsToDel = value
        End Set
        Get
            Return _IsToDel
        End Get
    End Property

#Region "Clone"
    Public Function MyClone() As TmxQuavariaBtxtItem
        ' Concurrent clone calls on the same instance run one at a time here.
        SyncLock (_thrdObj)
            Try
                ' serialize object...
                Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim Strm As New System.IO.MemoryStream
                ' Serialize leaves the position at the end of the data, so the stream is rewound
                ' before Deserialize reads it back.
                BinForm.Serialize(Strm, Me) : Strm.Position = 0

                ' deserialize to copy...
                Return DirectCast(BinForm.Deserialize(Strm), TmxQuavariaBtxtItem)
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

                ' ToArray copies the whole buffer whatever the Position is; the text can be turned
                ' back into an item with Deserial(String).
                Return Convert.ToBase64String(Strm.ToArray)
            Catch ex As Exception
            End Try
            ' out...
            Return String.Empty
        End SyncLock
    End Function
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxQuavariaBtxtItem
        Try
            ' A Nothing argument or invalid Base64 throws inside this call, the exception is
            ' caught, and the caller gets Nothing.
            Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    Public Shared Function Deserial(ByVal Data() As Byte) As TmxQuavariaBtxtItem
        Try
            ' A Nothing array makes the MemoryStream constructor throw, which also ends in
            ' Nothing.
            Return Deserial(New System.IO.MemoryStream(Data))
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxQuavariaBtxtItem
        Try
            ' deserialize to copy...
            Dim BinForm As New BinaryFormatter
            BinForm.Binder = New ItemBinder()
            ' Reading starts at offset 0 on every call, so a stream that was just written can be
            ' passed in without rewinding it first.
            MS.Position = 0
            Return DirectCast(BinForm.Deserialize(MS), TmxQuavariaBtxtItem)
        Catch ex As Exception
        End Try

        ' out...
        Return Nothing
    End Function
    ' binds only the types this item is made of
    Private NotInheritable Class ItemBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim allowed() As Type = {GetType(TmxQuavariaBtxtItem), GetType(Object), GetType(String), GetType(Integer), GetType(Decimal), GetType(Boolean)}
            For Each t As Type In allowed
                ' Only the full type name is compared, ordinally and case-sensitively, and
                ' assemblyName is not used, so a listed type resolves to the local type whatever
                ' assembly the stream names.
                If String.Equals(t.FullName, typeName, StringComparison.Ordinal) Then Return t
            Next
            ' The exception propagates to Deserial(MemoryStream), which catches it and returns
            ' Nothing.
            Throw New System.Runtime.Serialization.SerializationException("Type not permitted: " & typeName)
        End Function
    End Class
#End Region

#End Region

End Class
End Namespace
