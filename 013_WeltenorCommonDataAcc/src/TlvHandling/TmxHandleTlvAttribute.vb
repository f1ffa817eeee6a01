Imports ObleZa.Common.DAP.TlvBinary
Namespace TlvHandling

''' <summary>
''' AllowMultiple is left at its default of False, so each class, field, method or property carries
''' at most one of these.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or _
                AttributeTargets.Field Or _
                AttributeTargets.Method Or _
                AttributeTargets.Property)> _
<TmxCodeInfo("Hans Beispiel", "2009-11-10", "1.0.0")> _
Public Class TmxHandleTlvAttribute
    Inherits Attribute

    ''' <summary>
    ''' These defaults apply under the two-argument constructor: no parameter name, the return value
    ''' is used, and UseTlv is off.
    ''' </summary>
    Private mIntTlvTagID As Integer, _
            mEnmTlvTypeID As KsTlvBinDataTypes, _
            mStrPName As String = String.Empty, _
            mBooRetVal As Boolean = True, _
            mBooUseTlv As Boolean = False

    ''' <summary>
    ''' Holt den Identifikations-Tag für das ablegen der Daten in einem Tlv
    ''' </summary>
    ''' <value>Der Identifikations-Tag als Integer</value>
    Public ReadOnly Property TlvTagID() As Integer
        Get
            Return mIntTlvTagID
        End Get
    End Property

    ''' <summary>
    ''' Der Datentyp, mit dem die Daten im Tlv abgelegt werden
    ''' </summary>
    ''' <value>Der Typ der Daten im Tlv<see cref="KsTlvBinDataTypes"/></value>
    Public ReadOnly Property TlvTypeID() As KsTlvBinDataTypes
        Get
            Return mEnmTlvTypeID
        End Get
    End Property

    ''' <summary>
    ''' Name des Parameters, aus oder in dem das Ergebnis abzulegen ist.
    ''' </summary>
    ''' <value>Name des Parameters, als String</value>
    Public ReadOnly Property ParamName() As String
        Get
            Return mStrPName
        End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob der Rückgabewert genutzt oder ein Parameter zur Ablage gewählt werden soll.
    ''' </summary>
    ''' <value>Boolean, wenn der Rückgabewert genutzt werden soll <em>True</em>, andernfalls <em>False</em></value>
    Public ReadOnly Property UseReturnVal() As Boolean
        Get
            Return mBooRetVal
        End Get
    End Property

    ''' <summary>
    ''' This is the only settable member, so it alone can be given as a named argument, e.g.
    ''' UseTlv:=True.
    ''' </summary>
    Public Property UseTlv() As Boolean
        Get
            Return mBooUseTlv
        End Get
        Set(ByVal Value As Boolean)
            mBooUseTlv = Value
        End Set
    End Property

    Public Sub New(ByVal TlvTag As Integer, ByVal TlvTypID As KsTlvBinDataTypes)
        mIntTlvTagID = TlvTag
        mEnmTlvTypeID = TlvTypID
    End Sub

    Public Sub New(ByVal TlvTag As Integer, ByVal TlvTypID As KsTlvBinDataTypes, ByVal ParamName As String, ByVal UseReturnVal As Boolean)
        mIntTlvTagID = TlvTag
        mEnmTlvTypeID = TlvTypID
        ' Concatenating with an empty string turns Nothing into "" before Trim, so Nothing gives
        ' "" and " id " gives "id".
        mStrPName = (String.Empty & ParamName).Trim
        mBooRetVal = UseReturnVal
    End Sub

End Class
End Namespace
