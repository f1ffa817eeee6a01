' Keeps a list of TmxShiftAddBookItem booking items whose mode, fixed at construction, decides
' which items it takes: any, only items with a shift or clearing ID, or only items of the one
' shift or clearing that the first added item locks in. TmxItemEdit and TmxItemDelete check an
' item with ItemFitsToCollection and find the stored copy by IDint32. They then add, overwrite or
' remove temporary items (IDint32 of zero or below), or flag positive-ID items with IsStorno and
' add a counter-record pointing back through fkStornoID. The list also round-trips through a TLV
' byte record and through BinaryFormatter, optionally as Base64.
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace ShiftTripMovement
    <Serializable()>
    Public Class TmxShiftAddBookItemCol : Inherits CollectionBase

        ''' <summary>
        ''' Tag that ToTlv writes as the first four bytes of the record; FromTlv compares it only
        ''' against the low 24 bits of the incoming tag.
        ''' </summary>
        Private Const cTAGID As Integer = 204800

        ''' <summary>
        ''' Chooses the filter that Add and ItemFitsToCollection apply, and whether ParentID means
        ''' anything: the two OnlyOne modes keep a single locked parent ID, while the others report
        ''' -1.
        ''' </summary>
        Public Enum TmxBookItemColMode
            AllItems
            OnlyOneShift
            OnlyShifts
            OnlyOneClearing
            OnlyClearings
            ' the names the screens give the collection that carries freshly built booking items (no parent check)
            Standard = AllItems
            Adding = AllItems
            IsMinTmp = AllItems
            HandleWithShiftItemCol = AllItems
            QuavitoCci_SBC_Trips = AllItems
        End Enum

        ''' <summary>
        ''' Lock object taken only by MyClone and MyCloneStrB64; Add, Remove and the edit methods do
        ''' not use it. It is serialized with the collection, so a clone gets its own.
        ''' </summary>
        Private _thrdObj As New Object

        ''' <summary>
        ''' Holds the collection mode; the parameterless constructor leaves it at OnlyOneShift.
        ''' </summary>
        Private _IsShiftColl As TmxBookItemColMode = TmxBookItemColMode.OnlyOneShift
        ''' <summary>
        ''' Parent shift or clearing ID in the OnlyOne modes; -1 means not yet locked. Add locks it
        ''' from the first item, and the ParentID setter can set it once. Only OnClear unlocks it
        ''' again, so removing every item with Remove keeps the old parent.
        ''' </summary>
        Private _ParentID As Integer = -1

#Region "Constructors and Overrides"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal CollMode As TmxBookItemColMode)
            MyBase.New()
            _IsShiftColl = CollMode
        End Sub

        ''' <summary>
        ''' Goes through the ParentID setter, so the ID is kept only in the OnlyOne modes. A
        ''' negative xParentID leaves the collection unlocked; a value of zero or more means even
        ''' the first Add must match it.
        ''' </summary>
        Public Sub New(ByVal CollMode As TmxBookItemColMode, ByVal xParentID As Integer)
            MyBase.New()
            _IsShiftColl = CollMode
            Me.ParentID = xParentID
        End Sub

        ''' <summary>
        ''' Resetting the parent here lets a cleared OnlyOne collection accept a different shift or
        ''' clearing next.
        ''' </summary>
        Protected Overrides Sub OnClear()
            MyBase.OnClear()
            _ParentID = -1
        End Sub

#End Region

#Region "Add, Remove and default Properties"

        ''' <summary>
        ''' Returns False instead of adding when the item breaks the mode rule. It also returns
        ''' False when the item is Nothing, because either the property read or CollectionBase
        ''' throws and the Catch turns that into False. Example in OnlyOneShift: in an empty,
        ''' unlocked list, adding fkShiftID 7 locks the parent to 7; adding fkShiftID 9 next returns
        ''' False.
        ''' </summary>
        Public Function Add(ByVal Item As TmxShiftAddBookItem) As Boolean
            Dim retval As Boolean = True

            Try
                Select Case _IsShiftColl
                    Case TmxBookItemColMode.AllItems
                        Me.List.Add(Item)
                    Case TmxBookItemColMode.OnlyClearings
                        If Item.fkAbrID > 0 Then
                            Me.List.Add(Item)
                        Else
                            retval = False
                            Exit Try
                        End If
                    Case TmxBookItemColMode.OnlyShifts
                        If Item.fkShiftID > 0 Then
                            Me.List.Add(Item)
                        Else
                            retval = False
                            Exit Try
                        End If
                    Case TmxBookItemColMode.OnlyOneShift
                        ' The first item may lock the parent only while no parent is set. A parent
                        ' preset through the constructor or ParentID sends even the first item
                        ' into the matching branch below.
                        If Me.Count = 0 And _ParentID < 0 Then
                            If Item.fkShiftID > 0 Then
                                Me.List.Add(Item)
                                _ParentID = Item.fkShiftID
                            Else
                                retval = False
                                Exit Try
                            End If
                        Else
                            If Item.fkShiftID = _ParentID Then
                                Me.List.Add(Item)
                            Else
                                retval = False
                                Exit Try
                            End If
                        End If
                    Case TmxBookItemColMode.OnlyOneClearing
                        If Me.Count = 0 And _ParentID < 0 Then
                            If Item.fkAbrID > 0 Then
                                Me.List.Add(Item)
                                _ParentID = Item.fkAbrID
                            Else
                                retval = False
                                Exit Try
                            End If
                        Else
                            If Item.fkAbrID = _ParentID Then
                                Me.List.Add(Item)
                            Else
                                retval = False
                                Exit Try
                            End If
                        End If
                End Select
            Catch ex As Exception
                retval = False
            End Try

            Return retval
        End Function

        ''' <summary>
        ''' List.Remove finds the item by Equals, and CollectionBase throws when the item is absent,
        ''' so a missing item gives False. The parent lock is left untouched.
        ''' </summary>
        Public Function Remove(ByVal Item As TmxShiftAddBookItem) As Boolean
            Dim retval As Boolean

            Try
                Me.List.Remove(Item)
                retval = True
            Catch ex As Exception
                retval = False
            End Try

            Return retval
        End Function

        ''' <summary>
        ''' An index outside 0 to Count-1 gives False instead of an exception.
        ''' </summary>
        Public Function Remove(ByVal Index As Integer) As Boolean
            Dim retval As Boolean

            Try
                Me.List.RemoveAt(Index)
                retval = True
            Catch ex As Exception
                retval = False
            End Try

            Return retval
        End Function


        ''' <summary>
        ''' Out-of-range indexes return Nothing rather than throwing, so callers must check the
        ''' result for Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxShiftAddBookItem
            Get
                Dim retval As TmxShiftAddBookItem

                Try
                    retval = Me.List.Item(Index)
                Catch ex As Exception
                    retval = Nothing
                End Try

                Return retval
            End Get
        End Property

        Public ReadOnly Property CollectionMode() As TmxBookItemColMode
            Get
                Return _IsShiftColl
            End Get
        End Property

        ''' <summary>
        ''' In AllItems, OnlyShifts and OnlyClearings the getter always returns -1 and the setter
        ''' always stores -1. In the OnlyOne modes the setter acts only while the stored parent is
        ''' negative, so the first value wins until Clear: setting 12 and then 15 leaves 12.
        ''' </summary>
        Public Property ParentID() As Integer
            Get
                Select Case _IsShiftColl
                    Case TmxBookItemColMode.AllItems
                        Return -1
                    Case TmxBookItemColMode.OnlyClearings
                        Return -1
                    Case TmxBookItemColMode.OnlyShifts
                        Return -1
                    Case TmxBookItemColMode.OnlyOneShift
                        Return _ParentID
                    Case TmxBookItemColMode.OnlyOneClearing
                        Return _ParentID
                End Select
            End Get
            Set(ByVal value As Integer)
                Select Case _IsShiftColl
                    Case TmxBookItemColMode.AllItems
                        _ParentID = -1
                    Case TmxBookItemColMode.OnlyClearings
                        _ParentID = -1
                    Case TmxBookItemColMode.OnlyShifts
                        _ParentID = -1
                    Case TmxBookItemColMode.OnlyOneShift
                        If _ParentID < 0 Then _ParentID = value
                    Case TmxBookItemColMode.OnlyOneClearing
                        If _ParentID < 0 Then _ParentID = value
                End Select
            End Set
        End Property

#End Region

#Region "Public Functions"


        ''' <summary>
        ''' Temporary IDs are negative and must not collide, so the result is one below the smallest
        ''' IDint32 present, or -1 when none is negative. Example: IDs 5, -1 and -3 give -4. The ID
        ''' is only taken once the item is in the list, so two calls without an Add between them
        ''' return the same value.
        ''' </summary>
        Public Function GetNewTempIndex() As Integer
            Dim retval As Integer = 0
            For Each mItem As TmxShiftAddBookItem In Me
                If mItem.IDint32 < retval Then retval = mItem.IDint32
            Next
            retval -= 1
            Return retval
        End Function

        ''' <summary>
        ''' Returns a VB Collection of distinct parent IDs, keyed by the ID text so Contains can
        ''' skip duplicates. AllItems and OnlyShifts collect every fkShiftID, whatever its value,
        ''' and OnlyClearings collects fkAbrID. Any exception yields Nothing.
        ''' </summary>
        Public Function GetParentIDs() As Collection
            Dim retval As New Collection
            Try
                Select Case _IsShiftColl
                    Case TmxBookItemColMode.AllItems, TmxBookItemColMode.OnlyShifts
                        For Each mItem As TmxShiftAddBookItem In Me
                            If Not retval.Contains(mItem.fkShiftID.ToString) Then
                                retval.Add(mItem.fkShiftID, mItem.fkShiftID.ToString)
                            End If
                        Next
                    Case TmxBookItemColMode.OnlyClearings
                        For Each mItem As TmxShiftAddBookItem In Me
                            If Not retval.Contains(mItem.fkAbrID.ToString) Then
                                retval.Add(mItem.fkAbrID, mItem.fkAbrID.ToString)
                            End If
                        Next
                    Case TmxBookItemColMode.OnlyOneShift, TmxBookItemColMode.OnlyOneClearing
                        ' The OnlyOne modes return just the locked parent as one unkeyed entry,
                        ' which is -1 while unlocked.
                        retval.Add(_ParentID)
                End Select
            Catch ex As Exception
                retval = Nothing
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' Linear search that returns the first item with that IDint32, or Nothing; when IDs
        ''' repeat, only the first match is found.
        ''' </summary>
        Public Function GetItemByBookItemIdx(ByVal BookItemIdx As Integer) As TmxShiftAddBookItem
            Dim retval As TmxShiftAddBookItem = Nothing
            For Each mItem As TmxShiftAddBookItem In Me
                If mItem.IDint32 = BookItemIdx Then
                    retval = mItem
                    Exit For
                End If
            Next
            Return retval
        End Function

        ''' <summary>
        ''' Returns True without changing anything when the stored item is already flagged IsStorno
        ''' or is itself a counter-record.
        ''' </summary>
        Public Function TmxItemEdit(ByVal Item As TmxShiftAddBookItem) As Boolean
            Dim retval As Boolean = True
            Try
                ' ParentIDs gleich ?
                If Not Me.ItemFitsToCollection(Item) Then
                    retval = False
                    Exit Try
                End If
                ' Prüfen, ob BookItemIdx negativ (=temporärer Index)
                If Item.IDint32 <= 0 Then
                    ' ========================================================
                    ' neuen Datensatz anlegen oder vorhandenen
                    ' temporären Datensatz aktualisieren
                    ' ========================================================
                    Dim tmpStorno As TmxShiftAddBookItem = GetItemByBookItemIdx(Item.IDint32)

                    ' No item with this ID is stored yet. An ID of 0 means a new item, so it gets
                    ' the next temporary ID and RowAction Add; a negative ID not found in the list
                    ' is added unchanged.
                    If tmpStorno Is Nothing Then
                        With Item
                            If .IDint32 = 0 Then
                                .IDint32 = GetNewTempIndex()
                                .RowAction = DataExchange.TmxRowAction.Add
                            End If
                        End With
                        retval = Me.Add(Item)
                    Else  ' gibt es schon -> update
                        ' Only a temporary item that is neither flagged IsStorno nor a
                        ' counter-record (fkStornoID 0) may be overwritten. Values are copied into
                        ' the stored instance without the Data and Row metadata, so the list keeps
                        ' its own object. If the caller passed the stored instance itself, its
                        ' changes are already in place.
                        If Not tmpStorno.IsStorno And tmpStorno.fkStornoID = 0 Then
                            If Not ReferenceEquals(tmpStorno, Item) Then
                                SetItemData(Item, tmpStorno, False)
                                tmpStorno.RowAction = DataExchange.TmxRowAction.Add
                            End If
                        End If
                    End If
                Else
                    ' ========================================================
                    ' update / Storno anlegen
                    ' ========================================================
                    Dim tmpItem As TmxShiftAddBookItem = GetItemByBookItemIdx(Item.IDint32)
                    ' A positive ID must already be in the list; otherwise the edit is refused.
                    If tmpItem Is Nothing Then
                        retval = False
                        Exit Try
                    End If
                    ' The stored item takes the new values, including the Data and Row metadata,
                    ' and is then flagged IsStorno. A counter-record built from it is added
                    ' alongside.
                    If Not tmpItem.IsStorno And tmpItem.fkStornoID = 0 Then
                        ' Prüfen, ob neue Objektinstanz vorliegt
                        If Not ReferenceEquals(tmpItem, Item) Then
                            SetItemData(Item, tmpItem, True)
                            tmpItem.RowAction = DataExchange.TmxRowAction.Add
                        End If
                        ' This is set before the copy below, so the counter-record also carries
                        ' IsStorno True.
                        tmpItem.IsStorno = True

                        ' Stornodatensatz anlegen
                        Dim tmpStorno As New TmxShiftAddBookItem(Item.fkShiftID, Item.fkAbrID)
                        ' Copying from tmpItem also copies its IDint32 and fkStornoID, so both are
                        ' overwritten right after.
                        SetItemData(tmpItem, tmpStorno, False)
                        With tmpStorno
                            ' Called after the copy but before Add, so the counter-record gets one
                            ' below the smallest ID currently in the list.
                            .IDint32 = GetNewTempIndex()
                            .fkStornoID = tmpItem.IDint32
                            ' Flips the sign of the copied multiplier: 1 becomes -1, and -2
                            ' becomes 2.
                            .Multiplier *= -1
                        End With
                        retval = Me.Add(tmpStorno)
                    End If
                End If
            Catch ex As Exception
                retval = False
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' Refuses items that do not fit the mode, are not in the list, are flagged IsStorno or are
        ''' counter-records. Items sharing a non-empty RelationID with the given item are handled
        ''' together with it as one group.
        ''' </summary>
        Public Function TmxItemDelete(ByVal Item As TmxShiftAddBookItem) As Boolean
            Dim retval As Boolean = True
            Try
                If Not Me.ItemFitsToCollection(Item) Then
                    retval = False
                    Exit Try
                End If
                Dim mItem As TmxShiftAddBookItem = GetItemByBookItemIdx(Item.IDint32)
                If mItem Is Nothing Then
                    retval = False
                    Exit Try
                End If
                If mItem.IsStorno Or (Not mItem.fkStornoID = 0) Then
                    retval = False
                    Exit Try
                End If
                ' Gathers the affected items in a separate Collection, so items can be removed
                ' from or added to the list while the loop runs over them.
                Dim delCol As New Collection
                ' A RelationID of Nothing throws here, and the outer Catch returns False.
                If mItem.RelationID.Length > 0 Then
                    For Each xItem As TmxShiftAddBookItem In Me
                        If xItem.RelationID = mItem.RelationID Then delCol.Add(xItem)
                    Next
                Else
                    delCol.Add(mItem)
                End If

                If mItem.IDint32 < 0 Then       ' war nur temporär und noch nicht gesendet ->
                    ' alle betroffenen Datensätze löschen ( = aus Collection entfernen)
                    For Each dItem As TmxShiftAddBookItem In delCol
                        ' Every gathered item passes this grouping check. Each one is looked up
                        ' again by IDint32 and removed, even one with a positive ID or a
                        ' counter-record, and retval ends as the result of the last Remove.
                        If dItem.RelationID = mItem.RelationID Then
                            Try
                                Dim rItem As TmxShiftAddBookItem = GetItemByBookItemIdx(dItem.IDint32)
                                If Not rItem Is Nothing Then
                                    retval = Me.Remove(rItem)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Else
                    ' Positive ID: nothing is removed. Each item of the group that is not yet
                    ' reversed gets a counter-record and is flagged IsStorno with RowAction
                    ' Update. A failure for one item is swallowed, and the method still returns
                    ' True.
                    Dim mStorno As TmxShiftAddBookItem = Nothing
                    For Each dItem As TmxShiftAddBookItem In delCol
                        If dItem.RelationID = mItem.RelationID And Not dItem.IsStorno And dItem.fkStornoID = 0 Then
                            ' Stornodatensatz anlegen
                            Try
                                ' The clone's Amount is negated, whereas TmxItemEdit negates
                                ' Multiplier. Each GetNewTempIndex call sees the counter-records
                                ' already added, so a group of three gets distinct IDs such as -1,
                                ' -2 and -3 when the list held no negative IDs.
                                mStorno = dItem.MyClone()
                                With mStorno
                                    .IDint32 = GetNewTempIndex()
                                    .fkStornoID = dItem.IDint32
                                    .RowAction = DataExchange.TmxRowAction.None
                                    .Amount *= -1
                                End With
                                Me.Add(mStorno)
                                ' dItem came from the list, so this search finds it or an earlier
                                ' item with the same IDint32, and the found item gets dItem's
                                ' flags. dItem is added only when nothing is found.
                                Dim iItem As TmxShiftAddBookItem = GetItemByBookItemIdx(dItem.IDint32)
                                dItem.IsStorno = True
                                dItem.RowAction = DataExchange.TmxRowAction.Update
                                If iItem Is Nothing Then
                                    Me.Add(dItem)
                                Else
                                    iItem.IsStorno = dItem.IsStorno
                                    iItem.RowAction = dItem.RowAction
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If
            Catch ex As Exception
                retval = False
            End Try
            Return retval
        End Function

#End Region

#Region "TLV Handling"

        ''' <summary>
        ''' Layout: 4-byte tag, 4-byte length, one child-of byte, then each item's TLV bytes in list
        ''' order, with the integers in BitConverter's machine byte order. The length counts only
        ''' the item bytes, not the 9 header bytes: two items of 30 and 42 bytes give length 72 and
        ''' an 81-byte array. Failure is reported as IsOk False and Nothing.
        ''' </summary>
        <TmxInternalToTlvAttribute()> _
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
            Dim retval() As Byte
            Dim Ms As IO.MemoryStream = Nothing
            Try
                Ms = New IO.MemoryStream
                IsOk = True
                Dim length As UInt32 = 0
                ' TagID einstellen = 204800 ( = &H00032000 = &H[00][03 20][00] 
                ' Res-Byte siehe Dokumentation !!!
                ' Länge vorerst = 0 (wird später noch nachgestellt
                Ms.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                ' Placeholder: the real length is known only after the loop and is written back at
                ' offset 4.
                Ms.Write(BitConverter.GetBytes(length), 0, 4)
                Ms.WriteByte(&H8FS)     ' Child-Of-Byte in der Form [1][111] ->[8F]
                ' Jetzt die einzelnen Daten in der Collection zuordnen:
                Dim data() As Byte = Nothing
                For Each myEntry As TmxShiftAddBookItem In Me
                    data = Weltenor.Common.DataAcc.TlvHandling.TmxTlvHandler.ToTlv(myEntry, False)
                    ' Items whose conversion yields Nothing or no bytes are left out and add
                    ' nothing to the length.
                    If Not data Is Nothing Then
                        If data.Length > 0 Then
                            Ms.Write(data, 0, data.Length)
                            length = CType(length + data.Length, UInt32)
                        End If
                    End If
                Next
                ' Writing at offset 4 overwrites the placeholder without growing the stream, and
                ' ToArray returns the whole content whatever Position is.
                Ms.Position = 4
                Ms.Write(BitConverter.GetBytes(length), 0, 4)
                retval = Ms.ToArray
            Catch ex As Exception
                IsOk = False
                retval = Nothing
            Finally
                If Not Ms Is Nothing Then
                    Ms.Close()
                    Ms.Dispose()
                End If
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' Reads a record in the layout ToTlv writes and appends its items to the current contents
        ''' without clearing them first. Returns False on a wrong tag, a short stream, a failed
        ''' analysis or any other exception.
        ''' </summary>
        <TmxInternalFromTlvAttribute()> _
        Private Function FromTlv(ByVal Data() As Byte) As Boolean
            Dim retval As Boolean
            Dim Ms As IO.MemoryStream = Nothing
            Try
                Ms = New IO.MemoryStream(Data)
                Dim tmpBuffer() As Byte = {0, 0, 0, 0}
                Ms.Read(tmpBuffer, 0, 4)
                Dim tmpTagID As Integer = BitConverter.ToInt32(tmpBuffer, 0)
                ' Only the low 24 bits are compared, so the top byte of the incoming tag may hold
                ' any value.
                tmpTagID = tmpTagID And &HFFFFFF
                If Not tmpTagID = cTAGID Then Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", tmpTagID, cTAGID)
                If Ms.Read(tmpBuffer, 0, 4) < 4 Then Throw New IO.EndOfStreamException()
                Dim tmpLength As UInt32 = BitConverter.ToUInt32(tmpBuffer, 0)
                If tmpLength > 0 Then
                    ReDim tmpBuffer(CType(tmpLength, Integer) - 1)
                    ' Offset 9 skips the tag, the length and the child-of byte. A stream shorter
                    ' than the stated length raises EndOfStreamException.
                    Ms.Position = &H9
                    If Ms.Read(tmpBuffer, 0, tmpBuffer.Length) < tmpBuffer.Length Then Throw New IO.EndOfStreamException()
                End If
                ' Jetzt analysieren der InneData-Structure:
                Dim AnalyseOk As Boolean
                Dim MyTlvDataCol As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx)
                MyTlvDataCol = (New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(tmpBuffer)).AnalyseData(AnalyseOk)
                If Not AnalyseOk Then
                    Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")
                End If
                ' Only entries with tag 204544 become items; other tags are ignored. Each item
                ' goes through Add without a check of its result, so items the mode refuses are
                ' dropped silently.
                For Each mTlv As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx In MyTlvDataCol
                    Select Case mTlv.TagID
                        Case 204544
                            Dim tmpData As New TmxShiftAddBookItem
                            Weltenor.Common.DataAcc.TlvHandling.TmxTlvHandler.FromTlv(tmpBuffer, mTlv, CObj(tmpData))
                            Me.Add(tmpData)
                    End Select
                Next
                retval = True
            Catch ex As Exception
                retval = False
            Finally
                If Not Ms Is Nothing Then
                    Ms.Close()
                    Ms.Dispose()
                End If
            End Try
            Return retval
        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Applies the same mode rules as Add without changing the list, so TmxItemEdit and
        ''' TmxItemDelete can refuse an item before touching anything. For integers, x &lt; 1 here
        ''' equals not x &gt; 0 there. In an empty, unlocked OnlyOne collection any positive parent
        ''' ID fits.
        ''' </summary>
        Private Function ItemFitsToCollection(ByVal Item As TmxShiftAddBookItem) As Boolean
            Dim retval As Boolean = True
            Try
                Select Case _IsShiftColl
                    Case TmxBookItemColMode.AllItems
                        ' jeder Datensatz passt
                    Case TmxBookItemColMode.OnlyClearings
                        If Item.fkAbrID < 1 Then
                            retval = False
                            Exit Try
                        End If
                    Case TmxBookItemColMode.OnlyShifts
                        If Item.fkShiftID < 1 Then
                            retval = False
                            Exit Try
                        End If
                    Case TmxBookItemColMode.OnlyOneShift
                        If Me.Count = 0 And _ParentID < 0 Then
                            If Item.fkShiftID < 1 Then
                                retval = False
                                Exit Try
                            End If
                        Else
                            If Not (Item.fkShiftID = _ParentID) Then
                                retval = False
                                Exit Try
                            End If
                        End If
                    Case TmxBookItemColMode.OnlyOneClearing
                        If Me.Count = 0 And _ParentID < 0 Then
                            If Item.fkAbrID < 1 Then
                                retval = False
                                Exit Try
                            End If
                        Else
                            If Not (Item.fkAbrID = _ParentID) Then
                                retval = False
                                Exit Try
                            End If
                        End If
                End Select
            Catch ex As Exception
                retval = False
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' Copies every listed field from Source to Target, including IDint32, fkStornoID and
        ''' IsStorno, so callers overwrite those afterwards where the target must differ. With
        ''' WithRowDataValues False, the Data and Row metadata of Target, RowAction among them, stay
        ''' as they were. Neither ByRef argument is reassigned.
        ''' </summary>
        Private Sub SetItemData(ByRef Source As TmxShiftAddBookItem, ByRef Target As TmxShiftAddBookItem, ByVal WithRowDataValues As Boolean)
            With Target
                .AddData = Source.AddData
                .AddDataFmt = Source.AddDataFmt
                .Amount = Source.Amount
                .BasePrice = Source.BasePrice
                .BaseUnit = Source.BaseUnit
                .ChildOf = Source.ChildOf
                .ChildOfInt32 = Source.ChildOfInt32
                If WithRowDataValues Then
                    .DataComp = Source.DataComp
                    .DataProg = Source.DataProg
                    .DataTime = Source.DataTime
                    .DataUser = Source.DataUser
                    .DataUserInfo = Source.DataUserInfo
                End If
                .Date = Source.Date
                .fkAbrID = Source.fkAbrID
                .fkCashJourn = Source.fkCashJourn
                .fkDataTypeID = Source.fkDataTypeID
                .fkHlpData = Source.fkHlpData
                .fkShiftID = Source.fkShiftID
                .fkStornoID = Source.fkStornoID
                .ID = Source.ID
                .IDint32 = Source.IDint32
                .IsStorno = Source.IsStorno
                .Labelling = Source.Labelling
                .Multiplier = Source.Multiplier
                .Quantity = Source.Quantity
                .QuantityUnit = Source.QuantityUnit
                .RelationID = Source.RelationID
                If WithRowDataValues Then
                    .RowAction = Source.RowAction
                    .RowComp = Source.RowComp
                    .RowHash = Source.RowHash
                    .RowProg = Source.RowProg
                    .RowState = Source.RowState
                    .RowTime = Source.RowTime
                    .RowUser = Source.RowUser
                    .RowVersion = Source.RowVersion
                End If
                .VAT = Source.VAT
                .VatIDX = Source.VatIDX
                .VATRate = Source.VATRate
            End With

        End Sub

#End Region

#Region "Private Classes"

#End Region

#Region "Clone and Deserial"

        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip under the instance lock; the mode, the
        ''' parent lock and all items come along. Returns Nothing on failure. Unlike Deserial, it
        ''' sets no binder.
        ''' </summary>
        Public Function MyClone() As TmxShiftAddBookItemCol
            Dim retval As TmxShiftAddBookItemCol
            SyncLock _thrdObj
                Try
                    Dim myBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim memStr As New System.IO.MemoryStream()
                    myBinaryFormatter.Serialize(memStr, Me)
                    memStr.Position = 0
                    retval = myBinaryFormatter.Deserialize(memStr)
                Catch ex As Exception
                    retval = Nothing
                End Try
            End SyncLock
            Return retval
        End Function

        ''' <summary>
        ''' Same serialization as MyClone, returned as Base64 text that Deserial(String) reads back;
        ''' failure gives String.Empty.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim Retval As String
            SyncLock _thrdObj
                Try
                    Dim myBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim memStr As New System.IO.MemoryStream()
                    myBinaryFormatter.Serialize(memStr, Me)
                    memStr.Position = 0
                    Retval = System.Convert.ToBase64String(memStr.ToArray)
                Catch ex As Exception
                    Retval = String.Empty
                End Try
            End SyncLock
            Return Retval
        End Function

        ''' <summary>
        ''' Invalid Base64 or Nothing makes Convert throw, which yields Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftAddBookItemCol
            Dim retval As TmxShiftAddBookItemCol
            Try
                retval = Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                retval = Nothing
            End Try
            Return retval
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As TmxShiftAddBookItemCol
            Dim retval As TmxShiftAddBookItemCol
            Try
                retval = Deserial(New System.IO.MemoryStream(Data))
            Catch ex As Exception
                retval = Nothing
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' All overloads end here. Position is reset to 0 so a stream that was just written can be
        ''' passed directly. The binder nested in TmxAccountItem is attached before reading. Any
        ''' failure, including a stream that holds another type, returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxShiftAddBookItemCol
            Dim retval As TmxShiftAddBookItemCol
            Try
                Dim myBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                myBinaryFormatter.Binder = New TmxAccountItem.AccountBinder
                MS.Position = 0
                retval = myBinaryFormatter.Deserialize(MS)
            Catch ex As Exception
                retval = Nothing
            End Try
            Return retval
        End Function

#End Region

    End Class

End Namespace
