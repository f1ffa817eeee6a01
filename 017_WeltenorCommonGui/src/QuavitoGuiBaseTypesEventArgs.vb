''' <summary>
''' Defines event-argument classes that carry data from GUI controls to their event handlers.
''' QuavitoGuiCommonEventArgs is the general carrier, holding a text event name, a
''' QuavitoGuiCommonEventTypes value, an arbitrary payload, an Abbort flag and a mouse button, and
''' its constructor overloads fill any subset of these. The other classes each fit one kind of
''' control: scroll values, navigation mark indices, list row and column, list header sort mode,
''' main selection, and tab expansion. Most fields are fixed at construction. EventData, Abbort and
''' both list header properties have setters, so a handler can write to the instance it receives.
''' Only the first class is marked Serializable.
''' </summary>
<System.Serializable()> _
Public Class QuavitoGuiCommonEventArgs
    Inherits System.EventArgs

#Region " Private Data "

    ''' <summary>
    ''' Stays empty unless a constructor with a string is used. Every constructor trims the string
    ''' before storing it.
    ''' </summary>
    Private _EventType As String = String.Empty
    Private _EventData As Object = Nothing
    Private _Abbort As Boolean = False
    ''' <summary>
    ''' Stays Normal unless the caller passes a QuavitoGuiCommonEventTypes value.
    ''' </summary>
    Private _CmnEvtType As QuavitoGuiCommonEventTypes = QuavitoGuiCommonEventTypes.Normal
    ''' <summary>
    ''' Stays None unless one of the overloads that take a MouseButtons argument is used.
    ''' </summary>
    Private _MouseBtn As System.Windows.Forms.MouseButtons = System.Windows.Forms.MouseButtons.None

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Leaves every field at its default: empty type, no data, Abbort False, Normal, no mouse
    ''' button.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' no more to construct
        Return
    End Sub
    Public Sub New(ByVal xCmnEvtType As QuavitoGuiCommonEventTypes)
        MyBase.New()
        _CmnEvtType = xCmnEvtType
        Return
    End Sub
    ''' <summary>
    ''' Concatenating with String.Empty turns a Nothing argument into an empty string, so Trim
    ''' cannot fail on it. For example, "  Click " is stored as "Click".
    ''' </summary>
    Public Sub New(ByVal xEventType As String)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        Return
    End Sub
    ''' <summary>
    ''' VB picks the most specific overload. A String argument binds to the String overload and a
    ''' Boolean binds to the Boolean overload, so a string or boolean payload reaches this overload
    ''' only if it is typed as Object.
    ''' </summary>
    Public Sub New(ByVal xEventData As Object)
        MyBase.New()
        _EventData = xEventData
        Return
    End Sub
    Public Sub New(ByVal xAbbort As Boolean)
        MyBase.New()
        _Abbort = xAbbort
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal xAbbort As Boolean)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _Abbort = xAbbort
        Return
    End Sub
    Public Sub New(ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, ByVal xEventData As Object)
        MyBase.New()
        _EventData = xEventData
        _CmnEvtType = xCmnEvtType
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal xEventData As Object)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _EventData = xEventData
        Return
    End Sub
    ''' <summary>
    ''' Sets the name, kind and payload, and leaves Abbort False and the mouse button None.
    ''' </summary>
    Public Sub New(ByVal xEventType As String, ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, ByVal xEventData As Object)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _EventData = xEventData
        _CmnEvtType = xCmnEvtType
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, _
                   ByVal xEventData As Object, ByVal xAbbort As Boolean)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _EventData = xEventData
        _Abbort = xAbbort
        _CmnEvtType = xCmnEvtType
        Return
    End Sub

    ''' <summary>
    ''' The other overloads below repeat the ones above, each with a mouse button added.
    ''' </summary>
    Public Sub New(ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, _
                   ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _CmnEvtType = xCmnEvtType
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xEventData As Object, ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventData = xEventData
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xAbbort As Boolean, ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _Abbort = xAbbort
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal xAbbort As Boolean, _
                   ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _Abbort = xAbbort
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, ByVal xEventData As Object, _
                   ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventData = xEventData
        _CmnEvtType = xCmnEvtType
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal xEventData As Object, _
                   ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _EventData = xEventData
        _MouseBtn = MouseButton
        Return
    End Sub
    Public Sub New(ByVal xEventType As String, ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, _
                   ByVal xEventData As Object, ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _EventData = xEventData
        _CmnEvtType = xCmnEvtType
        _MouseBtn = MouseButton
        Return
    End Sub
    ''' <summary>
    ''' This is the only overload that sets all five fields at once.
    ''' </summary>
    Public Sub New(ByVal xEventType As String, ByVal xCmnEvtType As QuavitoGuiCommonEventTypes, _
                   ByVal xEventData As Object, ByVal xAbbort As Boolean, _
                   ByVal MouseButton As System.Windows.Forms.MouseButtons)
        MyBase.New()
        _EventType = (String.Empty & xEventType).Trim
        _EventData = xEventData
        _Abbort = xAbbort
        _CmnEvtType = xCmnEvtType
        _MouseBtn = MouseButton
        Return
    End Sub

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Has no setter, so a handler can read the name but never change it.
    ''' </summary>
    Public ReadOnly Property EventType() As String
        Get
            Return _EventType
        End Get
    End Property

    Public ReadOnly Property CommonGuiEventType() As QuavitoGuiCommonEventTypes
        Get
            Return _CmnEvtType
        End Get
    End Property

    ''' <summary>
    ''' Writable, so a handler may replace the payload on the shared instance.
    ''' </summary>
    Public Property EventData() As Object
        Get
            Return _EventData
        End Get
        Set(ByVal value As Object)
            _EventData = value
        End Set
    End Property

    ''' <summary>
    ''' Writable, and False unless set by a constructor or a handler.
    ''' </summary>
    Public Property Abbort() As Boolean
        Get
            Return _Abbort
        End Get
        Set(ByVal value As Boolean)
            _Abbort = value
        End Set
    End Property

    Public ReadOnly Property MouseButton() As System.Windows.Forms.MouseButtons
        Get
            Return _MouseBtn
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Carries a scroll position change. Both values are stored exactly as passed, with no range check.
''' </summary>
Public Class quavitoCcScrollBarEventArgs
    Inherits System.EventArgs

#Region " Private Data "

    Private _Value As Integer
    Private _OldValue As Integer

#End Region

    Public Sub New(ByVal xVal As Integer, ByVal xOldVal As Integer)
        MyBase.New()
        _Value = xVal
        _OldValue = xOldVal
        Return
    End Sub

#Region " Public properties "

    Public ReadOnly Property Value() As Integer
        Get
            Return _Value
        End Get
    End Property
    Public ReadOnly Property OldValue() As Integer
        Get
            Return _OldValue
        End Get
    End Property

#End Region

End Class

Public Class QuavitoCcNavMarkEventArgs
    Inherits System.EventArgs

#Region " Private Data "

    Private _OldIdx As Integer = -1
    Private _NewIdx As Integer = -1

#End Region

    ''' <summary>
    ''' Any negative index becomes -1, so -1 is the only negative value either property returns. For
    ''' example, Old = -5 and New = 3 give OldIDX = -1 and NewIdx = 3.
    ''' </summary>
    Public Sub New(ByVal Old As Integer, ByVal [New] As Integer)
        MyBase.New()
        If (Old < 0) Then _OldIdx = -1 Else _OldIdx = Old
        If ([New] < 0) Then _NewIdx = -1 Else _NewIdx = [New]
    End Sub

#Region " Public properties "

    Public ReadOnly Property OldIDX() As Integer
        Get
            Return _OldIdx
        End Get
    End Property
    Public ReadOnly Property NewIdx() As Integer
        Get
            Return _NewIdx
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Pairs a list row with a column. Both references are stored as given and may be Nothing.
''' </summary>
Public Class QuavitoCcListEventArgs
    Inherits System.EventArgs

#Region " Private Data "

    Private _Row As QuavitoCcListRow

    Private _SelColum As QuavitoCcListColumn

#End Region

    Public Sub New(ByVal Row As QuavitoCcListRow, ByVal Column As QuavitoCcListColumn)
        MyBase.New()
        _Row = Row
        _SelColum = Column
    End Sub

#Region " Public properties "

    Public ReadOnly Property Column() As QuavitoCcListColumn
        Get
            Return Me._SelColum
        End Get
    End Property

    Public ReadOnly Property Row() As QuavitoCcListRow
        Get
            Return Me._Row
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Reports a list header action on a column. Both properties can be changed by a handler after
''' construction.
''' </summary>
Public Class QuavitoCcListHdrEventArgs
    Inherits System.EventArgs

#Region " Private Data "

    Private _SelColum As QuavitoCcListColumn

    ''' <summary>
    ''' Stays SortDisabled when the single-argument constructor is used.
    ''' </summary>
    Private _SortMode As QuavitoCcListSortMode = QuavitoCcListSortMode.SortDisabled

#End Region

#Region " Construcutors "

    ''' <summary>
    ''' The constructors are Friend, so only code in the same assembly can create these arguments.
    ''' </summary>
    Friend Sub New(ByVal Column As QuavitoCcListColumn)
        MyBase.New()
        _SelColum = Column
        Return
    End Sub

    Friend Sub New(ByVal Column As QuavitoCcListColumn, ByVal SortMode As QuavitoCcListSortMode)
        MyBase.New()
        _SelColum = Column
        _SortMode = SortMode
        Return
    End Sub

#End Region

#Region " Public properties "

    Public Property Column() As QuavitoCcListColumn
        Get
            Return Me._SelColum
        End Get
        Set(ByVal Value As QuavitoCcListColumn)
            _SelColum = Value
        End Set
    End Property

    Public Property SortMode() As QuavitoCcListSortMode
        Get
            Return Me._SortMode
        End Get
        Set(ByVal Value As QuavitoCcListSortMode)
            _SortMode = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Carries a selection id and an optional function name.
''' </summary>
Public Class QuavitoMainSelectEventArgs
    Inherits System.EventArgs

#Region " Private data "

    Private _SelID As Integer = -1
    Private _SelFctn As String = String.Empty

#End Region

#Region " Constructors/Destructors "

    ''' <summary>
    ''' Ids below -1 are raised to -1, while -1 and higher pass through. For example, -7 becomes -1
    ''' and 0 stays 0.
    ''' </summary>
    Public Sub New(ByVal xSelID As Integer)
        MyBase.New()
        _SelID = xSelID
        If (_SelID < -1) Then _SelID = -1
    End Sub
    Public Sub New(ByVal xSelID As Integer, ByVal xSelFct As String)
        MyBase.New()
        _SelID = xSelID
        If (_SelID < -1) Then _SelID = -1
        ' Concatenating with String.Empty makes a Nothing name empty before Trim, so surrounding
        ' spaces are removed and Nothing is stored as an empty string.
        _SelFctn = (String.Empty & xSelFct).Trim
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property SelID() As Integer
        Get
            Return _SelID
        End Get
    End Property
    Public ReadOnly Property SelFctn() As String
        Get
            Return _SelFctn
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Reports a tab together with the expansion state passed by the caller. Both values are fixed once
''' constructed.
''' </summary>
Public Class QuavitoCcTabEventArgs
    Inherits System.EventArgs

#Region " Private Data "

    Private _Tab As ucQuavitoTabH
    Private _Expanded As Boolean

#End Region

#Region " Constructors/Destructors "

    Public Sub New(ByVal xTab As ucQuavitoTabH, ByVal Expanded As Boolean)
        MyBase.New()
        _Tab = xTab
        _Expanded = Expanded
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property Tab() As ucQuavitoTabH
        Get
            Return _Tab
        End Get
    End Property

    Public ReadOnly Property Expanded() As Boolean
        Get
            Return _Expanded
        End Get
    End Property

#End Region

End Class
