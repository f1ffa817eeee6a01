' Holds one selection entry (type identifiers, display labels, a value held as integer, date,
' string or bytes, a deletion flag, description, icon data and a control id) and converts it
' between three forms: the tagged properties, BinaryFormatter bytes or Base64 text, and KsDataRow
' field lists. FromKsData and ToKsData first let the base class handle its own row data and only
' then read or write this class's fields, always going through the property setters and getters so
' the same trimming and copying rules apply. Change detection compares the base class's RowHash
' with a fresh SHA1 hash of the instance. Every conversion catches its own exceptions and reports
' failure as Nothing, an empty string or False, so callers must check the result rather than
' expect an exception.
Imports ObleZa.Common.Server.Data
Imports System.Data
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc
Imports ObleZa.Common.DAP.TlvBinary

Namespace DataExchange

    ''' <summary>
    ''' Serializable is required by the BinaryFormatter calls in MyClone, MyCloneStrB64 and
    ''' Deserial; without it Serialize throws and those methods fall back to Nothing or an empty
    ''' string.
    ''' </summary>
    <Serializable()> _
    <QuavitoHandleTlv(198144, KsTlvBinDataTypes.DEContainer)> _
    <QuavitoDataTransferObject("0.9.0")> _
    <QuavitoCodeInfo("Jan Beispiel", "2009-12-16", "0.8.2", LastChangeDesc:="Control-ID hinzugefügt")> _
    Public Class QuavitoSelectionItem
        Inherits QuavitoDbAccBase
        Implements IKsDataAccess

#Region "Data-Fields"

        ''' <summary>
        ''' Lock object taken only by MyClone and MyCloneStrB64, so two clones of the same instance
        ''' never serialize at the same time; the property setters do not take it.
        ''' </summary>
        Private _thrdObj As New Object

        ''' <summary>
        ''' Each data field carries a distinct QuavitoGenHashHandle index, 0 to 14 in declaration
        ''' order, while the lock object carries none.
        ''' </summary>
        <QuavitoGenHashHandle(0)> _
        Private _TypeID As Integer
        <QuavitoGenHashHandle(1)> _
        Private _TypeLabel As String = String.Empty

        <QuavitoGenHashHandle(2)> _
        Private _TypeNr As Integer
        <QuavitoGenHashHandle(3)> _
        Private _Label As String = String.Empty
        <QuavitoGenHashHandle(4)> _
        Private _ListLabel As String = String.Empty
        <QuavitoGenHashHandle(5)> _
        Private _ValueNumeric As Integer
        ''' <summary>
        ''' Without an assignment this stays at Date.MinValue, and that value is then written out by
        ''' ToKsData.
        ''' </summary>
        <QuavitoGenHashHandle(6)> _
        Private _ValueDate As Date
        ''' <summary>
        ''' Unlike the other string fields this one has no initializer, so it stays Nothing until
        ''' the ValueString setter runs.
        ''' </summary>
        <QuavitoGenHashHandle(7)> _
        Private _ValueString As String
        <QuavitoGenHashHandle(8)> _
        Private _ValueBinary As Byte() = Nothing
        <QuavitoGenHashHandle(9)> _
        Private _IsDeleted As Boolean = False
        <QuavitoGenHashHandle(10)> _
        Private _Description As String = String.Empty
        <QuavitoGenHashHandle(11)> _
        Private _IconFile As String = String.Empty
        <QuavitoGenHashHandle(12)> _
        Private _IconKey As String = String.Empty
        <QuavitoGenHashHandle(13)> _
        Private _IconBinary() As Byte = Nothing
        <QuavitoGenHashHandle(14)> _
        Private _ControlID As String = String.Empty

#End Region

#Region "Defined-Parameters"

        ''' <summary>
        ''' The property TLV tags run from 198145 to 198159, one distinct tag per property, directly
        ''' after the class tag 198144.
        ''' </summary>
        <QuavitoHandleTlv(198145, KsTlvBinDataTypes.I32)> _
        <QuavitoDbData("TypeID", SqlDbType.Int, True)> _
        Public Property TypeID() As Integer
            Get
                Return Me._TypeID
            End Get
            Set(ByVal value As Integer)
                Me._TypeID = value
            End Set
        End Property
        <QuavitoHandleTlv(198146, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("TypeLabel", SqlDbType.NVarChar, True)> _
        Public Property TypeLabel() As String
            Get
                Return Me._TypeLabel
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so assigning
                ' Nothing stores "" instead of throwing; "  abc " is stored as "abc", with no
                ' length limit.
                Me._TypeLabel = (String.Empty & value).Trim()
            End Set
        End Property

        <QuavitoHandleTlv(198147, KsTlvBinDataTypes.I32)> _
        <QuavitoDbData("TypeNr", SqlDbType.Int, True)> _
        Public Property TypeNr() As Integer
            Get
                Return Me._TypeNr
            End Get
            Set(ByVal value As Integer)
                Me._TypeNr = value
            End Set
        End Property
        <QuavitoHandleTlv(198148, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("Label", SqlDbType.NVarChar, True)> _
        Public Property Label() As String
            Get
                Return Me._Label
            End Get
            Set(ByVal value As String)
                ' The limits passed to StringTrim differ per property: 128 here and for
                ' ValueString and IconKey, 64 for ListLabel, 256 for IconFile.
                Me._Label = QuavitoTools.StringTrim(value, 128)
            End Set
        End Property
        <QuavitoHandleTlv(198149, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("ListLabel", SqlDbType.NVarChar, True)> _
        Public Property ListLabel() As String
            Get
                Return Me._ListLabel
            End Get
            Set(ByVal value As String)
                Me._ListLabel = QuavitoTools.StringTrim(value, 64)
            End Set
        End Property

        <QuavitoHandleTlv(198150, KsTlvBinDataTypes.I32)> _
        <QuavitoDbData("ValueNumeric", SqlDbType.Int, True)> _
        Public Property ValueNumeric() As Integer
            Get
                Return Me._ValueNumeric
            End Get
            Set(ByVal value As Integer)
                Me._ValueNumeric = value
            End Set
        End Property
        <QuavitoHandleTlv(198151, KsTlvBinDataTypes.DateAndTime)> _
        <QuavitoDbData("ValueDate", SqlDbType.DateTime, True)> _
        Public Property ValueDate() As Date
            Get
                Return Me._ValueDate
            End Get
            Set(ByVal value As Date)
                Me._ValueDate = value
            End Set
        End Property
        <QuavitoHandleTlv(198152, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("ValueString", SqlDbType.NVarChar, True)> _
        Public Property ValueString() As String
            Get
                Return Me._ValueString
            End Get
            Set(ByVal value As String)
                Me._ValueString = QuavitoTools.StringTrim(value, 128)
            End Set
        End Property
        <QuavitoHandleTlv(198153, KsTlvBinDataTypes.Binary)> _
        <QuavitoDbData("ValueBinary", SqlDbType.Binary, True)> _
        Public Property ValueBinary() As Byte()
            Get
                ' Returns a new copy, so changing the returned array leaves the stored bytes
                ' untouched; when nothing is stored, .Length throws and the catch returns Nothing,
                ' while a zero-length array yields a new zero-length array.
                Try
                    Dim tmpVal(Me._ValueBinary.Length - 1) As Byte
                    Array.ConstrainedCopy(Me._ValueBinary, 0, tmpVal, 0, Me._ValueBinary.Length)
                    Return tmpVal
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Byte())
                Try
                    ' When value is Nothing, value.Length throws and the catch stores Nothing;
                    ' otherwise the bytes are copied, so a 3-byte input makes ReDim create indexes
                    ' 0 to 2 and later changes to the caller's array do not reach this field.
                    ReDim Me._ValueBinary(value.Length - 1)
                    Array.ConstrainedCopy(value, value.GetLowerBound(0), Me._ValueBinary, 0, value.Length)
                Catch ex As Exception
                    Me._ValueBinary = Nothing
                End Try
            End Set
        End Property
        <QuavitoHandleTlv(198154, KsTlvBinDataTypes.Bool)> _
        <QuavitoDbData("IsDeleted", SqlDbType.Bit, True)> _
        Public Property IsDeleted() As Boolean
            Get
                Return Me._IsDeleted
            End Get
            Set(ByVal value As Boolean)
                Me._IsDeleted = value
            End Set
        End Property
        <QuavitoHandleTlv(198155, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("Description", SqlDbType.NVarChar, True)> _
        Public Property Description() As String
            Get
                Return Me._Description
            End Get
            Set(ByVal value As String)
                Me._Description = (String.Empty & value).Trim()
            End Set
        End Property
        <QuavitoHandleTlv(198156, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("IconFile", SqlDbType.NVarChar, True)> _
        Public Property IconFile() As String
            Get
                Return Me._IconFile
            End Get
            Set(ByVal value As String)
                Me._IconFile = QuavitoTools.StringTrim(value, 256)
            End Set
        End Property
        <QuavitoHandleTlv(198157, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("IconKey", SqlDbType.NVarChar, True)> _
        Public Property IconKey() As String
            Get
                Return Me._IconKey
            End Get
            Set(ByVal value As String)
                Me._IconKey = QuavitoTools.StringTrim(value, 128)
            End Set
        End Property
        <QuavitoHandleTlv(198158, KsTlvBinDataTypes.Binary)> _
        <QuavitoDbData("IconBinary", SqlDbType.Binary, True)> _
        Public Property IconBinary() As Byte()
            Get
                ' Same copy-out rule as ValueBinary: a fresh array is returned, or Nothing when no
                ' icon bytes are stored.
                Try
                    Dim tmpVal(Me._IconBinary.Length - 1) As Byte
                    Array.ConstrainedCopy(Me._IconBinary, 0, tmpVal, 0, Me._IconBinary.Length)
                    Return tmpVal
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Byte())
                ' Same copy-in rule as ValueBinary: Nothing input clears the field, any other
                ' array is copied.
                Try
                    ReDim Me._IconBinary(value.Length - 1)
                    Array.ConstrainedCopy(value, value.GetLowerBound(0), Me._IconBinary, 0, value.Length)
                Catch ex As Exception
                    Me._IconBinary = Nothing
                End Try
            End Set
        End Property
        <QuavitoHandleTlv(198159, KsTlvBinDataTypes.StringU)> _
        <QuavitoDbData("ControlID", SqlDbType.NVarChar, True)> _
        Public Property ControlID() As String
            Get
                Return Me._ControlID
            End Get
            Set(ByVal value As String)
                ' Same Nothing-safe trim as TypeLabel, with no length limit.
                Me._ControlID = (String.Empty & value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' Picks the display text from the label fields: an empty Label gives ListLabel as stored
        ''' (possibly ""), while "Blue" in Label and "B" in ListLabel gives StringTrim("Blue", 64);
        ''' a label length is either zero or positive, so one of the first two branches is taken for
        ''' any label that is not Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me._Label.Length = 0 Then
                Return Me._ListLabel
            ElseIf Me._Label.Length > 0 Then
                Return QuavitoTools.StringTrim(Me._Label, 64)
            Else
                Return MyBase.ToString()
            End If
        End Function
        ''' <summary>
        ''' The hash is produced by QuavitoDataAccHashing from this instance with SHA1 and returned
        ''' as Base64 text, so it can be compared directly with the string in RowHash.
        ''' </summary>
        Public Overrides Function GetRowHashCode() As String
            Return QuavitoDataAccHashing.GetQuavitoHashB64(Me, QuavitoHashTypes.SHA1)
        End Function
        ''' <summary>
        ''' Gives True whenever the current content hashes to a string other than the one kept in
        ''' RowHash by the base class.
        ''' </summary>
        Public Overrides Function HasDataChanged() As Boolean
            Return Me.RowHash <> Me.GetRowHashCode()
        End Function

#End Region

#Region "Serial/Deserial"

        ''' <summary>
        ''' Makes a deep copy by serializing into memory and deserializing again; any failure, such
        ''' as a member that cannot be serialized, returns Nothing.
        ''' </summary>
        Public Function MyClone() As QuavitoSelectionItem
            SyncLock _thrdObj
                Try
                    Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    Dim ms As New IO.MemoryStream()
                    bf.Serialize(ms, Me)
                    ' Serialize leaves the stream at its end, so it must be rewound or Deserialize
                    ' would find no data, throw, and the method would return Nothing.
                    ms.Position = 0
                    Return CType(bf.Deserialize(ms), QuavitoSelectionItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Produces the Base64 text that Deserial(String) accepts; ToArray returns the whole buffer
        ''' whatever the position, and any serialization failure yields String.Empty.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    Dim ms As New IO.MemoryStream()
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Return Convert.ToBase64String(ms.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Invalid Base64 raises a FormatException and Nothing raises an ArgumentNullException;
        ''' both are caught and return Nothing, otherwise the decoded bytes go to the stream
        ''' overload.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoSelectionItem
            Try
                Return QuavitoSelectionItem.Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' A Nothing array makes the MemoryStream constructor throw, which is caught and gives
        ''' Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As Byte()) As QuavitoSelectionItem
            Try
                Return QuavitoSelectionItem.Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Rewinds the stream first, so reading starts at byte 0 whatever position the caller left
        ''' it at; data holding another type fails the CType cast and returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As QuavitoSelectionItem
            Try
                Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                MS.Position = 0
                Return CType(bf.Deserialize(MS), QuavitoSelectionItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Returns False without touching any field when the base class rejects the row; otherwise
        ''' field indexes run from 1 to FieldCount, and names are compared in lower case, so "LABEL"
        ''' and "label" both reach the Label case.
        ''' </summary>
        Public Function FromKsData(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
            Try
                If MyBase.SetKsRowData(Row) Then
                    With Row
                        For ndx As Integer = 1 To .FieldCount
                            ' Unknown field names match no case and are skipped, absent fields
                            ' keep their current values, and a name that appears twice leaves the
                            ' later value in place.
                            Select Case .GetNameOfField(ndx).ToLower

                                Case "ControlID".ToLower
                                    ' Assigning through the properties applies the same trimming
                                    ' and array copying as direct callers get.
                                    Me.ControlID = .Field(ndx).GetString()
                                Case "IsDeleted".ToLower
                                    Me.IsDeleted = .Field(ndx).GetBoolean()
                                Case "Label".ToLower
                                    Me.Label = .Field(ndx).GetString()
                                Case "ListLabel".ToLower
                                    Me.ListLabel = .Field(ndx).GetString()
                                Case "TypeID".ToLower
                                    Me.TypeID = .Field(ndx).GetInt32()
                                Case "TypeLabel".ToLower
                                    Me.TypeLabel = .Field(ndx).GetString()
                                Case "TypeNr".ToLower
                                    Me.TypeNr = .Field(ndx).GetInt32()
                                Case "ValueBinary".ToLower
                                    Me.ValueBinary = .Field(ndx).GetBytes()
                                Case "ValueDate".ToLower
                                    Me.ValueDate = .Field(ndx).GetDateTime()
                                Case "ValueNumeric".ToLower
                                    Me.ValueNumeric = .Field(ndx).GetInt32()
                                Case "ValueString".ToLower
                                    Me.ValueString = .Field(ndx).GetString()

                                Case "IconBinary".ToLower
                                    Me.IconBinary = .Field(ndx).GetBytes()
                                Case "IconKey".ToLower
                                    Me.IconKey = .Field(ndx).GetString()
                                Case "IconFile".ToLower
                                    Me.IconFile = .Field(ndx).GetString()
                                Case "Description".ToLower
                                    Me.Description = .Field(ndx).GetString()

                            End Select
                        Next
                    End With
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns False for any input; only the single-row overload reads data.
        ''' </summary>
        Public Function FromKsData(ByVal RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
            Return False
        End Function
        ''' <summary>
        ''' The base class fills its own part first; after that the 15 fields are added under the
        ''' same names FromKsData matches, so a row written here can be read back.
        ''' </summary>
        Public Function ToKsData(ByRef Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
            Try
                If MyBase.GetKsRowData(Row) Then
                    With Row
                        .AddField("ControlID", Me.ControlID)
                        .AddField("IsDeleted", Me.IsDeleted)
                        .AddField("Label", Me.Label)
                        .AddField("ListLabel", Me.ListLabel)
                        .AddField("TypeID", Me.TypeID)
                        .AddField("TypeLabel", Me.TypeLabel)
                        .AddField("TypeNr", Me.TypeNr)
                        ' The binary getters hand over a copy or Nothing, so later changes to the
                        ' row's bytes cannot alter this object.
                        .AddField("ValueBinary", Me.ValueBinary)
                        .AddField("ValueDate", Me.ValueDate)
                        .AddField("ValueNumeric", Me.ValueNumeric)
                        .AddField("ValueString", Me.ValueString)
                        .AddField("IconBinary", Me.IconBinary)
                        .AddField("IconKey", Me.IconKey)
                        .AddField("IconFile", Me.IconFile)
                        .AddField("Description", Me.Description)
                    End With
                    Return True
                End If
                Return False
            Catch ex As Exception
                ' An exception after some AddField calls returns False and leaves those fields in
                ' the caller's row.
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns False for any input; only the single-row overload writes data.
        ''' </summary>
        Public Function ToKsData(ByRef RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
            Return False
        End Function

    End Class

End Namespace
