' Holds one person's accounting record: its turnover, cost, payment, total, compensation, given,
' remaining and old open amounts, its closed and edit-lock flags, its PDF fields, its shift list
' and its booking-item collection. Setters normalise strings and dates and replace Nothing
' collections with fresh empty ones, so the getters never hand back Nothing for these members.
' Copies, Base64 strings and byte arrays are made with a BinaryFormatter round trip. Every
' Deserial overload funnels into its MemoryStream variant, which reads through AccountBinder so
' that only the listed account types can be rebuilt. TmxAccountItemExt01 adds typed shift access
' and Serial methods, and TmxAccountItemList adds list-level cloning and ascending and descending
' comparers on the accounting date.
Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports Weltenor.Common.Tools
Imports Weltenor.Common.DataAcc.DataExchange

Namespace ShiftTripMovement

    <Serializable()> Public Class TmxAccountItem
        Inherits TmxDbAccBase
        Implements IComparable(Of TmxAccountItem)
        '
        Private _thrdObj As Object = New Object
        '
        Private _fkQuavariaID As Int32, _PersID As Int32, _PersName As String = String.Empty
        Private _AccDate As DateTime
        Private _UmsKmpl As Decimal, _Costs As Decimal, _Payment As Decimal, _Total As Decimal, _Compensation As Decimal
        Private _Given As Decimal, _Rest As Decimal, _OpenOld As Decimal
        Private _IsClosed As Boolean = False, _EditLock As Boolean = False
        Private _Bem As String = String.Empty
        Private _pdfDate As DateTime = #1/1/1900# : Private _pdfFile As String = String.Empty : Private _pdfState As Int32 = 0
        '
        Private _StrRowUserName As String = String.Empty

        Private _InfoShiftCount As Int32 = 0
        Private _InfoEditCount As Int32 = 0
        ''' <summary>
        ''' Starts as the Ext01 list type, so ShiftsExt01 returns a list and not Nothing on a
        ''' freshly built item.
        ''' </summary>
        Private _Shifts As TmxShiftAccountList = New TmxShiftAccountListExt01
        ''' <summary>
        ''' Built here without a parent ID. The BookItemCol setter builds its replacements with
        ''' Me.IDint32 instead.
        ''' </summary>
        Private _BookItemColl As TmxShiftAddBookItemCol = New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneClearing)
        '
        Public Overloads Property AccountingDate As Date
            Get
                Return Me._AccDate
            End Get
            Set(value As Date)
                ' Stored as returned by TmxGlobalConsts.DateConditioning, not as passed. CompareTo
                ' and both sorters compare this stored value.
                Me._AccDate = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property

        Public Overloads Property fkPersID As Int32
            Get
                Return Me._PersID
            End Get
            Set(value As Int32)
                Me._PersID = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the _fkQuavariaID field.
        ''' </summary>
        Public Overloads Property fkCashJrnID As Int32
            Get
                Return Me._fkQuavariaID
            End Get
            Set(value As Int32)
                Me._fkQuavariaID = value
            End Set
        End Property

        Public Overloads Property PersName As String
            Get
                Return Me._PersName
            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string, so this
                ' getter never returns Nothing.
                Me._PersName = String.Empty & value
            End Set
        End Property

        Public Overloads Property TotalTurnover As Decimal
            Get
                Return Me._UmsKmpl
            End Get
            Set(value As Decimal)
                Me._UmsKmpl = value
            End Set
        End Property

        Public Overloads Property Costs As Decimal
            Get
                Return Me._Costs
            End Get
            Set(value As Decimal)
                Me._Costs = value
            End Set
        End Property

        Public Overloads Property Payment As Decimal
            Get
                Return Me._Payment
            End Get
            Set(value As Decimal)
                Me._Payment = value
            End Set
        End Property

        Public Overloads Property TotalAmount As Decimal
            Get
                Return Me._Total
            End Get
            Set(value As Decimal)
                Me._Total = value
            End Set
        End Property

        Public Overloads Property Compensation As Decimal
            Get
                Return Me._Compensation
            End Get
            Set(value As Decimal)
                Me._Compensation = value
            End Set
        End Property


        Public Overloads Property GivenAmount As Decimal
            Get
                Return Me._Given
            End Get
            Set(value As Decimal)
                Me._Given = value
            End Set
        End Property


        Public Overloads Property RemainingAmount As Decimal
            Get
                Return Me._Rest
            End Get
            Set(value As Decimal)
                Me._Rest = value
            End Set
        End Property


        Public Overloads Property OpenOld As Decimal
            Get
                Return Me._OpenOld
            End Get
            Set(value As Decimal)
                Me._OpenOld = value
            End Set
        End Property

        Public Overloads Property IsClosed As Boolean
            Get
                Return Me._IsClosed
            End Get
            Set(value As Boolean)
                Me._IsClosed = value
            End Set
        End Property

        Public Overloads Property EditLock As Boolean
            Get
                Return Me._EditLock
            End Get
            Set(value As Boolean)
                Me._EditLock = value
            End Set
        End Property

        Public Overloads Property Comment As String
            Get
                Return Me._Bem
            End Get
            Set(value As String)
                ' Nothing becomes an empty string and surrounding blanks are removed, so "  note "
                ' is stored as "note".
                Me._Bem = (String.Empty & value).Trim
            End Set
        End Property

        Public Overloads Property PdfDate As Date
            Get
                Return Me._pdfDate
            End Get
            Set(value As Date)
                Me._pdfDate = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property

        Public Overloads Property PdfFile As String
            Get
                Return Me._pdfFile
            End Get
            Set(value As String)
                ' Stored as returned by TmxTools.StringTrim with 256, not as passed.
                Me._pdfFile = Common.Tools.Misc.TmxTools.StringTrim(value, 256)
            End Set
        End Property

        Public Overloads Property PdfState As Int32
            Get
                Return Me._pdfState
            End Get
            Set(value As Int32)
                Me._pdfState = value
            End Set
        End Property

        Public Overloads Property RowUserName As String
            Get
                Return Me._StrRowUserName
            End Get
            Set(value As String)
                Me._StrRowUserName = (String.Empty & value).Trim
            End Set
        End Property

        Public Overloads Property InfoShiftCount As Int32
            Get
                Return Me._InfoShiftCount
            End Get
            Set(value As Int32)
                Me._InfoShiftCount = value
            End Set
        End Property

        Public Overloads Property InfoEditCount As Int32
            Get
                Return Me._InfoEditCount
            End Get
            Set(value As Int32)
                Me._InfoEditCount = value
            End Set
        End Property

        Public Overridable Property Shifts As TmxShiftAccountList
            Get
                Return Me._Shifts
            End Get
            Set(value As TmxShiftAccountList)
                ' A Nothing value is replaced by an empty Ext01 list, which keeps ShiftsExt01 and
                ' the getter from returning Nothing.
                If value Is Nothing Then
                    Me._Shifts = New TmxShiftAccountListExt01
                Else
                    Me._Shifts = value
                End If
            End Set
        End Property

        Public Overridable Property ShiftsExt01 As TmxShiftAccountListExt01
            Get
                ' Shifts and ShiftsExt01 share the one field. If Shifts was given a plain
                ' TmxShiftAccountList, TryCast makes this getter return Nothing.
                Return TryCast(Me._Shifts, TmxShiftAccountListExt01)
            End Get
            Set(value As TmxShiftAccountListExt01)
                If value Is Nothing Then
                    Me._Shifts = New TmxShiftAccountListExt01
                Else
                    Me._Shifts = value
                End If
            End Set
        End Property

        Public Property BookItemCol As TmxShiftAddBookItemCol
            Get
                Return Me._BookItemColl
            End Get
            Set(value As TmxShiftAddBookItemCol)
                ' Nothing is replaced by an empty OnlyOneClearing collection that is already tied
                ' to this item's ID.
                If value Is Nothing Then
                    Me._BookItemColl = New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneClearing, Me.IDint32)
                ElseIf (Not value.CollectionMode = TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneClearing) _
                    Or (value.ParentID > 0) And (Not value.ParentID = Me.IDint32) Then
                    ' And binds tighter than Or here, so a collection is thrown away when its mode
                    ' is not OnlyOneClearing, or when it already has a ParentID above zero that
                    ' differs from this ID. With this ID at 9, a collection whose ParentID is 7 is
                    ' dropped, together with its items, and an empty one takes its place.
                    Me._BookItemColl = New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.OnlyOneClearing, Me.IDint32)
                Else
                    ' The collection is accepted when its mode is OnlyOneClearing and its ParentID
                    ' is 0 or already equals this ID. It is then stamped with this ID, so a
                    ' ParentID of 0 becomes 9 when this ID is 9.
                    Me._BookItemColl = value
                    Me._BookItemColl.ParentID = Me.IDint32
                End If
            End Set
        End Property


        '
        Public Overrides Function GetRowHashCode() As String
            Return String.Empty
        End Function

        Public Overrides Function HasDataChanged() As Boolean
            Return False
        End Function


        Public Function MyClone() As TmxAccountItem
            SyncLock Me._thrdObj
                Try
                    ' A serialize and deserialize round trip gives a deep copy of the fields, and
                    ' the copy keeps the runtime type of Me. A TmxAccountItemExt01 is therefore
                    ' cloned as Ext01.
                    Dim bf1 As BinaryFormatter = New BinaryFormatter
                    Dim ms1 As MemoryStream = New MemoryStream
                    bf1.Serialize(ms1, Me)
                    ms1.Position = 0
                    Return CType(bf1.Deserialize(ms1), TmxAccountItem)
                Catch ex As Exception
                    ' Any failure during the round trip yields Nothing, so callers must check the
                    ' result.
                    Return Nothing
                End Try
            End SyncLock
        End Function
        Public Function MyCloneStrB64() As String
            SyncLock Me._thrdObj
                Try
                    Dim bf1 As BinaryFormatter = New BinaryFormatter
                    Dim ms1 As MemoryStream = New MemoryStream
                    bf1.Serialize(ms1, Me)
                    ms1.Position = 0
                    ' ToArray copies the whole buffer whatever Position is set to. If
                    ' serialization fails, the result is String.Empty.
                    Return Convert.ToBase64String(ms1.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Decodes the Base64 text and hands it to the MemoryStream overload. Invalid Base64 or a
        ''' Nothing argument throws inside the Try, and the caller gets Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxAccountItem
            Try
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal Data As Byte()) As TmxAccountItem
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxAccountItem
            Try
                Dim bf1 As BinaryFormatter = New BinaryFormatter
                bf1.Binder = New AccountBinder
                ' The stream is rewound first, so a stream left at its end by a writer is still
                ' read from its beginning.
                MS.Position = 0
                ' A payload of another allowed type, such as a TmxAccountItemList, fails the CType
                ' and gives Nothing. A TmxAccountItemExt01 payload passes because it derives from
                ' TmxAccountItem.
                Return CType(bf1.Deserialize(MS), TmxAccountItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Admits only the types of an account: its shifts (TmxShiftAccountList) with their trips and booking
        ''' items. Also used by TmxShiftAccountList.Deserial, whose types are a part of these.
        ''' </summary>
        Friend NotInheritable Class AccountBinder
            Inherits System.Runtime.Serialization.SerializationBinder
            ''' <summary>
            ''' The formatter calls this for each type named in the stream, and the returned Type is
            ''' the one that gets built.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                For Each t As Type In New Type() {GetType(TmxAccountItemList), GetType(TmxAccountItem), GetType(TmxAccountItemExt01), GetType(TmxAccountItem()), _
                        GetType(TmxShiftAccountList), GetType(TmxShiftAccountListExt01), GetType(TmxShiftAccountItem), GetType(TmxShiftAccountItemExt01), _
                        GetType(TmxShiftAccountItem()), GetType(TmxShiftDiffMoneyItem), GetType(TmxTripCol), GetType(QuavitoTripItem), GetType(TmxShiftAddBookItemCol), _
                        GetType(TmxShiftAddBookItemCol.TmxBookItemColMode), GetType(TmxShiftAddBookItem), GetType(ArrayList), GetType(Object)}
                    ' Only the full type name is compared and assemblyName is ignored. An array
                    ' entry matches its name with brackets, as TmxAccountItem().FullName ends in
                    ' "[]".
                    If typeName = t.FullName Then Return t
                Next
                ' This exception leaves bf1.Deserialize, and the catch in each Deserial turns it
                ' into Nothing.
                Throw New System.Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
            End Function
        End Class

        '
        ' compare implementation
        Public Function CompareTo(ByVal other As TmxAccountItem) As Integer Implements IComparable(Of TmxAccountItem).CompareTo
            Dim returnVal As Integer
            ' Nothing counts as smaller, so a Nothing entry sorts ahead of every item.
            If other Is Nothing Then
                returnVal = 1
            Else
                ' Ascending by accounting date. With Me on day 5 and other on day 1, other is
                ' earlier, so the result is 1 and Me sorts after other.
                If (other.AccountingDate > Me.AccountingDate) Then
                    returnVal = -1
                ElseIf (other.AccountingDate = Me.AccountingDate) Then
                    returnVal = 0
                ElseIf (other.AccountingDate < Me.AccountingDate) Then
                    returnVal = 1
                End If
            End If
            Return returnVal
        End Function 'CompareTo


    End Class


    ''' <summary>
    ''' Variant of the account item whose shift list is typed as TmxShiftAccountListExt01, with
    ''' extra Serial and DeserialExt methods.
    ''' </summary>
    <Serializable()> Public Class TmxAccountItemExt01
        Inherits TmxAccountItem
        Implements IComparable(Of TmxAccountItemExt01)
        '
        Private _thrdObj As Object = New Object
        '
        Private _Shifts As TmxShiftAccountListExt01 = New TmxShiftAccountListExt01
        '
        Public Overloads Property Shifts As TmxShiftAccountListExt01
            Get
                ' Delegates to the base field through ShiftsExt01, so this property and the base
                ' Shifts property see the same list. It returns Nothing when the base holds a
                ' plain TmxShiftAccountList.
                Return MyBase.ShiftsExt01
            End Get
            Set(value As TmxShiftAccountListExt01)
                MyBase.ShiftsExt01 = value
            End Set
        End Property

        ''' <summary>
        ''' Hides the base MyClone and locks this class's own _thrdObj. It is declared to return
        ''' TmxAccountItem, but the copy is an Ext01 at run time, so callers can TryCast it.
        ''' </summary>
        Public Function MyClone() As TmxAccountItem
            SyncLock Me._thrdObj
                Try
                    Dim bf1 As BinaryFormatter = New BinaryFormatter
                    Dim ms1 As MemoryStream = New MemoryStream
                    bf1.Serialize(ms1, Me)
                    ms1.Position = 0
                    Return CType(bf1.Deserialize(ms1), TmxAccountItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        Public Function MyCloneStrB64() As String
            SyncLock Me._thrdObj
                Try
                    Dim bf1 As BinaryFormatter = New BinaryFormatter
                    Dim ms1 As MemoryStream = New MemoryStream
                    bf1.Serialize(ms1, Me)
                    ms1.Position = 0
                    Return Convert.ToBase64String(ms1.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Behaves like the base Deserial. An Ext01 payload comes back typed as TmxAccountItem.
        ''' DeserialExt is the variant that returns the Ext01 type.
        ''' </summary>
        Public Shared Shadows Function Deserial(ByVal DataB64 As String) As TmxAccountItem
            Try
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Shadows Function Deserial(ByVal Data As Byte()) As TmxAccountItem
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Shadows Function Deserial(ByVal MS As MemoryStream) As TmxAccountItem
            Try
                Dim bf1 As BinaryFormatter = New BinaryFormatter
                ' Uses the same binder as the base class, so both classes accept exactly the same
                ' set of types.
                bf1.Binder = New AccountBinder
                MS.Position = 0
                Return CType(bf1.Deserialize(MS), TmxAccountItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        '
        Public Shared Function DeserialExt(ByVal DataB64 As String) As TmxAccountItemExt01
            Try
                Return DeserialExt(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function DeserialExt(ByVal Data As Byte()) As TmxAccountItemExt01
            Try
                Return DeserialExt(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function DeserialExt(ByVal MS As MemoryStream) As TmxAccountItemExt01
            Try
                Dim bf1 As BinaryFormatter = New BinaryFormatter
                bf1.Binder = New AccountBinder
                MS.Position = 0
                ' A payload that is a plain TmxAccountItem fails this cast and yields Nothing. Use
                ' Deserial for such data.
                Return CType(bf1.Deserialize(MS), TmxAccountItemExt01)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the formatter bytes of this item. On failure it returns an empty array and not
        ''' Nothing.
        ''' </summary>
        Public Function Serial() As Byte()
            Try
                Dim bf1 As BinaryFormatter = New BinaryFormatter, MS1 As MemoryStream = New MemoryStream
                bf1.Serialize(MS1, Me)
                MS1.Position = 0
                Return MS1.ToArray()
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function
        Public Function SerialB64() As String
            ' When Serial fails, the empty array encodes to an empty string.
            Return Convert.ToBase64String(Me.Serial)
        End Function
        ''' <summary>
        ''' Writes at the stream's current position and neither rewinds nor closes the stream.
        ''' Success or failure is reported only through the Boolean result.
        ''' </summary>
        Public Function Serial(ByVal Strm As System.IO.Stream) As Boolean
            Try
                Dim bf1 As BinaryFormatter = New BinaryFormatter
                bf1.Serialize(Strm, Me)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function


        '
        Public Function CompareTo(ByVal other As TmxAccountItemExt01) As Integer Implements IComparable(Of TmxAccountItemExt01).CompareTo
            ' Same order as the base CompareTo: Nothing sorts first, then items go by ascending
            ' accounting date.
            Dim returnVal As Integer
            If other Is Nothing Then
                returnVal = 1
            Else
                If (other.AccountingDate > Me.AccountingDate) Then
                    returnVal = -1
                ElseIf (other.AccountingDate = Me.AccountingDate) Then
                    returnVal = 0
                ElseIf (other.AccountingDate < Me.AccountingDate) Then
                    returnVal = 1
                End If
            End If
            Return returnVal
        End Function


    End Class

    ''' <summary>
    ''' List of account items that adds cloning, Base64 and byte round trips, and two comparers for
    ''' sorting by accounting date.
    ''' </summary>
    <Serializable()> Public Class TmxAccountItemList
        Inherits System.Collections.Generic.List(Of TmxAccountItem)
        '
        Private Const cTAGID As Int32 = 203776
        ''' <summary>
        ''' Lock object for MyClone and MyCloneStrB64 on this list. Add, Remove and the other list
        ''' members do not take it.
        ''' </summary>
        Private _thrdObj As Object = New Object
        '
        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As TmxAccountItem
            Get
                ' An index out of range gives Nothing instead of the exception List normally
                ' throws. Callers cannot tell this apart from a stored Nothing entry.
                Try
                    Return MyBase.Item(Index)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property
        '

        Public Function MyClone() As TmxAccountItemList
            SyncLock Me._thrdObj
                Try
                    Dim bf1 As BinaryFormatter = New BinaryFormatter
                    Dim ms1 As MemoryStream = New MemoryStream
                    bf1.Serialize(ms1, Me)
                    ms1.Position = 0
                    ' Serializing the list also serializes every item in it, so the clone holds
                    ' copies of the items and not shared references.
                    Return CType(bf1.Deserialize(ms1), TmxAccountItemList)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        Public Function MyCloneStrB64() As String
            SyncLock Me._thrdObj
                Try
                    Dim bf1 As BinaryFormatter = New BinaryFormatter
                    Dim ms1 As MemoryStream = New MemoryStream
                    bf1.Serialize(ms1, Me)
                    ms1.Position = 0
                    Return Convert.ToBase64String(ms1.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxAccountItemList
            Try
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal Data As Byte()) As TmxAccountItemList
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxAccountItemList
            Try
                Dim bf1 As BinaryFormatter = New BinaryFormatter
                ' Reuses the item's binder, which lists TmxAccountItemList and the TmxAccountItem
                ' array among its allowed types.
                bf1.Binder = New TmxAccountItem.AccountBinder
                MS.Position = 0
                Return CType(bf1.Deserialize(MS), TmxAccountItemList)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Sort by accounting date (default order: ascending (result=1))
        ''' </summary>
        ''' <remarks></remarks>
        Public Class SortAsc
            Implements System.Collections.Generic.IComparer(Of TmxAccountItem)
            ''' <summary>
            ''' Nothing entries sort ahead of every item, and two Nothing entries compare as equal.
            ''' </summary>
            Public Overloads Function Compare(ByVal x As TmxAccountItem, ByVal y As TmxAccountItem) As Integer Implements System.Collections.Generic.IComparer(Of TmxAccountItem).Compare
                '
                Dim ret As Int32 = 0
                If (x Is Nothing) Then
                    If (y Is Nothing) Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    If (y Is Nothing) Then
                        ret = 1
                    Else
                        ' The date of y is compared with the date of x. With x on day 3 and y on
                        ' day 5, dt is later, so the result is -1 and x sorts first.
                        Dim dt As Date = y.AccountingDate
                        If (dt > x.AccountingDate) Then
                            ret = -1
                        ElseIf (dt = x.AccountingDate) Then
                            ret = 0
                        ElseIf (dt < x.AccountingDate) Then
                            ret = 1
                        End If
                    End If
                End If
                Return ret
            End Function
        End Class

        ''' <summary>
        ''' Same comparison as SortAsc with the sign reversed, so later accounting dates sort first.
        ''' </summary>
        Public Class SortDesc
            Implements System.Collections.Generic.IComparer(Of TmxAccountItem)
            Public Overloads Function Compare(ByVal x As TmxAccountItem, ByVal y As TmxAccountItem) As Integer Implements System.Collections.Generic.IComparer(Of TmxAccountItem).Compare
                '
                Dim ret As Int32 = 0
                If (x Is Nothing) Then
                    If (y Is Nothing) Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    If (y Is Nothing) Then
                        ret = 1
                    Else
                        Dim dt As Date = y.AccountingDate
                        If (dt > x.AccountingDate) Then
                            ret = -1
                        ElseIf (dt = x.AccountingDate) Then
                            ret = 0
                        ElseIf (dt < x.AccountingDate) Then
                            ret = 1
                        End If
                    End If
                End If
                ' The negation applies to the Nothing cases as well. With x Nothing and y set, the
                ' -1 becomes 1, so Nothing entries end up last in descending order.
                Return ret * (-1)
            End Function
        End Class

    End Class

End Namespace
