' Holds one communication entry of an owner (type, name, data, comment, eight visibility flags,
' deletion mark) and converts it between three forms: TLV binary through the TmxHandleTlv tags on
' its properties, KsDataRow field sets through GetKsRowData and SetKsRowData, and BinaryFormatter
' streams for cloning and Base64 transport. The eight flags are KsTlvBinBoolean objects that
' InitValues creates with tags 199179 to 199186. Both constructors run InitValues first, because
' the flag slots are Nothing until then. Change detection compares the base class RowHash with a
' fresh hash computed by TmxDataAccHashing.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.Tools.Security

Imports ObleZa.Common.Basics
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.DAP.TlvBinary

Namespace Personal
<Serializable()> _
<TmxHandleTlv(199168, KsTlvBinDataTypes.Contnr)> _
<TmxCodeInfo("Jan Beispiel", "200.2.2010", "0.1.2", LastChangeDesc:="Änderungen am Hash, IconKey implementiert")> _
Public Class TmxCommItem

    Inherits TmxDbAccBase

    'Konstanten festlegen => Absolutwerte festlegen und nicht automatisch ermitteln
    Private Const cSTARTARR1 As Integer = 199179

    ''' <summary>
    ''' Lock object used only by MyClone and MyCloneStrB64. The Shared Deserial overloads do not
    ''' take it.
    ''' </summary>
    Private _thrdObj As New Object
    <TmxGenHashHandle(1)> _
    Dim _TypeID As Integer
    <TmxGenHashHandle(2)> _
    Dim _OwnerID As Integer
    Dim _TypeBez As String
    <TmxGenHashHandle(3)> _
    Dim _EntryName As String = String.Empty
    <TmxGenHashHandle(4)> _
    Dim _CommData As String = String.Empty
    <TmxGenHashHandle(5)> _
    Dim _Comment As String = String.Empty
    ''' <summary>
    ''' Declared with upper bound 7, so it has eight slots, indexes 0 to 7. Each slot carries its
    ''' own TLV tag, cSTARTARR1 plus the index.
    ''' </summary>
    <TmxGenHashHandle(6)> _
    Dim _VisFlags(7) As KsTlvBinBoolean
    ''' <summary>
    ''' _IconKey and _TypeGrp carry no TmxGenHashHandle number, unlike most stored fields. Neither
    ''' is written by GetKsRowData.
    ''' </summary>
    Dim _IconKey As String = String.Empty
    Dim _TypeGrp As String = String.Empty
    <TmxGenHashHandle(7)> _
    Dim _IsDeleted As Boolean = False

    ''' <summary>
    ''' The base is initialised first, then the flag objects are created so that VisibleFlag and
    ''' ArrTlvHdl find no empty slots.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        InitValues()
    End Sub

    Public Sub New(ByVal xOwnerID As Integer)
        MyBase.New()
        InitValues()
        ' Assigned through the property after InitValues, so the owner survives flag
        ' initialisation.
        OwnerID = xOwnerID
    End Sub

    <TmxHandleTlv(199169, KsTlvBinDataTypes.Int)> _
    <TmxDbData("CommTypeID", SqlDbType.Int)> _
    Public Property CommTypeID() As Integer
        Get
            Return _TypeID
        End Get
        Set(ByVal value As Integer)
            _TypeID = value
        End Set
    End Property

    <TmxHandleTlv(199170, KsTlvBinDataTypes.Int)> _
    Public Property OwnerID() As Integer
        Get
            Return _OwnerID
        End Get
        Set(ByVal value As Integer)
            _OwnerID = value
        End Set
    End Property


    <TmxHandleTlv(199171, KsTlvBinDataTypes.[String])> _
     <TmxDbData("CommTypeBez", SqlDbType.NVarChar)> _
    Public Property CommTypeBez() As String
        Get
            Return _TypeBez
        End Get
        Set(ByVal value As String)
            ' _TypeBez starts as Nothing, unlike the other string fields, until this setter runs
            ' with limit 64.
            _TypeBez = TmxTools.StringTrim(value, 64)
        End Set
    End Property

    <TmxHandleTlv(199172, KsTlvBinDataTypes.[String])> _
    <TmxDbData("EntryName", SqlDbType.NVarChar)> _
    Public Property EntryName() As String
        Get
            Return _EntryName
        End Get
        Set(ByVal value As String)
            _EntryName = TmxTools.StringTrim(value, 64)
        End Set
    End Property


    <TmxHandleTlv(199173, KsTlvBinDataTypes.[String])> _
    <TmxDbData("CommData", SqlDbType.NVarChar)> _
    Public Property CommData() As String
        Get
            Return _CommData
        End Get
        Set(ByVal value As String)
            ' CommData passes through StringTrim with a limit of 384, the largest limit in this
            ' class.
            _CommData = TmxTools.StringTrim(value, 384)
        End Set
    End Property

    <TmxHandleTlv(199174, KsTlvBinDataTypes.[String])> _
    <TmxDbData("Comment", SqlDbType.NVarChar)> _
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string, so Trim cannot
            ' fail on null. No length limit is applied here.
            _Comment = (String.Empty & value).Trim()
        End Set
    End Property

    <TmxHandleTlv(199175, KsTlvBinDataTypes.[String])> _
    <TmxDbData("IconKey", SqlDbType.NVarChar, True)> _
    Public Property IconKey() As String
        Get
            Return _IconKey
        End Get
        Set(ByVal value As String)
            _IconKey = TmxTools.StringTrim(value, 128)
        End Set
    End Property

    <TmxHandleTlv(199176, KsTlvBinDataTypes.[String])> _
    <TmxDbData("CommTypeGrp", SqlDbType.NVarChar, True)> _
    Public Property CommTypeGrp() As String
        Get
            Return _TypeGrp
        End Get
        Set(ByVal value As String)
            ' Uses the same null-to-empty step as Comment, also without a length limit.
            _TypeGrp = (String.Empty & value).Trim()
        End Set
    End Property

    <TmxHandleTlv(199177, KsTlvBinDataTypes.[Boolean])> _
    <TmxDbData("Deleted", SqlDbType.Bit)> _
    Public Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            _IsDeleted = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer, so item(3) reads flag 3. An index outside 0 to 7 makes the getter return
    ''' False, for example item(8). The setter silently ignores such an index.
    ''' </summary>
    Default Public Property VisibleFlag(ByVal Index As Integer) As Boolean
        Get
            Try
                Return _VisFlags(Index).Value
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _VisFlags(Index).Value = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' One of the visibility flags, named by its meaning (see QuavitoFlagType).
    ''' </summary>
    Public Property QuavitoVisibleFlagSet(ByVal Flag As QuavitoFlagType) As Boolean
        Get
            ' Maps the enum to its integer index, so CommVisFlag reads slot 0.
            Return VisibleFlag(CInt(Flag))
        End Get
        Set(ByVal value As Boolean)
            VisibleFlag(CInt(Flag)) = value
        End Set
    End Property

    Public Function GetCommDataHash() As String
        ' Hashes CommData alone with SHA1 and returns Base64. It is independent of the row hash
        ' used for change detection.
        Dim HashCodes As New TmxHashCodes()
        With HashCodes
            .DataToHashUCString = CommData
            .ComputeSHA1()
            Return .HashAsBase64
        End With
    End Function

    Public Overrides Function GetRowHashCode() As String
        ' Computes the row hash over the whole instance with the NoLCaseMD5 hash type.
        Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.NoLCaseMD5)
    End Function

    Public Overrides Function HasDataChanged() As Boolean
        ' Returns True as soon as the stored RowHash differs from a freshly computed one.
        Return Not RowHash.Equals(GetRowHashCode)
    End Function

    ''' <summary>
    ''' Fills the base fields first and returns False if the base fails or any step throws. The row
    ''' names differ from the property names: fkClientID carries OwnerID and Title carries
    ''' CommTypeBez.
    ''' </summary>
    Public Overrides Function GetKsRowData(ByRef KsRow As KsDataRow) As Boolean

        Try
            If (MyBase.GetKsRowData(KsRow)) Then
                With KsRow
                    ' $TDID marks the row type. SetKsRowData rejects any row whose $TDID does not
                    ' match this value.
                    .AddField("$TDID", "TmxCommCtrlData")
                    .AddField("fkClientID", OwnerID)
                    .AddField("CommTypeId", CommTypeID)
                    .AddField("EntryName", EntryName)
                    .AddField("CommData", CommData)
                    .AddField("Title", CommTypeBez)
                    .AddField("Comment", Comment)

                    For N1 As Integer = 0 To 7
                        ' The format "0" gives single-digit names, VisFlag0 through VisFlag7.
                        .AddField("VisFlag" + N1.ToString("0"), Me.VisibleFlag(N1))
                    Next

                    .AddField("Deleted", IsDeleted)
                    Return True
                End With
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Client wants data from Server
    'Client -> Server
    Public Overrides Function SetKsRowData(ByVal KsRow As KsDataRow) As Boolean
        Try

            With KsRow
                ' Compares case-insensitively and leaves the row before the base class reads
                ' anything.
                If Not (.Field("$TDID").GetString.ToLower = "TmxCommCtrlData".ToLower) Then Return False

                'Allgemeine Daten:
                If (MyBase.SetKsRowData(KsRow)) Then

                    ' Walks field indexes 1 to FieldCount inclusive. Unknown names are ignored,
                    ' and fields missing from the row leave the current values untouched. If a
                    ' name appears twice, the later field wins.
                    For N1 As Integer = 1 To .FieldCount
                        'Then ClientData
                        Select Case .Field(N1).Name.ToLower
                            Case "fkClientID".ToLower
                                OwnerID = .Field(N1).GetInt32
                                ' The owner ID is also stored in the base member ChildOfInt32.
                                ChildOfInt32 = .Field(N1).GetInt32
                            Case "CommTypeId".ToLower
                                CommTypeID = .Field(N1).GetInt32
                            Case "EntryName".ToLower
                                EntryName = .Field(N1).GetString
                            Case "CommData".ToLower
                                CommData = .Field(N1).GetString
                            Case "Title".ToLower
                                CommTypeBez = .Field(N1).GetString
                            Case "Comment".ToLower
                                Comment = .Field(N1).GetString
                            Case "VisFlag0".ToLower
                                VisibleFlag(0) = .Field(N1).GetBoolean
                            Case "VisFlag1".ToLower
                                VisibleFlag(1) = .Field(N1).GetBoolean
                            Case "VisFlag2".ToLower
                                VisibleFlag(2) = .Field(N1).GetBoolean
                            Case "VisFlag3".ToLower
                                VisibleFlag(3) = .Field(N1).GetBoolean
                            Case "VisFlag4".ToLower
                                VisibleFlag(4) = .Field(N1).GetBoolean
                            Case "VisFlag5".ToLower
                                VisibleFlag(5) = .Field(N1).GetBoolean
                            Case "VisFlag6".ToLower
                                VisibleFlag(6) = .Field(N1).GetBoolean
                            Case "VisFlag7".ToLower
                                VisibleFlag(7) = .Field(N1).GetBoolean
                            Case "Deleted".ToLower
                                IsDeleted = .Field(N1).GetBoolean
                        End Select
                    Next
                    Return True
                End If
            End With

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Private TLV property with tag 199178 that packs all eight flags into a single byte array.
    ''' </summary>
    <TmxHandleTlv(199178, KsTlvBinDataTypes.ByteArray)> _
    Private Property ArrTlvHdl() As Byte()
        Get
            Dim NewMS As MemoryStream = Nothing
            Try
                NewMS = New MemoryStream

                For N1 As Integer = _VisFlags.GetLowerBound(0) To _VisFlags.GetUpperBound(0)
                    ' Writes each flag's complete TLV record, with length TotalLength, one after
                    ' another in index order.
                    NewMS.Write(_VisFlags(N1).GetTlvBytes, 0, CInt(_VisFlags(N1).TotalLength))
                Next

                Return NewMS.ToArray
            Catch ex As Exception
                ' Any failure yields an empty array instead of a partial one.
                Return New Byte() {}
            Finally
                If NewMS IsNot Nothing Then
                    NewMS.Close()
                    NewMS.Dispose()
                End If
            End Try
        End Get
        Set(ByVal value As Byte())
            Dim Analyse As Boolean
            Try
                ' Parses the incoming bytes into TLV records. If Analyse reports incomplete
                ' parsing, the code jumps to the reset in Catch.
                Dim ArrInst As KsGenericCollection(Of KsTlvBinInfoEx) = New KsTlvBinNativeTypeFactory(value).AnalyseData(Analyse)
                'Haben wir alles Analysieren können?
                If Not (Analyse) Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItem.RowsToTlv")
                Dim xTlvInfo As KsTlvBinInfoEx
                For Each xTlvInfo In ArrInst
                    ' Only tags 199179 to 199186 are accepted, and the slot is the tag minus
                    ' cSTARTARR1. For example, tag 199181 fills slot 2. Flags whose tag is absent
                    ' keep their earlier value.
                    If (xTlvInfo.TagID >= cSTARTARR1 AndAlso xTlvInfo.TagID <= (cSTARTARR1 + _VisFlags.Length - 1)) Then
                        _VisFlags(xTlvInfo.TagID - cSTARTARR1) = New KsTlvBinBoolean(value, xTlvInfo)
                    End If
                Next

            Catch ex As Exception
                ' On any parse failure every flag is set to False. The flag objects and their tags
                ' are kept.
                For N1 As Integer = _VisFlags.GetLowerBound(0) To _VisFlags.GetUpperBound(0)
                    _VisFlags(N1).Value = False
                Next
            End Try
        End Set
    End Property

    Private Sub InitValues()
        For N1 As Integer = _VisFlags.GetLowerBound(0) To _VisFlags.GetUpperBound(0)
            ' Slot N gets tag 199179 + N with value False, so slot 7 gets tag 199186.
            _VisFlags(N1) = New KsTlvBinBoolean(cSTARTARR1 + N1, False)
        Next
    End Sub

    ''' <summary>
    ''' Makes a deep copy by serialising to memory and reading it back. Returns Nothing on failure.
    ''' The lock stops two clones of the same instance from running at once but does not block the
    ''' property setters.
    ''' </summary>
    Public Function MyClone() As TmxCommItem
        SyncLock _thrdObj
        Try
            Dim BF As New BinaryFormatter()
            Dim MS As New MemoryStream
            'Jetztig Instanz serialisieren:
            BF.Serialize(MS, Me)
            MS.Position = 0
            'Und wieder Deserialisieren:
            Return BF.Deserialize(MS)
        Catch ex As Exception
            Return Nothing
        End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Produces the serialised form as Base64, which Deserial(String) reads back. Returns an empty
    ''' string on failure.
    ''' </summary>
    Public Function MyCloneStrB64() As String
        SyncLock _thrdObj
        Try
                Dim BF As New BinaryFormatter()
                Dim MS As New MemoryStream
                'Jetztig Instanz serialisieren:
                BF.Serialize(MS, Me)
                MS.Position = 0
                Return Convert.ToBase64String(MS.ToArray)
            Catch ex As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function

    Public Shared Function Deserial(ByVal DataB64 As String) As TmxCommItem
        Try
            ' Invalid Base64 throws inside this Try, so the result is Nothing.
            Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal Data() As Byte) As TmxCommItem
        Try
            ' Wraps the bytes in a stream and delegates to the stream overload.
            Return Deserial(New MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxCommItem
        Try
            Dim BF As New BinaryFormatter()
            ' Sets the binder from TmxPersonItem.PersonalBinder for type resolution. MyClone
            ' deserialises without a binder.
            BF.Binder = New TmxPersonItem.PersonalBinder
            ' Rewinds the stream, so reading starts at the beginning whatever the caller's
            ' position.
            MS.Position = 0
            Return BF.Deserialize(MS)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class

''' <summary>
''' Index of a communication entry's visibility flag (VisFlag0 to VisFlag7): CommVisFlag is the
''' first, the entry's release ("Eintrag freigeben") in the entry editor.
''' </summary>
Public Enum QuavitoFlagType
    ''' <summary>
    ''' The value is the index passed to VisibleFlag. Other flags have no names here and are reached
    ''' by number.
    ''' </summary>
    CommVisFlag = 0
End Enum
End Namespace
