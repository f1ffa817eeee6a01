' Describes one shift: a TimTP text and number, a shift ID, start and end times and two server ID
' strings for the start and the end. The class maps to TLV container &H10107, with its properties
' tagged &H10001 to &H10007. Dates are clamped into the range DATEMIN to DATEMAX and strings are
' made non-null and trimmed, so a fresh instance spans the full allowed range with empty IDs.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.TlvHandling
Namespace Server.DataClasses
<QuavitoCodeInfo("Jan Beispiel", "10.03.2010", "0.1.0", LastChangeDesc:="")> _
<QuavitoHandleTlv(&H10107, KsTlvBinDataTypes.Container)> _
<System.Serializable()> _
Public Class QuavitoSvrTmpShiftInfo

    ''' <summary>
    ''' Bounds for both date properties; the start field begins at the lower bound and the end field
    ''' at the upper, so an unset shift covers the whole range.
    ''' </summary>
    Private Const DATEMAX As Date = #1/1/2100#
    Private Const DATEMIN As Date = #1/1/1900#

    Private _TimTP As String = String.Empty
    Private _TimTpNr As Integer = 0
    Private _ShiftID As String = String.Empty
    Private _ShiftStart As Date = DATEMIN
    Private _ShiftEnd As Date = DATEMAX
    Private _StartServerID As String = String.Empty
    Private _EndServerID As String = String.Empty

    <QuavitoHandleTlv(&H10001, KsTlvBinDataTypes.String)> _
    Public Property TimTP() As String
        Get
            Return _TimTP
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string before trimming, as in every String setter of this
            ' class.
            _TimTP = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10002, KsTlvBinDataTypes.Int32)> _
    Public Property TimTpNr() As Integer
        Get
            Return _TimTpNr
        End Get
        Set(ByVal Value As Integer)
            ' Stored as given, with no range check.
            _TimTpNr = Value
        End Set
    End Property


    <QuavitoHandleTlv(&H10003, KsTlvBinDataTypes.String)> _
    Public Property ShiftID() As String
        Get
            Return _ShiftID
        End Get
        Set(ByVal Value As String)
            _ShiftID = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10004, KsTlvBinDataTypes.[DateTime])> _
    Public Property ShiftStart() As Date
        Get
            Return _ShiftStart
        End Get
        Set(ByVal Value As Date)
            ' Select Case True runs the first case whose condition holds: a value below DATEMIN is
            ' raised to DATEMIN, one above DATEMAX is lowered to DATEMAX, and anything in range is
            ' stored unchanged.
            Select Case True
                Case Value < DATEMIN
                    Value = DATEMIN
                Case Value > DATEMAX
                    Value = DATEMAX
            End Select

            _ShiftStart = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10005, KsTlvBinDataTypes.[DateTime])> _
    Public Property ShiftEnd() As Date
        Get
            Return _ShiftEnd
        End Get
        Set(ByVal Value As Date)
            ' Clamped the same way as ShiftStart but on its own; neither setter compares the start
            ' with the end.
            Select Case True
                Case Value < DATEMIN
                    Value = DATEMIN
                Case Value > DATEMAX
                    Value = DATEMAX
            End Select
            _ShiftEnd = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10006, KsTlvBinDataTypes.String)> _
    Public Property StartServerID() As String
        Get
            Return _StartServerID
        End Get
        Set(ByVal Value As String)
            _StartServerID = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10007, KsTlvBinDataTypes.String)> _
    Public Property EndServerID() As String
        Get
            Return _EndServerID
        End Get
        Set(ByVal Value As String)
            _EndServerID = ("" & Value).Trim
        End Set
    End Property
End Class
End Namespace
