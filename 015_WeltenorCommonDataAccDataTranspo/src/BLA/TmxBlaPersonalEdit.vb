' Two person-centred data items, both derived from TmxBlaTmplData, and a comparer for
' TmxBlaShiftItem. Each item holds one person's identity and a list of shift IDs, and moves them
' to and from a JSON object through the KsJsnObjHandler that the inherited JSON machinery passes
' to the overridden FromJsonInherited and ToJsonInherited. The property-name constants are the
' contract between those two methods. AddID admits an ID only when its start lies inside the
' inherited Von..Bis range, and AddShift filters full shift items the same way. TmxBlaPersSelItem
' orders itself through a padded string key, and TmxBlaShiftSelComparer orders shift items by a
' selectable mode that can be reversed.
Option Strict On
Option Explicit On

Namespace BLA
    ''' <summary>
    ''' usually inheriting datarow items in list
    ''' </summary>
    Public Class TmxBlaPersSelItem
        Inherits TmxBlaTmplData
        Implements IComparer(Of TmxBlaPersSelItem)
        Implements IComparable(Of TmxBlaPersSelItem)
        Implements IComparable
        Implements System.Collections.IComparer

#Region "Json property names"
        ''' <summary>
        ''' Keys written by ToJsonInherited and read back by FromJsonInherited; renaming one means
        ''' JSON written earlier no longer fills that field on reading.
        ''' </summary>
        Private Const cNmeEmplID As String = "EmplID"
        Private Const cNmeEmplNbr As String = "EmplNbr"
        Private Const cNmeEmplName As String = "EmplName"
        Private Const cNmeEmplFNme As String = "EmplFNme"
        Private Const cNmeIdOfTmpl As String = "IdOfTmpl"
        Private Const cNmeListOfShtID As String = "ListOfShtID"
#End Region 'Json property names

#Region "private variables"
        ''' <summary>
        ''' Has no initializer, so PersID returns Nothing until it is set or read from JSON.
        ''' </summary>
        Private _EmplID As String
        Private _EmplNbr As Int32
        Private _EmplName As String = String.Empty
        Private _EmplFNme As String = String.Empty
        ''' <summary>
        ''' -1 marks that no template ID has been read; only the JSON methods of this class write or
        ''' read it.
        ''' </summary>
        Private _IdOfTmpl As Int32 = -1
        Private _ListOfShifts As List(Of Int32) = New List(Of Int32)
#End Region 'private variables

#Region "public properties"
        Public Property PersID() As String
            Get
                Return _EmplID
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so the setter does not throw on null, and "  A12 " is stored as "A12".
                _EmplID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property PersNr() As Int32
            Get
                Return _EmplNbr
            End Get
            Set(ByVal value As Int32)
                _EmplNbr = value
            End Set
        End Property

        Public Property Nachname() As String
            Get
                Return _EmplName
            End Get
            Set(ByVal value As String)
                _EmplName = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Vorname() As String
            Get
                Return _EmplFNme
            End Get
            Set(ByVal value As String)
                _EmplFNme = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Hands out the live list rather than a copy, so callers that add to it bypass the date
        ''' check in AddID.
        ''' </summary>
        Public ReadOnly Property ShiftIDs() As List(Of Int32)
            Get
                Return _ListOfShifts
            End Get
        End Property
#End Region 'public properties

#Region "public methods"

        Public Function HasShiftID(ByVal ID As Int32) As Boolean
            Try
                Return _ListOfShifts.Contains(ID)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when the ID was newly added. An ID that is already present gives False
        ''' without looking at the date, and a start outside the inclusive Von..Bis range gives
        ''' False. Bis is compared with its time part: with Bis = 31.03 00:00, a start of 31.03
        ''' 08:00 is rejected.
        ''' </summary>
        Public Function AddID(ByVal ID As Int32, ByVal Start As Date) As Boolean
            Try
                AddID = False
                If Not _ListOfShifts.Contains(ID) Then
                    If (Start >= Von) And (Start <= Bis) Then
                        _ListOfShifts.Add(ID)
                        AddID = True
                    Else : Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Assigns each column whose name matches one of the cases below, ignoring case, to the
        ''' property of that name, and skips unknown columns. It returns False if a typed getter
        ''' throws, for example on a database null. Properties assigned before the failing column
        ''' keep their new values.
        ''' </summary>
        Public Function FromReader(ByRef Reader As System.Data.Common.DbDataReader) As Boolean
            Try
                FromReader = True
                With Reader
                    For i = 0 To .FieldCount - 1
                        Select Case .GetName(i).ToLower
                            Case "ID".ToLower : [ID] = .GetInt32(i)
                            Case "fkPersID".ToLower : fkPersID = .GetInt32(i)
                            Case "EntryType".ToLower : EntryType = .GetInt32(i)
                            ' The From and UpTo columns become Von and Bis, the range that AddID
                            ' later checks starts against.
                            Case "From".ToLower : Von = .GetDateTime(i)
                            Case "UpTo".ToLower : Bis = .GetDateTime(i)
                            Case "DataTime".ToLower : DataTimeUTC = .GetDateTime(i)
                            Case "PersNr".ToLower : PersNr = .GetInt32(i)
                            ' Goes through the PersID setter, so the value is trimmed here, unlike
                            ' the JSON path.
                            Case "PersID".ToLower : PersID = .GetString(i)
                            Case "Nachname".ToLower : Nachname = .GetString(i)
                            ' The column Rufname fills Vorname.
                            Case "Rufname".ToLower : Vorname = .GetString(i)
                            Case "PaymPerHour".ToLower : StdLohn = .GetDecimal(i)
                            Case "FeePercent".ToLower : ProvisionPrz = .GetDecimal(i)
                            Case "IsFeePaym".ToLower : ZhlgPerProv = .GetBoolean(i)
                            Case "IsPaymNet".ToLower : ZhlgProvNetto = .GetBoolean(i)
                            Case "AddNight".ToLower : ZschlgNacht = .GetDecimal(i)
                            Case "AddNightPlus".ToLower : ZschlgNachtErh = .GetDecimal(i)
                            Case "AddSunday".ToLower : ZschlgSonntag = .GetDecimal(i)
                            Case "AddHoliday".ToLower : ZschlgFeiertag = .GetDecimal(i)
                            Case "AddXmax".ToLower : ZschlgWeihn = .GetDecimal(i)
                            Case "AddPrcSum".ToLower : MaxProzent = .GetDecimal(i)
                            Case "UseMVA".ToLower : MvA = .GetBoolean(i)
                            Case "AmountMVA08".ToLower : MvABetrg08 = .GetDecimal(i)
                            Case "AmountMVA14".ToLower : MvABetrg14 = .GetDecimal(i)
                            Case "PercentUse".ToLower : ProzentNutzen = .GetBoolean(i)
                            Case "AddNight2306".ToLower : Nacht2306 = .GetBoolean(i)
                            Case "AddNightMin2".ToLower : NachtMin2Std = .GetBoolean(i)
                            Case "CalcDutyStroke".ToLower : ArbWegNutzen = .GetBoolean(i)
                            Case "DutyStrokeSec".ToLower : ArbWegSek = .GetInt32(i)
                            Case "PrcAddition".ToLower : ZschlgAddieren = .GetBoolean(i)
                            Case "ShortBreak".ToLower : KurzePause = .GetBoolean(i)
                        End Select
                    Next
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the five scalar fields and the shift-ID array under the constant names. Each call
        ''' overwrites FlgTrg.BoolVal, so afterwards it holds only the result of the array read. The
        ''' function result is True whenever nothing threw.
        ''' </summary>
        Protected Overrides Function FromJsonInherited(ByVal Cnv As ObleZa.Common.Json.KsJsnObjHandler, _
ByRef TmpObj As ObleZa.Common.Json.KsJsnObject, ByRef FlgTrg As ObleZa.Common.Json.KsBoolFlag) As Boolean

            Dim tmpStrg As String = String.Empty
            Dim i As Int32 = 0
            Dim tmpNme As String = String.Empty
            Dim tmpVal As ObleZa.Common.Json.KsJsnValue = Nothing
            Dim tmpJsAry As ObleZa.Common.Json.KsJsnArray

            Try

                With Cnv
                    ' The private fields are handed to the handler directly, so values read here
                    ' skip the trimming done by the property setters.
                    FlgTrg.BoolVal = .GetValOfObjString(TmpObj, cNmeEmplID, _EmplID)
                    FlgTrg.BoolVal = .GetValOfObjInt32(TmpObj, cNmeEmplNbr, _EmplNbr)
                    FlgTrg.BoolVal = .GetValOfObjString(TmpObj, cNmeEmplName, _EmplName)
                    FlgTrg.BoolVal = .GetValOfObjString(TmpObj, cNmeEmplFNme, _EmplFNme)
                    FlgTrg.BoolVal = .GetValOfObjInt32(TmpObj, cNmeIdOfTmpl, _IdOfTmpl)

                    'Define the array in the object, that holds the selected shifts
                    'and call it '_ListOfShifts' again
                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()
                    ' The array instance exists before the call, so the loop below always has an
                    ' instance to read ItemCount from.
                    FlgTrg.BoolVal = .GetValOfObjJsArray(TmpObj, cNmeListOfShtID, tmpJsAry)
                    'Clear all shifts from list
                    _ListOfShifts = New List(Of Int32)

                    tmpStrg = String.Empty
                    tmpVal = Nothing

                    ' The list was replaced by a new instance above, not cleared, so references
                    ' taken earlier from ShiftIDs keep the old contents. No date check is applied
                    ' here, unlike AddID. An element that is not a KsJsnValue makes the cast
                    ' throw, and the method then returns False with the list only partly filled.
                    For i = 0 To tmpJsAry.ItemCount - 1
                        _ListOfShifts.Add(CType(tmpJsAry.Item(i), ObleZa.Common.Json.KsJsnValue).ValInt32)
                    Next

                End With 'Cnv

                FromJsonInherited = True

            Catch ex As Exception
                Return False
            End Try
        End Function 'FromJsonInherited


        ''' <summary>
        ''' Writes the same names that FromJsonInherited reads. A Nothing handler gives False before
        ''' anything is written, and FlgTrg.BoolVal again ends with the result of the last write.
        ''' </summary>
        Protected Overrides Function ToJsonInherited(ByVal Cnv As ObleZa.Common.Json.KsJsnObjHandler, _
ByRef TmpObj As ObleZa.Common.Json.KsJsnObject, ByRef FlgTrg As ObleZa.Common.Json.KsBoolFlag) As Boolean

            If Cnv Is Nothing Then Return False
            Dim tmpStrg As String = String.Empty
            Dim i As Int32 = 0
            Dim tmpVal As ObleZa.Common.Json.KsJsnValue = Nothing
            Dim tmpJsAry As ObleZa.Common.Json.KsJsnArray

            Try

                With Cnv
                    FlgTrg.BoolVal = .SetValOfObjString(TmpObj, cNmeEmplID, _EmplID)
                    FlgTrg.BoolVal = .SetValOfObjInt32(TmpObj, cNmeEmplNbr, _EmplNbr)
                    FlgTrg.BoolVal = .SetValOfObjString(TmpObj, cNmeEmplName, _EmplName)
                    FlgTrg.BoolVal = .SetValOfObjString(TmpObj, cNmeEmplFNme, _EmplFNme)
                    FlgTrg.BoolVal = .SetValOfObjInt32(TmpObj, cNmeIdOfTmpl, _IdOfTmpl)

                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()

                    tmpVal = Nothing
                    ' The order of the list is kept in the array, so reading it back restores the
                    ' same sequence.
                    For Each bb As Int32 In _ListOfShifts
                        tmpVal = New ObleZa.Common.Json.KsJsnValue()
                        tmpVal.ValInt32 = bb
                        tmpJsAry.Add(tmpVal)
                    Next
                    FlgTrg.BoolVal = .SetValOfObjJsArray(TmpObj, cNmeListOfShtID, tmpJsAry)

                End With 'Cnv

                ToJsonInherited = True

            Catch ex As Exception
                Return False
            End Try
        End Function 'ToJsonInherited


        ''' <summary>
        ''' default behaviour: 
        ''' Compare, first by Nr, then by PersID and finally by start time
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function CompareTo(ByVal other As TmxBlaPersSelItem) As Integer _
        Implements System.IComparable(Of TmxBlaPersSelItem).CompareTo
            ' Delegates with Me as x, so a Nothing argument makes Compare1 return 1 and puts this
            ' instance after it.
            Return Compare1(Me, other)
        End Function 'CompareTo

        Public Function CompareTo1(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            ' Any argument that is not a TmxBlaPersSelItem, Nothing included, orders this instance
            ' after it.
            If Not TypeOf obj Is TmxBlaPersSelItem Then Return 1
            Return Compare1(Me, CType(obj, TmxBlaPersSelItem))
        End Function

        ''' <summary>
        ''' default behaviour: 
        ''' Compare, first by Nr, then by PersID and finally by start time
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        ''' <remarks>changed, now idividual fields are used for sorting purposes.</remarks>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' Arguments of another type stay Nothing and are ordered like nulls by Compare1, so
            ' two such arguments compare equal.
            Dim a As TmxBlaPersSelItem = Nothing
            Dim b As TmxBlaPersSelItem = Nothing
            If TypeOf x Is TmxBlaPersSelItem Then a = CType(x, TmxBlaPersSelItem)
            If TypeOf y Is TmxBlaPersSelItem Then b = CType(y, TmxBlaPersSelItem)
            Return Compare1(a, b)
        End Function 'Compare

        ''' <summary>
        ''' default behaviour: 
        ''' Compare, first by Nr, then by PersID and finally by start time
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Compare1(ByVal x As TmxBlaPersSelItem, ByVal y As TmxBlaPersSelItem) As Integer _
        Implements System.Collections.Generic.IComparer(Of TmxBlaPersSelItem).Compare

            ' Nulls come before items. Two items compare through a single string key: PersNr
            ' padded to 11 digits, then PersID, then the binary form of Von padded to 18 digits.
            ' Any exception is reported as equality.
            Dim sA As String, sB As String

            Try
                If (x Is Nothing) And (y Is Nothing) Then
                    Return 0
                End If

                If (Not x Is Nothing) And (y Is Nothing) Then
                    Return 1
                End If

                If (x Is Nothing) And (Not y Is Nothing) Then
                    Return -1
                End If

                With x
                    ' Fixed-width padding keeps string order equal to numeric order for
                    ' non-negative numbers: PersNr 9 gives "00000000009", which sorts before
                    ' "00000000010" for 10. PersID follows unpadded, so its length shifts where
                    ' the date part starts.
                    sA = .PersNr.ToString("00000000000") & .PersID & .Von.ToBinary.ToString("000000000000000000")
                End With 'x

                With y
                    sB = .PersNr.ToString("00000000000") & .PersID & .Von.ToBinary.ToString("000000000000000000")
                End With 'y

                ' String.CompareTo compares according to the current culture, not ordinally.
                Compare1 = sA.CompareTo(sB)
            Catch ex As Exception
                Return 0
            End Try
        End Function 'Compare1

#End Region 'public methods

    End Class 'TmxBlaPersSelItem

    ''' <summary>
    ''' temporary class used to change personal ids of already defined tmx items
    ''' </summary>
    ''' <remarks>
    ''' 2011-09-08: as the usage of this class changed, some properties need to
    ''' be initialized.</remarks>
    Public Class TmxBlaPersBlaEditItem
        Inherits TmxBlaTmplData

#Region "Json property names"
        ''' <summary>
        ''' One JSON object carries the scalar fields and three separate arrays: the selected IDs,
        ''' the used IDs and the full shift items.
        ''' </summary>
        Private Const cNmeBlaID As String = "BlaID"
        Private Const cNmeEmplID As String = "EmplID"
        Private Const cNmeEmplNbr As String = "EmplNbr"
        Private Const cNmeEmplName As String = "EmplName"
        Private Const cNmeEmplFNme As String = "EmplFNme"
        'Tricky: here both objects must be taken into the same json object!
        Private Const cNmeIdOfTmpl As String = "IdOfTmpl"
        Private Const cNmeListOfShtID As String = "ListOfShtID"
        Private Const cNmeListOfUsdShtID As String = "ListOfUsdShtID"
        Private Const cNmeListOfAllShifts As String = "ListOfAllShifts"
#End Region 'Json property names

#Region "private variables"
        ''' <summary>
        ''' Apart from _BlaID and _EmplID, these fields are set in the constructor, so after
        ''' construction the three collections are never Nothing.
        ''' </summary>
        Private _BlaID As Int32
        Private _EmplID As String
        Private _EmplNbr As Int32
        Private _EmplName As String
        Private _EmplFNme As String
        Private _IdOfTmpl As Int32

        'This object holds the shifts, that are selected
        'to transfer this object to the BE. With writing
        'the object into the database, all entries following
        'the corresponding BLADef will be deleted...
        'All entries that are transfered, are written with the
        'new or changed data.
        Private _ListOfShifts As List(Of Int32)
        'This object holds the shifts, that are used in the current
        'variant of the Bla. At least the shifts that are contained
        'in this object must not be deleted, as it probably, data
        'following the changed shifts is then still present.
        Private _ListOfUsdShifts As List(Of Int32)
        'All entries that are actually expanded.
        'This list does not neccesarily need to correlate with each
        'BlaID. So each shiftitem does again contain the corresponding
        '_fkBlaDef attribute.
        Private _ListOfAllShifts As Dictionary(Of Int32, TmxBlaShiftItem)

#End Region 'private variables

        ''' <summary>
        ''' The template ID starts at -1 and the names start empty, matching the field defaults of
        ''' TmxBlaPersSelItem.
        ''' </summary>
        Sub New()
            MyBase.New()
            _EmplName = String.Empty
            _EmplFNme = String.Empty
            _IdOfTmpl = -1

            _ListOfShifts = New List(Of Int32)
            _ListOfUsdShifts = New List(Of Int32)
            _ListOfAllShifts = New Dictionary(Of Int32, TmxBlaShiftItem)

        End Sub 'New

#Region "public properties"
        Public Property BlaID() As Int32
            Get
                Return _BlaID
            End Get
            Set(ByVal value As Int32)
                _BlaID = value
            End Set
        End Property

        Public Property PersID() As String
            Get
                Return _EmplID
            End Get
            Set(ByVal value As String)
                ' The same null-to-empty trim as in TmxBlaPersSelItem, so stored IDs carry no
                ' surrounding blanks.
                _EmplID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property PersNr() As Int32
            Get
                Return _EmplNbr
            End Get
            Set(ByVal value As Int32)
                _EmplNbr = value
            End Set
        End Property

        Public Property Nachname() As String
            Get
                Return _EmplName
            End Get
            Set(ByVal value As String)
                _EmplName = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Vorname() As String
            Get
                Return _EmplFNme
            End Get
            Set(ByVal value As String)
                _EmplFNme = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Returns the live collection, as the two properties below also do; changes made through
        ''' them skip AddID and AddShift.
        ''' </summary>
        Public ReadOnly Property ShiftIDs() As List(Of Int32)
            Get
                Return _ListOfShifts
            End Get
        End Property

        Public ReadOnly Property UsedShiftIDs() As List(Of Int32)
            Get
                Return _ListOfUsdShifts
            End Get
        End Property

        Public ReadOnly Property ListOfAllShifts() As Dictionary(Of Int32, TmxBlaShiftItem)
            Get
                Return _ListOfAllShifts
            End Get
        End Property

#End Region 'public properties

#Region "public methods"

        ''' <summary>
        ''' BinarySearch is only reliable if _ListOfUsdShifts is sorted ascending, and callers must
        ''' keep it so. For {3, 7, 12}, ID 7 gives index 1 and True, while ID 5 gives a negative
        ''' complement and False.
        ''' </summary>
        Public Function ShiftIDisUsed(ByVal ID As Int32) As Boolean
            Try
                If _ListOfUsdShifts Is Nothing Then Return False
                Return _ListOfUsdShifts.BinarySearch(ID) > -1
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function HasShiftID(ByVal ID As Int32) As Boolean
            Try
                Return _ListOfShifts.Contains(ID)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Applies the same rules as AddID in TmxBlaPersSelItem: True only when the ID is new and
        ''' its start is inside Von..Bis. It touches only the selected-ID list, not
        ''' _ListOfAllShifts.
        ''' </summary>
        Public Function AddID(ByVal ID As Int32, ByVal Start As Date) As Boolean
            Try
                AddID = False
                If Not _ListOfShifts.Contains(ID) Then
                    If (Start >= Von) And (Start <= Bis) Then
                        _ListOfShifts.Add(ID)
                        AddID = True
                    Else : Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' A shift whose ID is already a key replaces the stored item without any date check. A new
        ''' shift is added only if SortDate lies between Von and the last second of Bis's day. For
        ''' Bis = 31.03 14:00 the upper bound is 31.03 23:59:59, so a shift at 31.03 20:00 is
        ''' accepted. A Nothing item throws and gives False.
        ''' </summary>
        Public Function AddShift(ByVal Item As TmxBlaShiftItem) As Boolean
            Try
                If _ListOfAllShifts.ContainsKey(Item.ID) Then
                    _ListOfAllShifts(Item.ID) = Item
                    AddShift = True
                Else
                    If (Item.SortDate >= Von) And (Item.SortDate <= Bis.Date.AddDays(1).AddSeconds(-1)) Then
                        _ListOfAllShifts.Add(Item.ID, Item)
                        AddShift = True
                    Else : Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the scalars and three arrays. The two ID lists are replaced by new instances,
        ''' while the dictionary is cleared in place, so references from ListOfAllShifts stay valid.
        ''' Each full shift is parsed into a new TmxBlaShiftItem and passed through AddShift, which
        ''' filters it against the Von and Bis values in place at that moment.
        ''' </summary>
        Protected Overrides Function FromJsonInherited(ByVal Cnv As ObleZa.Common.Json.KsJsnObjHandler, _
ByRef TmpObj As ObleZa.Common.Json.KsJsnObject, ByRef FlgTrg As ObleZa.Common.Json.KsBoolFlag) As Boolean

            Dim tmpStrg As String = String.Empty
            Dim i As Int32 = 0
            Dim tmpShift As TmxBlaShiftItem
            Dim tmpJsVal As ObleZa.Common.Json.KsJsnValue = Nothing
            Dim tmpJsAry As ObleZa.Common.Json.KsJsnArray
            Try

                With Cnv
                    FlgTrg.BoolVal = .GetValOfObjInt32(TmpObj, cNmeBlaID, _BlaID)
                    FlgTrg.BoolVal = .GetValOfObjString(TmpObj, cNmeEmplID, _EmplID)
                    FlgTrg.BoolVal = .GetValOfObjInt32(TmpObj, cNmeEmplNbr, _EmplNbr)
                    FlgTrg.BoolVal = .GetValOfObjString(TmpObj, cNmeEmplName, _EmplName)
                    FlgTrg.BoolVal = .GetValOfObjString(TmpObj, cNmeEmplFNme, _EmplFNme)
                    FlgTrg.BoolVal = .GetValOfObjInt32(TmpObj, cNmeIdOfTmpl, _IdOfTmpl)

                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()
                    FlgTrg.BoolVal = .GetValOfObjJsArray(TmpObj, cNmeListOfShtID, tmpJsAry)

                    _ListOfShifts = New List(Of Int32)

                    tmpJsVal = Nothing

                    For i = 0 To tmpJsAry.ItemCount - 1
                        ' As in the other class, the IDs are added without a date check.
                        _ListOfShifts.Add(CType(tmpJsAry.Item(i), ObleZa.Common.Json.KsJsnValue).ValInt32)
                    Next

                    'Read the used shift id's
                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()
                    FlgTrg.BoolVal = .GetValOfObjJsArray(TmpObj, cNmeListOfUsdShtID, tmpJsAry)

                    _ListOfUsdShifts = New List(Of Int32)

                    For i = 0 To tmpJsAry.ItemCount - 1
                        ' The array order is kept as read; ShiftIDisUsed relies on this list being
                        ' sorted ascending.
                        _ListOfUsdShifts.Add(CType(tmpJsAry.Item(i), ObleZa.Common.Json.KsJsnValue).ValInt32)
                    Next

                    'Read all shifts now... They are stored in their
                    '_ListOfAllShifts object
                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()
                    FlgTrg.BoolVal = .GetValOfObjJsArray(TmpObj, cNmeListOfAllShifts, tmpJsAry)

                    tmpStrg = String.Empty
                    tmpShift = Nothing

                    'just empty the values
                    _ListOfAllShifts.Clear()
                    For i = 0 To tmpJsAry.ItemCount - 1
                        ' Each array element is turned back into text so that TmxBlaShiftItem can
                        ' parse it with its own FromJsonText. If an element cannot be turned into
                        ' text, the whole method returns False, with the fields and lists above
                        ' already overwritten.
                        If tmpJsAry.Item(i).ToJson(tmpStrg, False) Then
                            tmpShift = New TmxBlaShiftItem()
                            If tmpShift.FromJsonText(tmpStrg) Then
                                ' The result of AddShift is not checked, so shifts outside the
                                ' date range or that fail to parse are simply left out.
                                AddShift(tmpShift)
                            End If
                        Else : Return False
                        End If
                    Next 'i

                End With 'Cnv

                FromJsonInherited = True

            Catch ex As Exception
                Return False
            End Try

        End Function 'FromJsonInherited

        ''' <summary>
        ''' There is no early Nothing check on Cnv here; a Nothing handler throws inside the With
        ''' block and leads to False as well.
        ''' </summary>
        Protected Overrides Function ToJsonInherited(ByVal Cnv As ObleZa.Common.Json.KsJsnObjHandler, _
ByRef TmpObj As ObleZa.Common.Json.KsJsnObject, ByRef FlgTrg As ObleZa.Common.Json.KsBoolFlag) As Boolean


            Dim tmpStrg As String = String.Empty
            Dim i As Int32 = 0
            Dim tmpVal As ObleZa.Common.Json.KsJsnValue = Nothing
            Dim tmpJsAry As ObleZa.Common.Json.KsJsnArray
            Dim ArrayObj As ObleZa.Common.Json.IKsJsnConvert
            Dim tmpObj1 As ObleZa.Common.Json.KsJsnObject
            Dim tmpShift As TmxBlaShiftItem

            Try

                With Cnv
                    FlgTrg.BoolVal = .SetValOfObjInt32(TmpObj, cNmeBlaID, _BlaID)
                    FlgTrg.BoolVal = .SetValOfObjString(TmpObj, cNmeEmplID, _EmplID)
                    FlgTrg.BoolVal = .SetValOfObjInt32(TmpObj, cNmeEmplNbr, _EmplNbr)
                    FlgTrg.BoolVal = .SetValOfObjString(TmpObj, cNmeEmplName, _EmplName)
                    FlgTrg.BoolVal = .SetValOfObjString(TmpObj, cNmeEmplFNme, _EmplFNme)
                    FlgTrg.BoolVal = .SetValOfObjInt32(TmpObj, cNmeIdOfTmpl, _IdOfTmpl)

                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()

                    tmpVal = Nothing
                    For Each bb As Int32 In _ListOfShifts
                        tmpVal = New ObleZa.Common.Json.KsJsnValue()
                        tmpVal.ValInt32 = bb
                        tmpJsAry.Add(tmpVal)
                    Next
                    FlgTrg.BoolVal = .SetValOfObjJsArray(TmpObj, cNmeListOfShtID, tmpJsAry)

                    'Collect the used shifts
                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()

                    ' The used IDs are written in their current order, so a sorted list stays
                    ' sorted after the round trip.
                    For Each bb As Int32 In _ListOfUsdShifts
                        tmpVal = New ObleZa.Common.Json.KsJsnValue()
                        tmpVal.ValInt32 = bb
                        tmpJsAry.Add(tmpVal)
                    Next
                    FlgTrg.BoolVal = .SetValOfObjJsArray(TmpObj, cNmeListOfUsdShtID, tmpJsAry)

                    'Collect _all_ shifts now
                    tmpJsAry = New ObleZa.Common.Json.KsJsnArray()

                    'Do this for each shift
                    For Each tmpShift In _ListOfAllShifts.Values
                        ' Each shift fills a fresh KsJsnObject. Shifts whose SetJsnObjFromItemData
                        ' fails are left out, so reading the JSON back can yield fewer shifts than
                        ' are stored now.
                        tmpObj1 = New ObleZa.Common.Json.KsJsnObject()
                        ArrayObj = tmpObj1
                        If tmpShift.SetJsnObjFromItemData(ArrayObj) Then
                            tmpJsAry.Add(ArrayObj)
                        End If
                    Next

                    ' The array follows the dictionary's enumeration order, not any sort order.
                    FlgTrg.BoolVal = .SetValOfObjJsArray(TmpObj, cNmeListOfAllShifts, tmpJsAry)

                End With 'Cnv

                ToJsonInherited = True

            Catch ex As Exception
                Return False
            End Try

        End Function 'ToJsonInherited

#End Region 'public methods

    End Class 'TmxBlaPersBlaEditItem


    ''' <summary>
    ''' Orders TmxBlaShiftItem instances by ID, by SortDate, or by a combined ID-and-date key,
    ''' ascending unless configured otherwise.
    ''' </summary>
    Public Class TmxBlaShiftSelComparer

        Implements System.Collections.Generic.IComparer(Of TmxBlaShiftItem)

        Public Enum SortMode As Int32
            ID = 0
            StartDate = 1
            fkPersAndStart = 2
        End Enum 'SortMode

        ''' <summary>
        ''' The default instance sorts by ID in ascending order.
        ''' </summary>
        Sub New()
            MyBase.New()
            _sortmode = SortMode.ID
            _Desc = False
        End Sub

        ''' <summary>
        ''' xAsc = True means ascending. The first two assignments are defaults that the next two
        ''' lines overwrite.
        ''' </summary>
        Sub New(ByVal xSort As SortMode, ByVal xAsc As Boolean)
            MyBase.New()
            _sortmode = SortMode.ID
            _Desc = False
            _sortmode = xSort
            _Desc = Not xAsc
        End Sub

        ''' <summary>
        ''' Nulls sort first. The sign is flipped afterwards for descending order, so nulls then
        ''' come last.
        ''' </summary>
        Public Overloads Function Compare(ByVal x As TmxBlaShiftItem, ByVal y As TmxBlaShiftItem) As Int32 _
            Implements System.Collections.Generic.IComparer(Of TmxBlaShiftItem).Compare

            Dim CompRes As Int32 = 0
            If (x Is Nothing) And (y Is Nothing) Then
                CompRes = 0
            ElseIf (x Is Nothing) And (Not y Is Nothing) Then
                CompRes = -1
            ElseIf (Not x Is Nothing) And (y Is Nothing) Then
                CompRes = 1
            Else
                Select Case _sortmode
                    Case SortMode.ID : CompRes = x.ID.CompareTo(y.ID)
                    Case SortMode.StartDate : CompRes = x.SortDate.CompareTo(y.SortDate)
                    Case SortMode.fkPersAndStart
                        ' The ID is padded to 10 digits and the 18-digit binary SortDate is
                        ' appended. For non-negative IDs this orders by ID first, then by
                        ' SortDate; ID 5 gives "0000000005" followed by the date digits.
                        Dim s As String = x.ID.ToString("0000000000") & x.SortDate.ToBinary.ToString("000000000000000000")
                        Dim s1 As String = y.ID.ToString("0000000000") & y.SortDate.ToBinary.ToString("000000000000000000")
                        CompRes = s.CompareTo(s1)
                End Select
            End If
            ' Negating the result reverses every case, the null cases included.
            If _Desc Then 'default order is ascending
                CompRes = (CompRes * -1)
            End If
            Return CompRes
        End Function 'Compare

        ''' <summary>
        ''' Any SortMode value other than the three listed matches no case, and Compare then returns
        ''' 0 for two non-null items.
        ''' </summary>
        Private _sortmode As SortMode
        Property Sort() As SortMode
            Get
                Return _sortmode
            End Get
            Set(ByVal value As SortMode)
                _sortmode = value
            End Set
        End Property

        Private _Desc As Boolean
        ''' <summary>
        ''' Exposed as the inverse of _Desc, so setting True gives ascending order and False gives
        ''' descending order.
        ''' </summary>
        Property SortAscending() As Boolean
            Get
                Return Not _Desc
            End Get
            Set(ByVal value As Boolean)
                _Desc = Not value
            End Set
        End Property

    End Class 'TmxBlaShiftSelComparer

End Namespace
