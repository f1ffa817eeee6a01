' Holds one person's web-access record (user name, password, password-change and hash flags, three
' lock flags, audit fields) and moves it between three forms: JSON text through KsJsnObject, the
' current row of a SqlDataReader, and a KsDataRow. The JSON methods use the cNme* constants as
' keys for every field. The reader and KsDataRow methods match column names case-insensitively and
' use the literals "ID", "BenName", "BenPwd", "PwdChge" and "BenLock" for five fields. ToKsData
' writes cDtIdTokken under "$TDID", and FromKsData requires it before reading. Property setters
' normalise input, and the working conversion methods catch exceptions and return False instead.
Option Strict On

Imports ObleZa.Common.Json
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.JSON

Namespace Personal
    Public Class TmxPersonWebAccess1
        Implements IKsJsnItem
        Implements IKsDataAccess
        Implements Interfaces.ITmxDbReader

        'personweb-access data
#Region "Data Fields"

        ''' <summary>
        ''' Written as the "$TDID" field by ToKsData and checked case-insensitively by FromKsData,
        ''' so changing it makes rows written with the old value be rejected.
        ''' </summary>
        Private Const cDtIdTokken As String = "CltDrvWebAcc"
        ''' <summary>
        ''' Used only as a JSON key; the reader and KsDataRow paths read and write this value under
        ''' "ID".
        ''' </summary>
        Private Const cNmeID As String = "DbID"
        Private Const cNmeLockDel As String = "LockDel"

        ''' <summary>
        ''' These four user constants and cNmePwdChge are JSON keys only; the reader and row paths
        ''' use "BenName", "BenPwd", "PwdChge" and "BenLock" instead.
        ''' </summary>
        Private Const cNmeBenName As String = "UserName"
        Private Const cNmeBenPwd As String = "UserPwd"
        Private Const cNmePwdChge As String = "PwdChange"
        Private Const cNmePwdUpTo As String = "PwdUpTo"
        Private Const cNmePwdIsHash As String = "PwdIsHash"
        Private Const cNmeBenLock As String = "UserLock"
        Private Const cNmeCompLock As String = "CompLock"
        Private Const cNmeTmxLock As String = "TmxLock"

        ''' <summary>
        ''' Audit field names shared unchanged by the JSON, reader and KsDataRow paths.
        ''' </summary>
        Private Const cNmeDataUser As String = "DataUser"
        Private Const cNmeDataProg As String = "DataProg"
        Private Const cNmeDataComp As String = "DataComp"
        Private Const cNmeDataTime As String = "DataTime"

#End Region

        Public Sub New()
        End Sub

        'data item properties
#Region "Data Item Properties"

        Private _ID As Integer

        Public Property ID As Integer
            Get
                Return Me._ID
            End Get
            Set
                Me._ID = Value
            End Set
        End Property

        Private _LockDel As Boolean = False

        Public Property LockDel As Boolean
            Get
                Return Me._LockDel
            End Get
            Set
                Me._LockDel = Value
            End Set
        End Property

        Private _BenName As String = String.Empty

        Public Property UserName As String
            Get
                Return Me._BenName
            End Get
            Set
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so the setter
                ' never fails on null and e.g. "  abc " is stored as "abc".
                Me._BenName = (String.Empty & Value).Trim
            End Set
        End Property

        Private _BenPwd As String = String.Empty

        Public Property UserPwd As String
            Get
                Return Me._BenPwd
            End Get
            Set
                ' The password goes through the same trim, so leading or trailing spaces in a
                ' password never survive this setter, whichever path sets it.
                Me._BenPwd = (String.Empty & Value).Trim
            End Set
        End Property

        Private _PwdChge As Boolean = False

        Public Property PwdIsToChange As Boolean
            Get
                Return Me._PwdChge
            End Get
            Set
                Me._PwdChge = Value
            End Set
        End Property

        ''' <summary>
        ''' The default equals the setter's upper clamp bound, so a new item carries the latest date
        ''' this property can hold.
        ''' </summary>
        Private _PwdUpTo As DateTime = #1/1/2100# 'no limit

        Public Property PwdUpTo As Date
            Get
                Return Me._PwdUpTo
            End Get
            Set
                ' Clamps to the range 1/1/1900 to 1/1/2100: e.g. 1/1/1800 is stored as 1/1/1900,
                ' 6/1/2150 as 1/1/2100, and in-range dates are kept as given.
                Select Case Value
                    Case Is < #1/1/1900#
                        Value = #1/1/1900#
                    Case Is > #1/1/2100#
                        Value = #1/1/2100#
                End Select
                Me._PwdUpTo = Value
            End Set
        End Property

        Private _PwdIsHash As Boolean = False

        Public Property PwdIsHash As Boolean
            Get
                Return Me._PwdIsHash
            End Get
            Set
                Me._PwdIsHash = Value
            End Set
        End Property

        Private _BenLock As Boolean = False

        Public Property UserLock As Boolean
            Get
                Return Me._BenLock
            End Get
            Set
                Me._BenLock = Value
            End Set
        End Property

        Private _CompLock As Boolean = False

        Public Property CompanyLock As Boolean
            Get
                Return Me._CompLock
            End Get
            Set
                Me._CompLock = Value
            End Set
        End Property

        Private _TmxLock As Boolean = False

        Public Property TmxLock As Boolean
            Get
                Return Me._TmxLock
            End Get
            Set
                Me._TmxLock = Value
            End Set
        End Property

        Private _DataUser As Integer = 0

        Public Property DataUser As Integer
            Get
                Return Me._DataUser
            End Get
            Set
                Me._DataUser = Value
            End Set
        End Property

        Private _DataProg As String = String.Empty

        Public Property DataProg As String
            Get
                Return Me._DataProg
            End Get
            Set
                ' Same null-safe trim as the other string setters.
                Me._DataProg = (String.Empty & Value).Trim
            End Set
        End Property

        Private _DataComp As String = String.Empty

        Public Property DataComp As String
            Get
                Return Me._DataComp
            End Get
            Set
                Me._DataComp = (String.Empty & Value).Trim
            End Set
        End Property

        ''' <summary>
        ''' The default equals the lower clamp bound, so e.g. DateTime.MinValue assigned from a
        ''' source ends up stored as this same date.
        ''' </summary>
        Private _DataTime As DateTime = #1/1/1900#

        Public Property DataTime As Date
            Get
                Return Me._DataTime
            End Get
            Set
                ' Same 1900 to 2100 clamp as PwdUpTo, so both dates always stay in a range every
                ' target format can hold.
                Select Case Value
                    Case Is < #1/1/1900#
                        Value = #1/1/1900#
                    Case Is > #1/1/2100#
                        Value = #1/1/2100#
                End Select
                Me._DataTime = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Parses the text into a new KsJsnObject and hands it to SetItemDataFromJsnObj; a parse
        ''' failure or any exception gives False.
        ''' </summary>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
            Try
                Dim loJson = New KsJsnObject
                If loJson.FromJson(JsnText) Then
                    Return Me.SetItemDataFromJsnObj(loJson)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads each JSON key into its matching property, one helper call per field, feeding every
        ''' call's result into a single FlgBoolean started at True whose final BoolVal becomes the
        ''' return value.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
            Try
                SetItemDataFromJsnObj = True 'assume all will be ok
                ' CType throws InvalidCastException when JsnObj is some other IKsJsnConvert type;
                ' the Catch turns that into False.
                Dim ldJsnObj = CType(JsnObj, KsJsnObject)
                Dim loJson = New TmxJsonObjHandler
                With New FlgBoolean(True)
                    .TriggerTrue = False
                    'personweb-access data
                    .BoolVal = loJson.GetValOfObjInt32(ldJsnObj, cNmeID, Me.ID)

                    .BoolVal = loJson.GetValOfObjBool(ldJsnObj, cNmeLockDel, Me.LockDel)

                    .BoolVal = loJson.GetValOfObjString(ldJsnObj, cNmeBenName, Me.UserName)
                    .BoolVal = loJson.GetValOfObjString(ldJsnObj, cNmeBenPwd, Me.UserPwd)
                    .BoolVal = loJson.GetValOfObjBool(ldJsnObj, cNmePwdChge, Me.PwdIsToChange)
                    .BoolVal = loJson.GetValOfObjDate(ldJsnObj, cNmePwdUpTo, "", Me.PwdUpTo)
                    .BoolVal = loJson.GetValOfObjBool(ldJsnObj, cNmePwdIsHash, Me.PwdIsHash)
                    .BoolVal = loJson.GetValOfObjBool(ldJsnObj, cNmeBenLock, Me.UserLock)
                    .BoolVal = loJson.GetValOfObjBool(ldJsnObj, cNmeCompLock, Me.CompanyLock)
                    .BoolVal = loJson.GetValOfObjBool(ldJsnObj, cNmeTmxLock, Me.TmxLock)

                    .BoolVal = loJson.GetValOfObjDate(ldJsnObj, cNmeDataTime, "", Me.DataTime)
                    .BoolVal = loJson.GetValOfObjInt32(ldJsnObj, cNmeDataUser, Me.DataUser)
                    .BoolVal = loJson.GetValOfObjString(ldJsnObj, cNmeDataProg, Me.DataProg)
                    .BoolVal = loJson.GetValOfObjString(ldJsnObj, cNmeDataComp, Me.DataComp)

                    ' Overrides the True set at the start with the flag's final state.
                    SetItemDataFromJsnObj = .BoolVal
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' ByRef so a caller may pass Nothing and receive a newly built KsJsnObject; an existing
        ''' KsJsnObject is filled with the same keys the reader above uses.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                SetJsnObjFromItemData = True 'assume all will be ok
                Dim ldJsnObj = CType(JsnObj, KsJsnObject)
                ' This is what lets ToJsonText start from Nothing.
                If ldJsnObj Is Nothing Then ldJsnObj = New KsJsnObject
                Dim loJson = New TmxJsonObjHandler
                With New FlgBoolean(True)
                    .TriggerTrue = False
                    'personweb-access data
                    .BoolVal = loJson.SetValOfObjInt32(ldJsnObj, cNmeID, Me.ID)

                    .BoolVal = loJson.SetValOfObjBool(ldJsnObj, cNmeLockDel, Me.LockDel)

                    .BoolVal = loJson.SetValOfObjString(ldJsnObj, cNmeBenName, Me.UserName)
                    .BoolVal = loJson.SetValOfObjString(ldJsnObj, cNmeBenPwd, Me.UserPwd)
                    .BoolVal = loJson.SetValOfObjBool(ldJsnObj, cNmePwdChge, Me.PwdIsToChange)
                    .BoolVal = loJson.SetValOfObjDate(ldJsnObj, cNmePwdUpTo, "", Me.PwdUpTo)
                    .BoolVal = loJson.SetValOfObjBool(ldJsnObj, cNmePwdIsHash, Me.PwdIsHash)
                    .BoolVal = loJson.SetValOfObjBool(ldJsnObj, cNmeBenLock, Me.UserLock)
                    .BoolVal = loJson.SetValOfObjBool(ldJsnObj, cNmeCompLock, Me.CompanyLock)
                    .BoolVal = loJson.SetValOfObjBool(ldJsnObj, cNmeTmxLock, Me.TmxLock)

                    .BoolVal = loJson.SetValOfObjDate(ldJsnObj, cNmeDataTime, "", Me.DataTime)
                    .BoolVal = loJson.SetValOfObjInt32(ldJsnObj, cNmeDataUser, Me.DataUser)
                    .BoolVal = loJson.SetValOfObjString(ldJsnObj, cNmeDataProg, Me.DataProg)
                    .BoolVal = loJson.SetValOfObjString(ldJsnObj, cNmeDataComp, Me.DataComp)

                    SetJsnObjFromItemData = .BoolVal
                End With
                ' Reached only when no exception occurred, so on failure the caller's JsnObj
                ' reference is left as it was.
                JsnObj = ldJsnObj
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds a fresh JSON object from the properties and serialises it, with WithFormat passed
        ''' straight to ToJson.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
            Try
                Dim loJsnObj As IKsJsnConvert = Nothing
                If Me.SetJsnObjFromItemData(loJsnObj) Then
                    Return loJsnObj.ToJson(JsnText, WithFormat)
                Else
                    ' When building the object fails, JsnText is not touched; it is cleared only
                    ' in the exception branch.
                    Return False
                End If
            Catch ex As Exception
                JsnText = String.Empty
                Return False
            End Try
        End Function

        'data row/rowset read,write functions
#Region "Data Row/RowSet Read,Write Functions"

        ''' <summary>
        ''' Reads only the row the reader is already on, since Read is never called here; the caller
        ''' must advance the reader first.
        ''' </summary>
        Public Function FromDataReader(ByVal [Reader] As System.Data.SqlClient.SqlDataReader) As Boolean Implements Interfaces.ITmxDbReader.FromDataReader
            Try
                ' The function name doubles as the result variable, so finishing the loop without
                ' an exception returns True.
                FromDataReader = True 'assume all will be ok
                With Reader
                    ' Each column is matched by name, so column order does not matter, unknown
                    ' columns are skipped and absent ones leave their property unchanged.
                    For lnCursor = 0 To .FieldCount - 1
                        'personweb-access data
                        Select Case .GetName(lnCursor).ToLower
                            ' Both sides are lower-cased, so e.g. a column "Id" or "ID" both match
                            ' "id".
                            Case "ID".ToLower
                                ' A NULL in any matched column makes the typed getter throw; the
                                ' Catch then returns False, with columns before it already
                                ' assigned.
                                Me.ID = .GetInt32(lnCursor)
                            Case cNmeLockDel.ToLower
                                Me.LockDel = .GetBoolean(lnCursor)
                            Case "BenName".ToLower
                                Me.UserName = .GetString(lnCursor)
                            Case "BenPwd".ToLower
                                Me.UserPwd = .GetString(lnCursor)
                            Case "PwdChge".ToLower
                                Me.PwdIsToChange = .GetBoolean(lnCursor)
                            Case cNmePwdUpTo.ToLower
                                Me.PwdUpTo = .GetDateTime(lnCursor)
                            Case cNmePwdIsHash.ToLower
                                Me.PwdIsHash = .GetBoolean(lnCursor)
                            Case "BenLock".ToLower
                                Me.UserLock = .GetBoolean(lnCursor)
                            Case cNmeCompLock.ToLower
                                Me.CompanyLock = .GetBoolean(lnCursor)
                            Case cNmeTmxLock.ToLower
                                Me.TmxLock = .GetBoolean(lnCursor)

                            Case cNmeDataUser.ToLower
                                Me.DataUser = .GetInt32(lnCursor)
                            Case cNmeDataProg.ToLower
                                Me.DataProg = .GetString(lnCursor)
                            Case cNmeDataComp.ToLower
                                Me.DataComp = .GetString(lnCursor)
                            Case cNmeDataTime.ToLower
                                Me.DataTime = .GetDateTime(lnCursor)
                        End Select
                    Next
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fills the properties from a KsDataRow written by ToKsData, returning False without
        ''' changing anything when the row's "$TDID" tag is not cDtIdTokken.
        ''' </summary>
        Public Function FromKsData(ByVal Row As KsDataRow) As Boolean Implements IKsDataAccess.FromKsData
            Try
                With Row
                    ' Compared lower-cased, so the tag matches regardless of letter case.
                    If .Field("$TDID").GetString.ToLower <> cDtIdTokken.ToLower Then
                        Return False
                    End If
                    ' Fields are addressed from 1 to FieldCount here, unlike the 0-based reader
                    ' loop; the "$TDID" field itself matches no case and is skipped.
                    For lnCursor = 1 To .FieldCount
                        Dim loFld As KsDataField = .Field(lnCursor)
                        'personweb-access data
                        Select Case loFld.Name.ToLower
                            ' Field names mirror those written by ToKsData, so a row round-trips
                            ' back into the same properties.
                            Case "ID".ToLower
                                Me.ID = loFld.GetInt32
                            Case cNmeLockDel.ToLower
                                Me.LockDel = loFld.GetBoolean

                            Case "BenName".ToLower
                                Me.UserName = loFld.GetString
                            Case "BenPwd".ToLower
                                Me.UserPwd = loFld.GetString
                            Case "PwdChge".ToLower
                                Me.PwdIsToChange = loFld.GetBoolean
                            Case cNmePwdUpTo.ToLower
                                Me.PwdUpTo = loFld.GetDateTime
                            Case cNmePwdIsHash.ToLower
                                Me.PwdIsHash = loFld.GetBoolean
                            Case "BenLock".ToLower
                                Me.UserLock = loFld.GetBoolean
                            Case cNmeCompLock.ToLower
                                Me.CompanyLock = loFld.GetBoolean
                            Case cNmeTmxLock.ToLower
                                Me.TmxLock = loFld.GetBoolean

                            Case cNmeDataUser.ToLower
                                Me.DataUser = loFld.GetInt32
                            Case cNmeDataProg.ToLower
                                Me.DataProg = loFld.GetString
                            Case cNmeDataComp.ToLower
                                Me.DataComp = loFld.GetString
                            Case cNmeDataTime.ToLower
                                Me.DataTime = loFld.GetDateTime
                        End Select
                    Next
                End With
                Return True 'success
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Row sets are not supported for this item; this overload always returns False.
        ''' </summary>
        Public Function FromKsData(ByVal RowSet As KsDataRowSet) As Boolean Implements IKsDataAccess.FromKsData
            Return False 'n/a for this function
        End Function

        ''' <summary>
        ''' Appends the tag and all fields to Row, creating the row first when Nothing is passed so
        ''' the caller gets it back through the ByRef argument.
        ''' </summary>
        Public Function ToKsData(ByRef Row As KsDataRow) As Boolean Implements IKsDataAccess.ToKsData
            Try
                If Row Is Nothing Then
                    Row = New KsDataRow
                End If
                With Row
                    ' The tag goes in with the data so FromKsData will accept this row.
                    .AddField("$TDID", cDtIdTokken)
                    'personweb-access data
                    .AddField("ID", Me.ID)
                    .AddField(cNmeLockDel, Me.LockDel)

                    .AddField("BenName", Me.UserName)
                    .AddField("BenPwd", Me.UserPwd)
                    .AddField("PwdChge", Me.PwdIsToChange)
                    .AddField(cNmePwdUpTo, Me.PwdUpTo)
                    .AddField(cNmePwdIsHash, Me.PwdIsHash)
                    .AddField("BenLock", Me.UserLock)
                    .AddField(cNmeCompLock, Me.CompanyLock)
                    .AddField(cNmeTmxLock, Me.TmxLock)

                    .AddField(cNmeDataUser, Me.DataUser)
                    .AddField(cNmeDataProg, Me.DataProg)
                    .AddField(cNmeDataComp, Me.DataComp)
                    .AddField(cNmeDataTime, Me.DataTime)
                End With
                Return True 'success
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Like the row-set reader, this overload is not supported and always returns False.
        ''' </summary>
        Public Function ToKsData(ByRef RowSet As KsDataRowSet) As Boolean Implements IKsDataAccess.ToKsData
            Return False 'n/a for this function
        End Function

#End Region

    End Class
End Namespace
