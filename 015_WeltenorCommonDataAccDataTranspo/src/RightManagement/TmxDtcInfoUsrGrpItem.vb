' Holds one assignment of a user to a group: a user ID, a group ID, a ClientIDx value, a short and
' a long group name, and a validity window. Each property carries a TmxHandleTlv attribute with
' its own code and binary data type, and the class attribute gives the code for the whole item.
' When one name is empty the other stands in for it, the dates are clamped to the range of their
' defaults, and the ToString overloads pick a name and can shorten it through TmxTools.StringTrim.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace RightManagement
''' <summary>User/Gruppen-Zuordnungs-Info</summary>
<TmxCodeInfo("Jan Beispiel", "15.12.2009", "0.1.0", LastChangeDesc:=""), TmxHandleTlv(&H30400, KsTlvBinDataTypes.Group2), Serializable()> Public Class TmxDtcInfoUsrGrpItem

    Private _UserID As Integer
    Private _GroupID As Integer
    Private _ClientIDx As Integer
    Private _ShortGroupName As String = String.Empty
    Private _LongGroupName As String = String.Empty
    ''' <summary>
    ''' These defaults are also the lower and upper bounds that both date setters clamp to.
    ''' </summary>
    Private _ValidFrom As Date = #1/1/2000#
    Private _ValidUpTo As Date = #1/1/2100#

    <TmxHandleTlv(&H30401, KsTlvBinDataTypes.Int32)> Public Property UserIDx() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    <TmxHandleTlv(&H30402, KsTlvBinDataTypes.Int32)> Public Property GroupID() As Integer
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Integer)
            _GroupID = Value
        End Set
    End Property

    <TmxHandleTlv(&H30407, KsTlvBinDataTypes.Int32)> Public Property ClientIDx() As Integer
        Get
            Return _ClientIDx
        End Get
        Set(ByVal Value As Integer)
            _ClientIDx = Value
        End Set
    End Property

    <TmxHandleTlv(&H30403, KsTlvBinDataTypes.StringFix32)> Public Property ShortGroupName() As String
        Get
            ' An empty short name falls back to the long name, cut by TmxTools.StringTrim to 32,
            ' the size named by the StringFix32 type above.
            If (_ShortGroupName.Length < 1) And (_LongGroupName.Length > 0) Then
                Return TmxTools.StringTrim(_LongGroupName, 32)
            End If
            Return _ShortGroupName
        End Get
        Set(ByVal Value As String)
            ' Blank or Nothing input is ignored and leaves both names unchanged. While the two
            ' names are equal, or the long one is empty, the long name follows the short one. For
            ' example, if both are "Adm", setting "Ops" makes both "Ops", but with short "Adm" and
            ' long "Administrators" only the short name changes. Setting the short then the long
            ' name gives the same pair as the reverse order.
            Dim tmpCheckValue As String = (String.Empty + Value).Trim
            If (tmpCheckValue.Length > 0) Then
                If (_ShortGroupName.Equals(_LongGroupName)) Then
                    _ShortGroupName = tmpCheckValue
                    _LongGroupName = tmpCheckValue
                End If
                If (_LongGroupName.Length < 1) Then
                    _ShortGroupName = tmpCheckValue
                    _LongGroupName = tmpCheckValue
                End If
                If (tmpCheckValue.Equals(_ShortGroupName) = False) Then _ShortGroupName = tmpCheckValue
            End If
        End Set
    End Property


    <TmxHandleTlv(&H30404, KsTlvBinDataTypes.StringFix32)> Public Property LongGroupName() As String
        Get
            If (_LongGroupName.Length < 1) And (_ShortGroupName.Length > 0) Then
                Return _ShortGroupName
            End If
            Return _LongGroupName
        End Get
        Set(ByVal Value As String)
            ' No Trim here, and the short name is not touched; Nothing becomes an empty string.
            _LongGroupName = String.Empty + Value
        End Set
    End Property

    <TmxHandleTlv(&H30405, KsTlvBinDataTypes.Date)> Public Property ValidFrom() As Date
        Get
            Return _ValidFrom
        End Get
        Set(ByVal Value As Date)
            ' Values before the lower bound are raised to it; anything later than 10 ms before the
            ' upper bound is set to the upper bound itself.
            If (Value < #1/1/2000#) Then Value = #1/1/2000#
            If (Value > #1/1/2100#.AddMilliseconds(-10)) Then Value = #1/1/2100#
            _ValidFrom = Value
        End Set
    End Property

    <TmxHandleTlv(&H30406, KsTlvBinDataTypes.Date)> Public Property ValidUpTo() As Date
        Get
            Return _ValidUpTo
        End Get
        Set(ByVal Value As Date)
            ' Same clamping as ValidFrom; neither setter compares ValidUpTo with ValidFrom.
            If (Value < #1/1/2000#) Then Value = #1/1/2000#
            If (Value > #1/1/2100#.AddMilliseconds(-10)) Then Value = #1/1/2100#
            _ValidUpTo = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Me.ShortGroupName
    End Function

    Public Overloads Function ToString(ByVal Length As Integer) As String
        ' Lengths 1 to 4 become 5, and zero or negative means the full short name; for example 3
        ' gives 5, and -2 gives the short name's own length.
        If (Length < 5) And (Length > 0) Then Length = 5
        If (Length <= 0) Then Length = 0
        If (Length = 0) Then Length = Me.ShortGroupName.Length
        Return TmxTools.StringTrim(Me.ShortGroupName, Length)
    End Function

    Public Overloads Function ToString(ByVal UseLongName As Boolean) As String
        Dim tmpResult As String = String.Empty
        If UseLongName Then
            tmpResult = Me.LongGroupName
        Else
            tmpResult = Me.ShortGroupName
        End If
        Return tmpResult
    End Function

    Public Overloads Function ToString(ByVal UseLongName As Boolean, ByVal Length As Integer) As String
        ' In the zero case the short name's length is used even when UseLongName selects the long
        ' name, and that length is then applied to the long name.
        If (Length < 5) And (Length > 0) Then Length = 5
        If (Length <= 0) Then Length = 0
        If (Length = 0) Then Length = Me.ShortGroupName.Length
        Dim tmpResult As String = String.Empty
        If UseLongName Then
            tmpResult = Me.LongGroupName
        Else
            tmpResult = Me.ShortGroupName
        End If
        Return TmxTools.StringTrim(tmpResult, Length)
    End Function

End Class
End Namespace
