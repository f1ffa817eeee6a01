' Models access rights as records that can be copied to and from KsDataRow objects, and evaluates
' those rights for one user in one client. TmxRightBaseItem holds a right's name, path, hash and
' status flags, and it tags the rows it writes with a type id in the "$TDID" field.
' TmxRightCmpUsrItem adds the user, the client, a validity window and a grant flag, and it
' replaces that id with a longer one that begins with the base id. TmxRightHandlerCompUser
' collects these items into a user dictionary and a client dictionary keyed by GetRightKey, and it
' adopts the user and client of the first item it accepts. HasRight then requires both
' dictionaries to grant the key at a given time, so items must be added before any query, and
' Clear(True) must run before rights of another user or client are loaded.
Imports Weltenor.Common.DataAcc.General

Namespace DataExchange

    ''' <summary>Lid, BaseRightLeaf in BaseRights</summary>
    Public Class TmxRightBaseItem : Inherits TmxDbAccBase
                                                  Implements ObleZa.Common.Server.Data.IKsDataAccess
        ''' <summary>
        ''' Type id written to "$TDID". Reads accept any id that starts with this value, so rows
        ''' tagged "RightBaseItem.CmpUsrItem" by the subclass also pass the checks here.
        ''' </summary>
        Protected Const cRowSetDataID As String = "RightBaseItem"
        ''' <summary>
        ''' Name of the row field that carries the type id checked by FromKsData and ToKsData.
        ''' </summary>
        Private Const cTypFldNme As String = "$TDID"

        '- Data members with hash code calculation
        <TmxGenHashHandle(00)> Private _fkGrp As Integer
        <TmxGenHashHandle(01)> Private _RightName As String = String.Empty
        <TmxGenHashHandle(02)> Private _RightPath As String = String.Empty
        <TmxGenHashHandle(03)> Private _HashRight As String = String.Empty
        <TmxGenHashHandle(04)> Private _HashType As String = String.Empty
        <TmxGenHashHandle(05)> Private _Version As Integer
        <TmxGenHashHandle(06)> Private _Comment As String = String.Empty
        <TmxGenHashHandle(07)> Private _OnlyTmx As Boolean
        <TmxGenHashHandle(08)> Private _IsToEdit As Boolean
        <TmxGenHashHandle(09)> Private _IsLocked As Boolean
        <TmxGenHashHandle(10)> Private _IsDeleted As Boolean


        'Property  Data memebers               'Unique Key
#Region "Fields of the DataTable"
        ''' <summary>
        ''' Copied to and from the "fkGrp" row field.
        ''' </summary>
        Public Property fkGroup() As Integer    'fkGroup%0
            Get
                Return _fkGrp
            End Get
            Set(ByVal value As Integer)
                _fkGrp = value
            End Set
        End Property

        Public Property RightName() As String   'rightName & path unique?
            Get
                Return _RightName
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim
                ' runs, so assigning Nothing stores "" instead of throwing. Every string setter in
                ' this file uses the same pattern. Because the name is trimmed, " Edit " and
                ' "Edit" produce the same right key.
                _RightName = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property RightPath() As String
            Get
                Return _RightPath
            End Get
            Set(ByVal value As String)
                _RightPath = (String.Empty & value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' Filled from the "HashRight" row field by FromKsData.
        ''' </summary>
        Public Property RightHash() As String   'hashRight$0 [# [ $0]]
            Get
                Return _HashRight
            End Get
            Set(ByVal value As String)
                _HashRight = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property HashType() As String    'hashType$0
            Get
                Return _HashType
            End Get
            Set(ByVal value As String)
                _HashType = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property Version() As Integer    'version%0
            Get
                Return _Version
            End Get
            Set(ByVal value As Integer)
                ' Negative versions are stored as 0, so -3 becomes 0, while zero and larger values
                ' are kept as given.
                If (value < 0) Then
                    _Version = 0
                Else : _Version = value
                End If
            End Set
        End Property

        Public Property Comment() As String     'comment%0
            Get
                Return _Comment
            End Get
            Set(ByVal value As String)
                _Comment = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property OnlyTmx() As Boolean
            Get
                Return _OnlyTmx
            End Get
            Set(ByVal value As Boolean)
                _OnlyTmx = value
            End Set
        End Property

        Public Property IsToEdit() As Boolean
            Get
                Return _IsToEdit
            End Get
            Set(ByVal value As Boolean)
                _IsToEdit = value
            End Set
        End Property

        ''' <summary>
        ''' Mapped to the row field "Locked", not "IsLocked". HasRightIntern treats a locked item as
        ''' one that grants nothing.
        ''' </summary>
        Public Property IsLocked() As Boolean   'Lock Attribut
            Get
                Return _IsLocked
            End Get
            Set(ByVal value As Boolean)
                _IsLocked = value
            End Set
        End Property

        ''' <summary>
        ''' Mapped to the row field "Deleted". HasRightIntern treats a deleted item like a locked
        ''' one.
        ''' </summary>
        Public Property IsDeleted() As Boolean  'Deleted Attribut
            Get
                Return _IsDeleted
            End Get
            Set(ByVal value As Boolean)
                _IsDeleted = value
            End Set
        End Property
#End Region

        'Methods
        Public Function GetRightKey() As String
            ' Builds the dictionary key used by TmxRightHandlerCompUser by joining path and name
            ' with one backslash. For example, path "Admin\Users" with name "Edit" gives
            ' "Admin\Users\Edit", and path "Admin\" gives "Admin\Edit" without doubling the
            ' separator.
            Try
                Dim fldSep As Char = "\"c
                Dim ret As String = RightPath
                ' With no path, the bare name is the key. This is the only way to get a key
                ' without a backslash, such as the "@All" wildcard keys that HasRightIntern looks
                ' up.
                If (String.IsNullOrEmpty(ret)) Then
                    Return RightName
                End If
                If (ret.EndsWith(fldSep) = False) Then
                    ret &= fldSep
                End If
                Return ret & RightName
            Catch ex As Exception
            End Try
            ' Reached only when an exception was caught, in which case the key is empty.
            Return String.Empty
        End Function

#Region "DB Dependent Overloaded Methods"
        Public Overrides Function GetRowHashCode() As String
            Return (TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.SHA1))
        End Function

        Public Overrides Function HasDataChanged() As Boolean
            ' True whenever RowHash, held by the base class, differs from a freshly computed
            ' GetRowHashCode.
            Return Not (RowHash = GetRowHashCode())
        End Function

#End Region

#Region "KS Common"
        'Methods
        Public Function FromKsData(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
            ' Accepts the row only if it carries "$TDID" starting with "RightBaseItem". Fields are
            ' then matched by name, ignoring case. Unknown fields are skipped, and absent fields
            ' leave the current values untouched. Values go through the property setters, so
            ' strings are trimmed and Version is clamped.
            Try
                ' When SetKsRowData fails, no field is read and False is returned.
                If (MyBase.SetKsRowData(Row)) Then
                    Dim fldName As String
                    If (Row.ContainsField(cTypFldNme) = False) Then
                        Return False
                    End If
                    ' This is a prefix test, so "RightBaseItem.CmpUsrItem" passes and the subclass
                    ' can reuse this method for its shared fields. A row tagged with any other
                    ' type id is rejected before any field below is read.
                    If (Not Row.Field(cTypFldNme).GetString().StartsWith(cRowSetDataID)) Then
                        Return False
                    End If
                    With Row
                        ' Field numbers run from 1 to FieldCount inclusive.
                        For fldNr As Integer = 1 To .FieldCount
                            ' Both sides are lowered, so "FKGRP" and "fkgrp" reach the same
                            ' branch.
                            fldName = .GetNameOfField(fldNr).ToLower()
                            If (fldName = "fkGrp".ToLower()) Then
                                Me.fkGroup = .Field(fldNr).GetInt32()
                            ElseIf (fldName = "RightName".ToLower()) Then
                                Me.RightName = .Field(fldNr).GetString()
                            ElseIf (fldName = "RightPath".ToLower()) Then
                                Me.RightPath = .Field(fldNr).GetString()
                            ElseIf (fldName = "HashRight".ToLower()) Then
                                Me.RightHash = .Field(fldNr).GetString()
                            ElseIf (fldName = "HashType".ToLower()) Then
                                Me.HashType = .Field(fldNr).GetString()
                            ElseIf (fldName = "Version".ToLower()) Then
                                Me.Version = .Field(fldNr).GetInt32()
                            ElseIf (fldName = "Comment".ToLower()) Then
                                Me.Comment = .Field(fldNr).GetString()
                            ElseIf (fldName = "OnlyTmx".ToLower()) Then
                                Me.OnlyTmx = .Field(fldNr).GetBoolean()
                            ElseIf (fldName = "IsToEdit".ToLower()) Then
                                Me.IsToEdit = .Field(fldNr).GetBoolean()
                            ElseIf (fldName = "Locked".ToLower()) Then
                                Me.IsLocked = .Field(fldNr).GetBoolean()
                            ElseIf (fldName = "Deleted".ToLower()) Then
                                Me.IsDeleted = .Field(fldNr).GetBoolean()
                            End If
                        Next
                    End With
                Else
                    Return False
                End If

                Return True
            Catch ex As Exception
            End Try
            ' An exception thrown by a field read or conversion ends the method here with False.
            ' Any fields assigned before the exception keep their new values.
            Return False
        End Function

        Public Function FromKsData(ByVal RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
            ' This class does not read row sets, so the call returns False for any input.
            Return False
        End Function

        ''' <summary>
        ''' Lets the base class fill its part of the row through GetKsRowData, then writes the type
        ''' id and the mapped fields. A row that already carries a foreign type id is refused.
        ''' </summary>
        Public Function ToKsData(ByRef Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
            Try
                If (MyBase.GetKsRowData(Row)) Then
                    If (Row.ContainsField(cTypFldNme)) Then
                        If (Not Row.Field(cTypFldNme).GetString().StartsWith(cRowSetDataID)) Then
                            Return False
                        End If
                    Else
                        ' An untagged row receives the base id here. The subclass's ToKsData later
                        ' replaces it with its own longer id.
                        Row.AddField(cTypFldNme, cRowSetDataID)
                    End If
                    With Row
                        ' These names must match the ones FromKsData compares against, including
                        ' "Locked" and "Deleted", or those values are lost in a write-then-read
                        ' round trip.
                        .AddField("fkGrp", fkGroup)
                        .AddField("RightName", RightName)
                        .AddField("RightPath", RightPath)
                        .AddField("HashRight", RowHash)
                        .AddField("HashType", HashType)
                        .AddField("Version", Version)
                        .AddField("Comment", Comment)
                        .AddField("OnlyTmx", OnlyTmx)
                        .AddField("IsToEdit", IsToEdit)
                        .AddField("Locked", IsLocked)
                        .AddField("Deleted", IsDeleted)
                    End With
                End If

                Return True
            Catch ex As Exception
            End Try
            Return False
        End Function

        Public Function ToKsData(ByRef RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
            ' This class does not write row sets, so the call returns False for any input.
            Return False
        End Function

#End Region

    End Class

    ''' <summary>CmpRhgt inUsr in BaseRgt</summary>
    Public Class TmxRightCmpUsrItem : Inherits TmxRightBaseItem
        ''' <summary>
        ''' Begins with the base id "RightBaseItem", which lets the inherited FromKsData and
        ''' ToKsData accept rows tagged with it. Inside this class the name hides the base constant,
        ''' so the base value must be qualified with TmxRightBaseItem, as ToKsData does.
        ''' </summary>
        Protected Const cRowSetDataID As String = "RightBaseItem.CmpUsrItem"
        Private Const cTypFldNme As String = "$TDID"

        '- Data members
        Private _UsrID As Integer
        Private _UsrName As String
        Private _CmpID As Integer
        Private _CmpName As String
        Private _CmpCltID As String
        ''' <summary>
        ''' _From and _UpTo form the validity window that HasRightIntern checks, inclusive at both
        ''' ends.
        ''' </summary>
        Private _From As DateTime
        Private _UpTo As DateTime
        Private _IsGranted As Boolean
        ''' <summary>
        ''' The defaults give a new item the widest window the From and UpTo setters allow, but
        ''' leave it ungranted. A fresh item therefore grants nothing until IsGranted is set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _UsrID = 0
            _UsrName = String.Empty
            _CmpID = 0
            _CmpName = String.Empty
            _CmpCltID = String.Empty
            _From = New DateTime(1900, 1, 1)
            _UpTo = New DateTime(2100, 1, 1)
            _IsGranted = False
        End Sub

        'Property  Data memebers
        Public Property UserID() As Integer
            Get
                Return _UsrID
            End Get
            Set(ByVal value As Integer)
                _UsrID = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return _UsrName
            End Get
            Set(ByVal value As String)
                _UsrName = (String.Empty & value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' ClientDbID is the numeric client key that TmxRightHandlerCompUser matches against.
        ''' ClientID is a separate text id that is only stored.
        ''' </summary>
        Public Property ClientDbID() As Integer
            Get
                Return _CmpID
            End Get
            Set(ByVal value As Integer)
                _CmpID = value
            End Set
        End Property

        Public Property ClientName() As String
            Get
                Return _CmpName
            End Get
            Set(ByVal value As String)
                _CmpName = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property ClientID() As String
            Get
                Return _CmpCltID
            End Get
            Set(ByVal value As String)
                _CmpCltID = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property From() As DateTime
            Get
                Return _From
            End Get
            Set(ByVal value As DateTime)
                ' Values outside the constructor's default window are clamped to the nearest end.
                ' DateTime.MinValue becomes the lower bound and DateTime.MaxValue becomes the
                ' upper bound.
                If (value < New DateTime(1900, 1, 1)) Then
                    _From = New DateTime(1900, 1, 1)
                ElseIf (value > New DateTime(2100, 1, 1)) Then
                    _From = New DateTime(2100, 1, 1)
                Else : _From = value
                End If
            End Set
        End Property

        Public Property UpTo() As DateTime
            Get
                Return _UpTo
            End Get
            Set(ByVal value As DateTime)
                ' Uses the same clamping as From. Nothing forces UpTo to be later than From, and
                ' when it is earlier no date falls inside the window, so HasRightIntern never
                ' grants the item.
                If (value < New DateTime(1900, 1, 1)) Then
                    _UpTo = New DateTime(1900, 1, 1)
                ElseIf (value > New DateTime(2100, 1, 1)) Then
                    _UpTo = New DateTime(2100, 1, 1)
                Else : _UpTo = value
                End If
            End Set
        End Property

        Public Property IsGranted() As Boolean
            Get
                Return _IsGranted
            End Get
            Set(ByVal value As Boolean)
                _IsGranted = value
            End Set
        End Property


#Region "KS Common"
        'Methods
        Public Shadows Function FromKsData(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            ' Declared with Shadows, not Overrides. A caller that holds the object as
            ' TmxRightBaseItem or as IKsDataAccess runs the base method and reads only the shared
            ' fields.
            Try
                ' The base call loads the shared fields first, and this method then demands the
                ' longer type id. A plain base row is therefore refused here, even though its
                ' shared fields were already copied into this object.
                If (MyBase.FromKsData(Row)) Then
                    Dim fldName As String
                    If (Row.ContainsField(cTypFldNme) = False) Then
                        Return False
                    End If
                    If (Not Row.Field(cTypFldNme).GetString().StartsWith(cRowSetDataID)) Then
                        Return False
                    End If
                    With Row
                        ' Runs the same case-insensitive, 1-based scan as the base method, but
                        ' only over the user, client and window fields.
                        For fldNr As Integer = 1 To .FieldCount
                            fldName = .GetNameOfField(fldNr).ToLower()
                            If (fldName = "UsrID".ToLower()) Then
                                Me.UserID = .Field(fldNr).GetInt32()
                            ElseIf (fldName = "UsrName".ToLower()) Then
                                Me.UserName = .Field(fldNr).GetString()
                            ElseIf (fldName = "CmpID".ToLower()) Then
                                Me.ClientDbID = .Field(fldNr).GetInt32()
                            ElseIf (fldName = "CmpCltID".ToLower()) Then
                                Me.ClientID = .Field(fldNr).GetString()
                            ElseIf (fldName = "CmpName".ToLower()) Then
                                Me.ClientName = .Field(fldNr).GetString()
                            ElseIf (fldName = "From".ToLower()) Then
                                ' Dates read here pass through the From and UpTo setters, so
                                ' out-of-range values are clamped.
                                Me.From = .Field(fldNr).GetDateTime()
                            ElseIf (fldName = "UpTo".ToLower()) Then
                                Me.UpTo = .Field(fldNr).GetDateTime()
                            ElseIf (fldName = "IsGranted".ToLower()) Then
                                Me.IsGranted = .Field(fldNr).GetBoolean()
                            End If
                        Next
                    End With
                End If

                Return True
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Also declared with Shadows, so through the interface or a base reference only the shared
        ''' fields and the base type id are written.
        ''' </summary>
        Public Shadows Function ToKsData(ByRef Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            Try
                ' The base call writes "$TDID" and the shared fields. The id it leaves begins with
                ' the base id, so the test below replaces it with this class's id.
                If (MyBase.ToKsData(Row)) Then
                    If (Row.ContainsField(cTypFldNme)) Then
                        ' Qualified with TmxRightBaseItem because the unqualified name refers to
                        ' this class's longer id. A row already tagged "RightBaseItem.CmpUsrItem"
                        ' also passes and is set to the same value again.
                        If (Row.Field(cTypFldNme).GetString().StartsWith(TmxRightBaseItem.cRowSetDataID)) Then
                            Row.Field(cTypFldNme).Value = (cRowSetDataID)
                        Else : Return False
                        End If
                    Else
                        Row.AddField(cTypFldNme, cRowSetDataID)
                    End If
                    With Row
                        ' These names must match the ones this class's FromKsData looks for.
                        .AddField("UsrID", Me.UserID)
                        .AddField("UsrName", Me.UserName)

                        .AddField("CmpID", Me.ClientDbID)
                        .AddField("CmpCltID", Me.ClientID)
                        .AddField("CmpName", Me.ClientName)

                        .AddField("From", Me.From)
                        .AddField("UpTo", Me.UpTo)

                        .AddField("IsGranted", Me.IsGranted)
                    End With
                End If

                Return True
            Catch ex As Exception
            End Try
            Return False
        End Function
#End Region

    End Class

    ''' <summary>Hnadling Right matrix of An User in a Client</summary>
    Public Class TmxRightHandlerCompUser
        Private _CmpID As Integer
        Private _CmpCltID As String = String.Empty
        Private _CmpName As String = String.Empty
        Private _UsrID As Integer
        Private _UsrName As String
        Private _UsrIsAdmin As Boolean
        Private _UsrIsHeldDsk As Boolean
        ''' <summary>
        ''' Rights of the handled user, keyed by GetRightKey. An item is stored here only if its
        ''' UserID is nonzero and matches _UsrID, or if _UsrID is still 0.
        ''' </summary>
        Private _UsrRghtDict As New Generic.Dictionary(Of String, TmxRightCmpUsrItem)
        ''' <summary>
        ''' Rights of the handled client, filled by the same rules but using ClientDbID against
        ''' _CmpID.
        ''' </summary>
        Private _CmpRghtDict As New Generic.Dictionary(Of String, TmxRightCmpUsrItem)
        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' 0 means no client has been fixed yet, and AddRightIntern then adopts the client of the
        ''' first item it accepts.
        ''' </summary>
        Public Property CmpDbID() As Integer
            Get
                Return _CmpID
            End Get
            Set(ByVal value As Integer)
                _CmpID = value
            End Set
        End Property

        Public Property CmpCltID() As String
            Get
                Return _CmpCltID
            End Get
            Set(ByVal value As String)
                _CmpCltID = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property CmpName() As String
            Get
                Return _CmpName
            End Get
            Set(ByVal value As String)
                _CmpName = (String.Empty & value).Trim()
            End Set
        End Property


        Public Property UserName() As String
            Get
                Return _UsrName
            End Get
            Set(ByVal value As String)
                _UsrName = (String.Empty & value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' 0 means no user has been fixed yet, and AddRightIntern then adopts the user of the first
        ''' item it accepts.
        ''' </summary>
        Public Property UserDbID() As Integer
            Get
                Return _UsrID
            End Get
            Set(ByVal value As Integer)
                _UsrID = value
            End Set
        End Property

        Public Property UserIsAdmin() As Boolean
            Get
                Return _UsrIsAdmin
            End Get
            Set(ByVal value As Boolean)
                _UsrIsAdmin = value
            End Set
        End Property

        Public Property UserIsHelpDesk() As Boolean
            Get
                Return _UsrIsHeldDsk
            End Get
            Set(ByVal value As Boolean)
                _UsrIsHeldDsk = value
            End Set
        End Property

#Region "Methoods"
        ''' <summary>
        ''' Drops the rights and role flags but keeps the user and client identity, so items added
        ''' later must still match them.
        ''' </summary>
        Public Sub Clear()
            Try
                Clear(False)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' With WithUsrCltData set to True, the user and client ids also return to 0, which lets
        ''' the next AddRight adopt a new user and client.
        ''' </summary>
        Public Sub Clear(ByVal WithUsrCltData As Boolean)
            Try
                _CmpRghtDict.Clear()
                _UsrRghtDict.Clear()
                _UsrIsAdmin = False
                _UsrIsHeldDsk = False
                If (WithUsrCltData) Then
                    _UsrID = 0
                    _UsrName = String.Empty
                    _CmpCltID = String.Empty
                    _CmpID = 0
                    _CmpName = String.Empty
                End If
            Catch ex As Exception
            End Try
        End Sub

        Public Function RightsAvailable() As Boolean
            ' Both the client and the user dictionary must hold at least one entry.
            If (_CmpRghtDict.Count <= 0) Then Return False
            If (_UsrRghtDict.Count <= 0) Then Return False
            Return True
        End Function

        Public Overridable Function AddRight(ByVal Right As TmxRightCmpUsrItem) As Boolean
            Try
                ' The key comes from the item's path and name, so later queries must pass the same
                ' full key, not only the name. An exception, for example from a Nothing item,
                ' yields False.
                Return (AddRightIntern(Right, Right.GetRightKey()))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function HasRight(ByVal RightName As String) As Boolean
            ' Evaluated at the current local time, Now.
            Return (HasRight(RightName, Now))
        End Function

        Public Function HasRight(ByVal RightName As String, ByVal [Date] As DateTime) As Boolean
            ' The client right is checked first and must grant; only then does the user right
            ' decide. Being an admin therefore does not bypass a missing client right.
            If (HasCompRight(RightName, [Date]) = False) Then Return False
            Return (HasUsrRight(RightName, [Date]))
        End Function

        Public Function HasUsrRight(ByVal RightName As String) As Boolean
            Return (HasUsrRight(RightName, Now))
        End Function

        Public Function HasUsrRight(ByVal RightName As String, ByVal [Date] As DateTime) As Boolean
            ' An admin passes any user check that the dictionary itself would deny, including an
            ' explicit denial.
            If (HasRightIntern(_UsrRghtDict, RightName, [Date]) = False) Then
                If (UserIsAdmin()) Then Return True
                Return False
            End If
            Return True
        End Function

        Public Function HasCompRight(ByVal RightName As String) As Boolean
            Return (HasCompRight(RightName, Now))
        End Function

        Public Function HasCompRight(ByVal RightName As String, ByVal [Date] As DateTime) As Boolean
            ' Unlike HasUsrRight, this check has no admin fallback.
            Return (HasRightIntern(_CmpRghtDict, RightName, [Date]))
        End Function

        Private Function HasRightIntern(ByVal Dict As Generic.Dictionary(Of String,
                                        TmxRightCmpUsrItem), ByVal Right As String, ByVal [Date] As DateTime) As Boolean
            Try
                Dim retVal As Boolean = False
                Dim CRight As TmxRightCmpUsrItem = Nothing

                With Dict
                    ' The dictionary compares keys case-sensitively, so the three spellings are
                    ' tried one by one, and other mixed-case spellings are not found.
                    If (.ContainsKey("@All")) Then
                        CRight = .Item("@All")
                    ElseIf (.ContainsKey("@all")) Then
                        CRight = .Item("@all")
                    ElseIf (.ContainsKey("@ALL")) Then
                        CRight = .Item("@ALL")
                    End If
                End With

                If (CRight Is Nothing) Then
                    ' Without a wildcard, only an exact key match can grant, and an unknown name
                    ' gives False.
                    If (Dict.ContainsKey(Right) = False) Then Return False
                    CRight = Dict.Item(Right)
                    retVal = ((CRight.From <= [Date]) And (CRight.UpTo >= [Date]) And
                     CRight.IsGranted And (Not (CRight.IsDeleted Or CRight.IsLocked)))
                Else
                    retVal = ((CRight.From <= [Date]) And (CRight.UpTo >= [Date]) And
                        CRight.IsGranted And (Not (CRight.IsDeleted Or CRight.IsLocked)))
                    ' The wildcard exists but does not grant at Date, so the specific entry is
                    ' evaluated as if no wildcard existed.
                    If (retVal = False) Then
                        If (Dict.ContainsKey(Right) = False) Then Return False
                        CRight = Dict.Item(Right)
                        retVal = ((CRight.From <= [Date]) And (CRight.UpTo >= [Date]) And
                            CRight.IsGranted And (Not (CRight.IsDeleted Or CRight.IsLocked)))

                    Else
                        ' The wildcard grants, so a specific entry denies only if it is inside its
                        ' window at Date, has IsGranted False, and is neither deleted nor locked.
                        ' For example, an in-range, ungranted, unlocked entry gives Not(True And
                        ' True) = False. The same entry when locked gives Not(True And False) =
                        ' True, and an out-of-range entry also gives True. A missing entry keeps
                        ' the wildcard's True.
                        If (Dict.ContainsKey(Right)) Then
                            CRight = Dict.Item(Right)
                            retVal = Not ((CRight.From <= [Date] And CRight.UpTo >= [Date] And
                                CRight.IsGranted = False) And Not (CRight.IsDeleted Or CRight.IsLocked))
                        End If
                    End If
                End If

                Return retVal
            Catch ex As Exception
            End Try
            ' Every path calls ContainsKey with the requested name, so a Nothing name throws there
            ' and ends here as False.
            Return False
        End Function

        'Methods
        Private Function AddRightIntern(ByVal Right As TmxRightCmpUsrItem, ByVal Key As String) As Boolean
            Try
                Dim retVal As Boolean = True

                ' A zero UserID marks an item that is not user-specific, so it skips the user
                ' dictionary. An item that carries both a user and a client lands in both
                ' dictionaries.
                If (Right.UserID <> 0) Then
                    With _UsrRghtDict
                        Dim AddRg As Boolean = False
                        If _UsrID = 0 Then
                            AddRg = True
                        ElseIf Right.UserID = _UsrID Then
                            AddRg = True
                        End If
                        If AddRg Then
                            If (.ContainsKey(Key)) Then
                                ' For a duplicate key, an item with an equal or newer DataTime
                                ' (from the base class) replaces the stored one. An older item is
                                ' dropped and makes the result False, although the client part
                                ' below still runs.
                                If (Right.DataTime >= .Item(Key).DataTime) Then
                                    .Item(Key) = Right
                                Else : retVal = False
                                End If
                            Else : .Add(Key, Right)
                            End If
                            ' The first accepted user item fixes the handler's user. Items for
                            ' other users are then ignored until Clear(True), without making the
                            ' result False.
                            If (_UsrID = 0) Then
                                _UsrID = Right.UserID
                                _UsrName = Right.UserName
                            End If
                            ' Compared with RightName, case-sensitively, rather than with the full
                            ' key, so the item's path does not matter. The flags are only ever set
                            ' here and are reset only by Clear.
                            If (Right.RightName.Equals("@IsAdmin") And Right.IsGranted) Then
                                _UsrIsAdmin = True
                            End If
                            If (Right.RightName.Equals("@IsHelpDesk") And Right.IsGranted) Then
                                _UsrIsHeldDsk = True
                            End If

                        End If
                    End With
                End If

                ' The same rules apply to the client dictionary, matched on ClientDbID.
                If (Right.ClientDbID <> 0) Then
                    Dim AddRg As Boolean = False
                    With _CmpRghtDict
                        If _CmpID = 0 Then
                            AddRg = True
                        ElseIf Right.ClientDbID = _CmpID Then
                            AddRg = True
                        End If
                        If AddRg Then
                            If (.ContainsKey(Key)) Then
                                If (Right.DataTime >= .Item(Key).DataTime) Then
                                    .Item(Key) = Right
                                Else : retVal = False
                                End If
                            Else : .Add(Key, Right)
                            End If
                            ' The first accepted client item fixes the handler's client id, text
                            ' id and name.
                            If (_CmpID = 0) Then
                                _CmpID = Right.ClientDbID
                                _CmpCltID = Right.ClientID
                                _CmpName = Right.ClientName
                            End If
                        End If
                    End With
                End If

                ' True unless an older duplicate was rejected in either dictionary. An item that
                ' matches neither the user nor the client is stored nowhere and still returns
                ' True.
                Return retVal
            Catch ex As Exception
            End Try
            Return False
        End Function

#End Region

    End Class

End Namespace
