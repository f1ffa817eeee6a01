' Serializable data holders for received records: QuavitoRDItemInfo carries one record's ID,
' receive date, TIM text, numeric DataType, event start and end, three sequence numbers and its
' own child list. QuavitoRDTimCar groups records under an integer ID and a string TimId in two
' separate lists, and MainDataInfo holds a single top-level list. Every list is a
' Microsoft.VisualBasic.Collection, which is 1-based and stores untyped Object items, so callers
' must cast whatever they read back.
Namespace TControling.QuavitoKdCtrl.DataTransfObj

    <Serializable()> Public Class QuavitoRDItemInfo
        Public Sub New()

        End Sub

        ''' <summary>
        ''' EventStart is not assigned here, so it keeps the Date default of 1/1/0001 00:00. The
        ''' sequence numbers stay -1 under every constructor.
        ''' </summary>
        Public Sub New(ByVal xID As Integer, ByVal xEmpfDat As Date, ByVal xTim As String, ByVal xDataType As Integer, ByVal xEvtEnd As Date)
            Me.ID = xID
            Me.EmpfDat = xEmpfDat
            Me.TIM = xTim
            Me.DataType = xDataType
            Me.EventEnd = xEvtEnd
        End Sub

        ''' <summary>
        ''' Same as the five-argument constructor, but it also sets EventStart.
        ''' </summary>
        Public Sub New(ByVal xID As Integer, ByVal xEmpfDat As Date, ByVal xTim As String, ByVal xDataType As Integer, ByVal xEvtStart As Date, ByVal xEvtEnd As Date)
            Me.ID = xID
            Me.EmpfDat = xEmpfDat
            Me.TIM = xTim
            Me.DataType = xDataType
            Me.EventStart = xEvtStart
            Me.EventEnd = xEvtEnd
        End Sub


#Region "Properties"

        Private _ID As Int32 = 0
        Public Property ID() As Integer
            Get
                Return Me._ID
            End Get
            Set(ByVal value As Integer)
                Me._ID = value
            End Set
        End Property

        Private _EmpfDat As Date
        Public Property EmpfDat() As Date
            Get
                Return Me._EmpfDat
            End Get
            Set(ByVal value As Date)
                Me._EmpfDat = value
            End Set
        End Property

        Private _TIM As System.String = String.Empty
        Public Property TIM() As System.String
            Get
                Return Me._TIM
            End Get
            Set(ByVal value As System.String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim runs, so the
                ' getter never returns Nothing; for example, "  A1 " is stored as "A1".
                Me._TIM = (String.Empty + value).Trim
            End Set
        End Property

        Private _DataType As Int32 = 0
        Public Property DataType() As Int32
            Get
                Return Me._DataType
            End Get
            Set(ByVal value As Int32)
                Me._DataType = value
            End Set
        End Property

        Private _EvtStart As Date
        Public Property EventStart() As Date
            Get
                Return Me._EvtStart
            End Get
            Set(ByVal value As Date)
                Me._EvtStart = value
            End Set
        End Property

        Private _EvtEnd As Date
        Public Property EventEnd() As Date
            Get
                Return Me._EvtEnd
            End Get
            Set(ByVal value As Date)
                Me._EvtEnd = value
            End Set
        End Property

        ''' <summary>
        ''' None of the constructors assign SeqNr1 to SeqNr3, so each stays -1 until it is set
        ''' through its property.
        ''' </summary>
        Private _SeqNr1 As Int32 = -1
        Public Property SeqNr1() As Int32
            Get
                Return Me._SeqNr1
            End Get
            Set(ByVal value As Int32)
                Me._SeqNr1 = value
            End Set
        End Property

        Private _SeqNr2 As Int32 = -1
        Public Property SeqNr2() As Int32
            Get
                Return Me._SeqNr2
            End Get
            Set(ByVal value As Int32)
                Me._SeqNr2 = value
            End Set
        End Property

        Private _SeqNr3 As Int32 = -1
        Public Property SeqNr3() As Int32
            Get
                Return Me._SeqNr3
            End Get
            Set(ByVal value As Int32)
                Me._SeqNr3 = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' The property is read-only but returns this same instance, so callers add and remove
        ''' child items on it directly and cannot replace the list.
        ''' </summary>
        Private _ChldColl As New Collection
        Public ReadOnly Property Childs() As Collection
            Get
                Return Me._ChldColl
            End Get
        End Property

        ''' <summary>
        ''' Only EventEnd appears in the text, and DataType codes other than 101, 102 and 120 return
        ''' "Unknown". For example, 5 March at 14:07 with code 102 gives "SE -&gt; 05/03 - 14:07".
        ''' The escaped "\-" is a literal dash, while "/" is replaced by the current culture's date
        ''' separator.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Me._DataType
                Case 101
                    Return "SB -> " & Me._EvtEnd.ToString("dd/MM \- HH:mm")
                Case 102
                    Return "SE -> " & Me._EvtEnd.ToString("dd/MM \- HH:mm")
                Case 120
                    Return "FHT -> " & Me._EvtEnd.ToString("dd/MM \- HH:mm")
                Case Else
                    Return "Unknown"
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Holds two independent untyped lists, ShiftData and DataUnkn, tagged by ID and TimId; nothing
    ''' here decides which list an item goes into.
    ''' </summary>
    <Serializable()> Public Class QuavitoRDTimCar

        Public Sub New()

        End Sub

        Public Sub New(ByVal xID As Integer, ByVal xTimID As String)
            Me.ID = xID
            Me.TimId = xTimID
        End Sub


        Private _DataColl As New Collection
        Public ReadOnly Property ShiftData() As Collection
            Get
                Return Me._DataColl
            End Get
        End Property

        Private _DataUnkn As New Collection
        Public ReadOnly Property DataUnkn() As Collection
            Get
                Return Me._DataUnkn
            End Get
        End Property

        Private _TimID As String = String.Empty
        Public Property TimId() As String
            Get
                Return Me._TimID
            End Get
            Set(ByVal value As String)
                ' Like TIM, Nothing is stored as "", but the value is not trimmed, so surrounding
                ' spaces are kept.
                Me._TimID = String.Empty + value
            End Set
        End Property

        Private _ID As Int32 = 0
        Public Property ID() As Int32
            Get
                Return Me._ID
            End Get
            Set(ByVal value As Int32)
                Me._ID = value
            End Set
        End Property

        ''' <summary>
        ''' Returns TimId, so list displays of these objects show that string.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _TimID
        End Function
    End Class

    ''' <summary>
    ''' Exposes one read-only list whose instance can be filled but not replaced.
    ''' </summary>
    <Serializable()> Public Class MainDataInfo

        Private _TimCol As New Collection
        Public ReadOnly Property TimColl() As Collection
            Get
                Return Me._TimCol
            End Get
        End Property

    End Class

End Namespace
