' Holds one detail-type definition as a plain data object with no behaviour of its own. The
' constructor gives defaults to every field except _ID, and each public property reads or writes
' exactly one private field. Bez is the only setter that alters its input; the others store values
' unchanged, so callers may set properties in any order.
Namespace BLA

    ''' <summary>
    ''' Definition of a detail type. It holds a name (Bez), flags for which value kinds it uses, a
    ''' validity window (NotBefore to NotAfter), and IsToEdit and Deleted markers.
    ''' </summary>
    Public Class TmxBlaSysDetails
        ''' <summary>
        ''' ID is not set by the constructor, so a new instance reports 0 until a value is assigned.
        ''' </summary>
        Private _ID As Integer

        Private _Bez As String
        Private _UseInt As Boolean
        Private _UseMoney As Boolean
        Private _UseDteS As Boolean
        Private _UseDteE As Boolean
        Private _UseStr As Boolean
        Private _UseBool As Boolean
        Private _UseBin As Boolean
        Private _VerwAb As Date
        Private _VerwBis As Date
        Private _IsToEdit As Boolean
        Private _Deleted As Boolean

        ''' <summary>
        ''' Every value-kind flag starts False, so a new definition uses no value kind until a
        ''' caller enables one.
        ''' </summary>
        Public Sub New()
            _Bez = String.Empty
            _UseInt = False
            _UseMoney = False
            _UseDteS = False
            _UseDteE = False
            _UseStr = False
            _UseBool = False
            _UseBin = False

            ' The default window runs from 1 Jan 1900 to 1 Jan 2100. A new definition therefore
            ' covers any realistic date until NotBefore or NotAfter is narrowed.
            _VerwAb = #1/1/1900#
            _VerwBis = #1/1/2100#

            _IsToEdit = False
            _Deleted = False
        End Sub

        Public Property ID As Integer
            Get
                Return _ID
            End Get
            Set(value As Integer)
                _ID = value
            End Set
        End Property

        ''' <summary>
        ''' Example: assigning "  Rent " stores "Rent", and assigning Nothing stores "".
        ''' </summary>
        Public Property Bez As String
            Get
                Return _Bez
            End Get
            Set(value As String)
                ' Nothing becomes "" and surrounding spaces are dropped, so Bez is never Nothing.
                _Bez = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Each Use flag is stored as given and is independent of the others, so any combination,
        ''' including all False, is accepted.
        ''' </summary>
        Public Property UseInt As Boolean
            Get
                Return _UseInt
            End Get
            Set(value As Boolean)
                _UseInt = value
            End Set
        End Property

        Public Property UseMoney As Boolean
            Get
                Return _UseMoney
            End Get
            Set(value As Boolean)
                _UseMoney = value
            End Set
        End Property

        Public Property UseDteS As Boolean
            Get
                Return _UseDteS
            End Get
            Set(value As Boolean)
                _UseDteS = value
            End Set
        End Property

        Public Property UseStr As Boolean
            Get
                Return _UseStr
            End Get
            Set(value As Boolean)
                _UseStr = value
            End Set
        End Property

        Public Property UseBin As Boolean
            Get
                Return _UseBin
            End Get
            Set(value As Boolean)
                _UseBin = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _VerwAb, the window start. The setter keeps the Date as passed, including any
        ''' time of day, and does not compare it with NotAfter.
        ''' </summary>
        Public Property NotBefore As Date
            Get
                Return _VerwAb
            End Get
            Set(value As Date)
                _VerwAb = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _VerwBis, the window end. Like NotBefore, it accepts any value without a check
        ''' against the other bound.
        ''' </summary>
        Public Property NotAfter As Date
            Get
                Return _VerwBis
            End Get
            Set(value As Date)
                _VerwBis = value
            End Set
        End Property

        Public Property IsToEdit As Boolean
            Get
                Return _IsToEdit
            End Get
            Set(value As Boolean)
                _IsToEdit = value
            End Set
        End Property

        ''' <summary>
        ''' Setting Deleted only changes this flag; nothing in this class removes or hides the
        ''' instance.
        ''' </summary>
        Public Property Deleted As Boolean
            Get
                Return _Deleted
            End Get
            Set(value As Boolean)
                _Deleted = value
            End Set
        End Property

    End Class

End Namespace
