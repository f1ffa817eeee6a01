' Keeps the date details of one shift item (a conditioned date, a slice index, weekday and month
' numbers, a holiday flag) and the slice width in minutes that the slice index is checked against.
' Width and lock are fixed through the constructors, and the Slice setter reads the current width,
' so the width must be in place before a slice is assigned. Copies and text transport go through
' binary serialization: MyCloneStrB64 produces Base64 text that the Deserial overloads turn back
' into an item. Each Deserial overload ends in the stream overload, which lets only this type and
' System.Object through.
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace ShiftTripMovement

#Region " class definitions "

    ''' <summary>
    ''' Holds the date information of a shift item.
    ''' </summary>
    <Serializable(), TmxHandleTlv(204288, KsTlvBinDataTypes.CstlvTC_ObjClass)> _
    <TmxCodeInfo("John Sample", "2010-09-13", "0.2.0", LastChangeDesc:="")> Public Class TmxShiftDateItem
        ''' <summary>
        ''' Private lock object that the cloning methods synchronize on; the property setters never
        ''' take it.
        ''' </summary>
        Private _thrdObj As New Object   '--- threaading 
        Private _Date As Date
        Private _Slice As Integer
        Private _DayNr As Integer

        Private _Month As Integer
        Private _IsHoliday As Boolean

        ''' <summary>
        ''' Default width used by the parameterless and Boolean constructors; it is also the divisor
        ''' that bounds Slice.
        ''' </summary>
        Private _SliceWidth As Integer = 15
        ''' <summary>
        ''' Only the constructors set this; once it is True the SliceWidth setter ignores every
        ''' assignment.
        ''' </summary>
        Private _LockWidth As Boolean = False

#Region " constructor "
        Public Sub New()
        End Sub

        Public Sub New(ByVal xSliceWidth As Integer)
            ' Goes through the SliceWidth setter, so the value is rounded up to an allowed width,
            ' e.g. 7 becomes 10.
            SliceWidth = xSliceWidth
        End Sub

        Public Sub New(ByVal xLockWidth As Boolean)
            ' Assigns the field directly, so an item locked this way keeps the default width of
            ' 15.
            _LockWidth = xLockWidth
        End Sub

        Public Sub New(ByVal xSliceWidth As Integer, ByVal xLockWidth As Boolean)
            ' The width must be assigned before the lock, because the setter does nothing once
            ' _LockWidth is True; in the reverse order the width would stay 15.
            SliceWidth = xSliceWidth
            _LockWidth = xLockWidth
        End Sub
#End Region

        Public Property [Date]() As Date
            Set(ByVal value As Date)
                ' The stored value is the result of DateConditioning, so reading Date back may not
                ' return exactly what was assigned.
                _Date = TmxGlobalConsts.DateConditioning(value)
            End Set
            Get
                Return _Date
            End Get
        End Property

        Public Property Slice() As Integer
            Set(ByVal value As Integer)
                ' Valid slices run from 1 to MinPerDay \ _SliceWidth (integer division) using the
                ' width at the time of assignment; zero, negatives and larger values all become
                ' -1, and a later width change does not recheck the stored slice.
                Select Case value
                    Case Is < 0
                        _Slice = -1

                    Case 1 To TmxGlobalConsts.MinPerDay \ _SliceWidth
                        _Slice = value

                    Case Else
                        _Slice = -1

                End Select
            End Set
            Get
                Return _Slice
            End Get
        End Property

        Public Property DayNr() As Integer
            Set(ByVal value As Integer)
                ' Only 1 to 7 is kept; any other value is stored as 0.
                Select Case value
                    Case 1 To 7
                        _DayNr = value

                    Case Else
                        _DayNr = 0

                End Select
            End Set
            Get
                Return _DayNr
            End Get
        End Property

        Public Property MonthNr() As Integer
            Set(ByVal value As Integer)
                ' Only 1 to 12 is kept; any other value is stored as 0.
                Select Case value
                    Case 1 To 12
                        _Month = value

                    Case Else
                        _Month = 0

                End Select
            End Set
            Get
                Return _Month
            End Get
        End Property

        Public Property IsHoliday() As Boolean
            Set(ByVal value As Boolean)
                _IsHoliday = value
            End Set
            Get
                Return _IsHoliday
            End Get
        End Property

        ''' <summary>
        ''' Set and Get for the length of a slice in minutes.
        ''' The length has following constraints:
        ''' 1 - 5 minutes -> kept as given
        ''' 6 - 10 -> 10
        ''' 11 - 15 -> 15
        ''' 16 - 30 -> 30
        ''' 31 - 60 -> 60
        ''' 61 - 120 -> 120
        ''' 121 - 240 -> 240
        ''' 241 - 360 -> 360
        ''' 361 - 480 -> 480
        ''' 481 - 720 -> 720
        ''' all other values -> 15
        ''' Nothing is changed while the width is locked.
        ''' </summary>
        Public Property SliceWidth() As Integer
            Set(ByVal value As Integer)
                If Not _LockWidth Then
                    ' Each range rounds up to its upper bound, e.g. 45 falls in 31 To 60 and
                    ' becomes 60; zero, negatives and anything above 720 become 15.
                    Select Case value
                        Case 1 To 5
                            _SliceWidth = value
                        Case 6 To 10
                            _SliceWidth = 10
                        Case 11 To 15
                            _SliceWidth = 15
                        Case 16 To 30
                            _SliceWidth = 30
                        Case 31 To 60
                            _SliceWidth = 60
                        Case 61 To 120
                            _SliceWidth = 120
                        Case 121 To 240
                            _SliceWidth = 240
                        Case 241 To 360
                            _SliceWidth = 360
                        Case 361 To 480
                            _SliceWidth = 480
                        Case 481 To 720
                            _SliceWidth = 720
                        Case Else
                            _SliceWidth = 15
                    End Select
                End If
            End Set
            Get
                Return _SliceWidth
            End Get
        End Property

        ''' <summary>
        ''' There is no setter, so the lock chosen at construction cannot be changed later.
        ''' </summary>
        Public ReadOnly Property LockWidth() As Boolean
            Get
                Return _LockWidth
            End Get
        End Property

#Region " cloning "

        Public Function MyClone() As TmxShiftDateItem
            ' The lock keeps concurrent clones of the same instance from overlapping, but setters
            ' running on other threads are not held off.
            SyncLock _thrdObj
                Try
                    Dim bf As New Binary.BinaryFormatter  '--- Serialization/deserialization
                    Dim ms As New IO.MemoryStream

                    ' Serialization writes all private fields, including _SliceWidth and
                    ' _LockWidth, so the copy keeps the width and the lock state.
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Return CType(bf.Deserialize(ms), TmxShiftDateItem)

                Catch ex As Exception
                    ' Any serialization failure returns Nothing, so callers must check the result.
                    Return Nothing

                End Try
            End SyncLock
        End Function

        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bf As New Binary.BinaryFormatter  '--- Serialization/deserialization
                    Dim ms As New IO.MemoryStream

                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    ' ToArray returns the whole buffer whatever the position; the resulting text
                    ' is what Deserial(String) accepts.
                    Return Convert.ToBase64String(ms.ToArray)

                Catch ex As Exception
                    ' On failure the result is an empty string rather than Nothing.
                    Return String.Empty

                End Try
            End SyncLock
        End Function

        Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftDateItem
            Try
                ' Invalid Base64 or a Nothing string throws inside the Try, so the caller receives
                ' Nothing.
                Return TmxShiftDateItem.Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Public Shared Function Deserial(ByVal Data As Byte()) As TmxShiftDateItem
            Try
                ' A Nothing array makes the MemoryStream constructor throw, which is caught and
                ' returns Nothing.
                Return TmxShiftDateItem.Deserial(New System.IO.MemoryStream(Data))

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxShiftDateItem
            Try
                Dim bf As New Binary.BinaryFormatter  '--- Serialization/deserialization
                ' The binder is consulted for the type names found in the stream, and any name it
                ' rejects stops deserialization.
                bf.Binder = New ShiftDateItemBinder   '--- only the expected types may be read

                ' Rewinding lets a stream that was just written be passed in directly; reading
                ' always starts at the first byte.
                MS.Position = 0
                Return CType(bf.Deserialize(MS), TmxShiftDateItem)

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Private NotInheritable Class ShiftDateItemBinder
            Inherits SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                ' Only the full type name is compared and assemblyName is ignored; System.Object
                ' is admitted because the _thrdObj field holds a plain Object.
                If typeName = GetType(TmxShiftDateItem).FullName Then Return GetType(TmxShiftDateItem)
                If typeName = GetType(Object).FullName Then Return GetType(Object)
                ' The thrown exception aborts Deserialize and is turned into Nothing by the
                ' caller's Catch.
                Throw New SerializationException("Unexpected type: " & typeName)
            End Function
        End Class
#End Region

    End Class

#End Region

End Namespace
