' Holds one user's assignment of a named right: grant and deny flags plus a validity window. The
' class and each persisted property carry a TmxHandleTlv code, the group &H30100 with members
' &H30101 to &H30106, and a data type. Every constructor assigns through the properties, so the
' name trimming and date clamping in the setters also apply to constructed items.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace RightManagement
''' <summary>User/Gruppen-Rechte-Zuordnungs-Info</summary>
<TmxCodeInfo("Jan Beispiel", "15.12.2009", "0.1.0", LastChangeDesc:=""), TmxHandleTlv(&H30100, KsTlvBinDataTypes.Group2), Serializable()> Public Class TmxDtcInfoUsrRightItem

    Private _UserIDx As Integer
    Private _RightName As String = String.Empty
    ''' <summary>
    ''' With these defaults, a new item grants nothing and denies the right until the flags are set.
    ''' </summary>
    Private _RightGranted As Boolean = False
    Private _RightDenied As Boolean = True
    ''' <summary>
    ''' The default window matches the clamp bounds used in the setters, so an item whose dates are
    ''' never set is valid across the whole permitted range.
    ''' </summary>
    Private _ValidFrom As Date = #1/1/2000#
    Private _ValidUpTo As Date = #1/1/2100#

    Public Sub New()
        'leer
    End Sub

    Public Sub New(ByVal xUserID As Integer, ByVal xRightName As String)
        Me.RightName = xRightName
        Me.UserIDx = xUserID
    End Sub

    Public Sub New(ByVal xUserID As Integer, ByVal xRightName As String, ByVal xGranted As Boolean, ByVal xDenied As Boolean)
        ' This overload leaves ValidFrom and ValidUpTo at their field defaults.
        Me.Denied = xDenied
        Me.Granted = xGranted
        Me.RightName = xRightName
        Me.UserIDx = xUserID
    End Sub

    Public Sub New(ByVal xUserID As Integer, ByVal xRightName As String, ByVal xGranted As Boolean, ByVal xDenied As Boolean, _
                   ByVal xValidFrom As Date, ByVal xValidUpTo As Date)
        Me.Denied = xDenied
        Me.Granted = xGranted
        Me.RightName = xRightName
        Me.UserIDx = xUserID
        ' Reversed bounds are swapped before clamping. For example, From 2021-06-01 and UpTo
        ' 2020-01-01 become From 2020-01-01 and UpTo 2021-06-01. The property setters on their own
        ' never swap.
        If (xValidFrom > xValidUpTo) Then
            Dim tmpDate As Date = xValidFrom
            xValidFrom = xValidUpTo
            xValidUpTo = tmpDate
        End If
        ' After the swap, each setter clamps on its own. If both inputs lie beyond the upper
        ' bound, both ends collapse to the same instant and the window has zero length.
        Me.ValidFrom = xValidFrom
        Me.ValidUpTo = xValidUpTo
    End Sub

    ''' <summary>
    ''' No validation is done here: zero and negative IDs are stored unchanged.
    ''' </summary>
    <TmxHandleTlv(&H30101, KsTlvBinDataTypes.Int32)> Public Property UserIDx() As Integer
        Get
            Return _UserIDx
        End Get
        Set(ByVal Value As Integer)
            _UserIDx = Value
        End Set
    End Property

    <TmxHandleTlv(&H30102, KsTlvBinDataTypes.StringFix32)> Public Property RightName() As String
        Get
            Return _RightName
        End Get
        Set(ByVal Value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the field is never Nothing. For example, "  Admin " is stored as "Admin".
            _RightName = (String.Empty + Value).Trim
        End Set
    End Property

    <TmxHandleTlv(&H30103, KsTlvBinDataTypes.RecBool)> Public Property Granted() As Boolean
        Get
            Return _RightGranted
        End Get
        Set(ByVal Value As Boolean)
            _RightGranted = Value
        End Set
    End Property

    ''' <summary>
    ''' Denied is independent of Granted. Both flags may be True at once, and this class does not
    ''' decide which one wins.
    ''' </summary>
    <TmxHandleTlv(&H30104, KsTlvBinDataTypes.RecBool)> Public Property Denied() As Boolean
        Get
            Return _RightDenied
        End Get
        Set(ByVal Value As Boolean)
            _RightDenied = Value
        End Set
    End Property

    <TmxHandleTlv(&H30105, KsTlvBinDataTypes.Date)> Public Property ValidFrom() As Date
        Get
            Return _ValidFrom
        End Get
        Set(ByVal Value As Date)
            ' Clamps to the range 2000-01-01 to 2100-01-01. Anything later than 10 ms before the
            ' upper bound snaps to exactly 2100-01-01, e.g. 2150-03-01 becomes 2100-01-01.
            If (Value < #1/1/2000#) Then Value = #1/1/2000#
            If (Value > #1/1/2100#.AddMilliseconds(-10)) Then Value = #1/1/2100#
            _ValidFrom = Value
        End Set
    End Property

    <TmxHandleTlv(&H30106, KsTlvBinDataTypes.Date)> Public Property ValidUpTo() As Date
        Get
            Return _ValidUpTo
        End Get
        Set(ByVal Value As Date)
            If (Value < #1/1/2000#) Then Value = #1/1/2000#
            ' Neither setter compares ValidUpTo with ValidFrom, so setting them one at a time can
            ' leave ValidUpTo earlier than ValidFrom.
            If (Value > #1/1/2100#.AddMilliseconds(-10)) Then Value = #1/1/2100#
            _ValidUpTo = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' For example, "Admin[G: True], [D: False]".
        Return (RightName & "[G: " & Granted.ToString & "], [D: " & Denied.ToString & "]")
    End Function

End Class
End Namespace
