' Represents one comment record with dates, a change counter, a type, a title, text and state
' flags, plus a nested TmxCommentItemCol tied to this item's ID. The setters normalize their
' input: dates are clamped into a fixed window, Changes stays non-negative, Title goes through
' TmxTools.StringTrim and Comment is trimmed. GetRowHashCode computes a SHA1 Base64 hash of the
' item, and HasDataChanged compares it with the RowHash kept by TmxDbAccBase. Cloning and Deserial
' use a BinaryFormatter round trip with TmxPersonItem.PersonalBinder, as TmxAddressItemCol does.
Imports System.IO
Imports ObleZa.Common.DAP
Imports Weltenor.Common.Tools
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Personal
    ''' <summary>
    ''' The TmxHandleTlv attribute carries tag &amp;H30C00; unlike TmxAddressItemCol, this class has
    ''' no ToTlv or FromTlv method of its own.
    ''' </summary>
    <Serializable(), _
        TmxCodeInfoAttribute("Jan Beispiel", "03.01.2010", "0.1.1", LastChangeDesc:=""), _
        TmxHandleTlv(&H30C00, TlvBinary.KsTlvBinDataTypes.KsTlvTAITAV)> _
    Public Class TmxCommentItem
        Inherits TmxDbAccBase

        Private _thrdObj As New Object

        ''' <summary>
        ''' The TmxGenHashHandle ordinals 1 to 11 number the hashed fields; _thrdObj and _Comments
        ''' carry no such attribute.
        ''' </summary>
        <TmxGenHashHandle(1)> Private _fkID As Integer = 0
        ''' <summary>
        ''' The default dates equal the floor and ceiling values that the date setters clamp to.
        ''' </summary>
        <TmxGenHashHandle(2)> Private _FirstDate As Date = New Date(1900, 1, 1) ' Datum des Ersteintrages
        <TmxGenHashHandle(3)> Private _LastDate As Date = New Date(1900, 1, 1) ' Letzte Änderung des Eintrages
        <TmxGenHashHandle(4)> Private _ValidUpTo As Date = New Date(2100, 1, 1) ' Wenn ein Eintrag nur bis zu einem gewissen Datum gilt

        <TmxGenHashHandle(5)> Private _Changes As Integer = 0                   ' Zählt die Anzahl der Änderungen, die bisher durchgeführt wurden
        <TmxGenHashHandle(6)> Private _MsgType As Integer = 0                   ' Erlaubt eine Unterscheidung der Typen
        <TmxGenHashHandle(7)> Private _Title As String = String.Empty           ' Der eigentliche Titel des Eintrages
        <TmxGenHashHandle(8)> Private _Comment As String = String.Empty         ' Der eigentliche Text des Kommentars
        <TmxGenHashHandle(9)> Private _IsToEdit As Boolean = True
        <TmxGenHashHandle(10)> Private _Locked As Boolean = False
        <TmxGenHashHandle(11)> Private _Deleted As Boolean = False

        ''' <summary>
        ''' The collection is built with the ID the base class holds at initialization; within this
        ''' class, only the Comments setter reassigns its ParentID afterwards.
        ''' </summary>
        Private _Comments As New TmxCommentItemCol(ID)

        Public Property fkID() As Integer
            Get
                Return Me._fkID
            End Get
            Set(ByVal value As Integer)
                Me._fkID = value
            End Set
        End Property

        ''' <summary>
        ''' A value below the floor is raised to the floor. Any value after the last whole second
        ''' before the ceiling, even a fraction of a second later, becomes the ceiling itself, so no
        ''' time between those two points is ever stored.
        ''' </summary>
        Public Overloads Property FirstDate() As Date
            Get
                Return _FirstDate
            End Get
            Set(ByVal value As Date)
                If value < New Date(1900, 1, 1) Then value = New Date(1900, 1, 1)
                If value > New Date(2099, 12, 31, 23, 59, 59) Then value = New Date(2100, 1, 1)
                _FirstDate = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same clamping to the floor and ceiling as FirstDate.
        ''' </summary>
        Public Overloads Property LastDate() As Date
            Get
                Return _LastDate
            End Get
            Set(ByVal value As Date)
                If value < New Date(1900, 1, 1) Then value = New Date(1900, 1, 1)
                If value > New Date(2099, 12, 31, 23, 59, 59) Then value = New Date(2100, 1, 1)
                _LastDate = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same clamping as FirstDate, so an open-ended entry keeps the ceiling value.
        ''' </summary>
        Public Overloads Property ValidUpTo() As Date
            Get
                Return _ValidUpTo
            End Get
            Set(ByVal value As Date)
                If value < New Date(1900, 1, 1) Then value = New Date(1900, 1, 1)
                If value > New Date(2099, 12, 31, 23, 59, 59) Then value = New Date(2100, 1, 1)
                _ValidUpTo = value
            End Set
        End Property

        ''' <summary>
        ''' Negative counts are stored as 0, so -3 becomes 0.
        ''' </summary>
        Public Overloads Property Changes() As Integer
            Get
                Return _Changes
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _Changes = value
            End Set
        End Property

        Public Overloads Property MsgType() As Integer
            Get
                Return _MsgType
            End Get
            Set(ByVal value As Integer)
                _MsgType = value
            End Set
        End Property

        Public Overloads Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                ' The value is passed with limit 128 to TmxTools.StringTrim, and whatever that
                ' helper returns is stored.
                _Title = TmxTools.StringTrim(value, 128)
            End Set
        End Property

        Public Overloads Property Comment() As String
            Get
                Return _Comment
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim
                ' runs, and "  text " becomes "text".
                _Comment = (String.Empty + value).Trim
            End Set
        End Property

        Public Overloads Property IsToEdit() As Boolean
            Get
                Return _IsToEdit
            End Get
            Set(ByVal value As Boolean)
                _IsToEdit = value
            End Set
        End Property

        Public Overloads Property Locked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal value As Boolean)
                _Locked = value
            End Set
        End Property

        Public Overloads Property Deleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal value As Boolean)
                _Deleted = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing installs a fresh empty collection tied to ID. A non-Nothing collection
        ''' is stored by reference, and its ParentID is rewritten to this item's ID, which every
        ''' other holder of that collection will also see.
        ''' </summary>
        Public Property Comments() As TmxCommentItemCol
            Get
                Return _Comments
            End Get
            Set(ByVal value As TmxCommentItemCol)
                If value Is Nothing Then
                    _Comments = New TmxCommentItemCol(ID)
                Else
                    _Comments = value
                    _Comments.ParentID = ID
                End If
            End Set
        End Property

        ''' <summary>
        ''' The whole item is passed to TmxDataAccHashing with the SHA1 choice, and the hash comes
        ''' back as Base64 text, which HasDataChanged compares with RowHash.
        ''' </summary>
        Public Overrides Function GetRowHashCode() As String
            Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.zzSHA1)
        End Function

        ''' <summary>
        ''' RowHash must hold a value before this call, because Equals is invoked on it. The result
        ''' is True whenever the fresh hash differs from it.
        ''' </summary>
        Public Overrides Function HasDataChanged() As Boolean
            Return (Not RowHash.Equals(GetRowHashCode))
        End Function

#Region "COMMON: Clone, serialize, ToString() "

        ''' <summary>
        ''' Makes a deep copy by a BinaryFormatter round trip under _thrdObj, which covers every
        ''' serialized field, the nested Comments among them; any error returns Nothing.
        ''' </summary>
        Public Function MyClone() As TmxCommentItem
            Dim mMS As MemoryStream
            SyncLock _thrdObj
                Try
                    Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    mMS = New MemoryStream
                    BF.Serialize(mMS, Me)
                    mMS.Position = 0
                    Return CType(BF.Deserialize(mMS), TmxCommentItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns the same serialized bytes as Base64 so that Deserial(String) can read them back;
        ''' a failure gives an empty string.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim mMS As MemoryStream
            SyncLock _thrdObj
                Try
                    Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    mMS = New MemoryStream
                    BF.Serialize(mMS, Me)
                    mMS.Position = 0
                    Return System.Convert.ToBase64String(mMS.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Bad Base64 and a failed deserialization both return Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxCommentItem
            Try
                Return Deserial(New MemoryStream(System.Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data As Byte()) As TmxCommentItem
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Rewinds the stream to 0 and resolves types through PersonalBinder. A payload whose root
        ''' object is not a TmxCommentItem fails the cast, and that also returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxCommentItem
            Try
                Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                BF.Binder = New TmxPersonItem.PersonalBinder
                MS.Position = 0
                Return CType(BF.Deserialize(MS), TmxCommentItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

    End Class

End Namespace
