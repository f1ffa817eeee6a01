' Records one server request for traffic logging, implementing the five abstract members of
' QuavitoSvrLogBase and adding client, session, user, payload, URI and result details. Several
' setters normalise input: strings become non-null and trimmed, Duration and SessIDCnt are floored
' at zero and RetCode at -1. Field initialisers bypass those setters, so an untouched record
' starts with Date at its creation time and with Duration and RetCode at -1. A setter can store -1
' for RetCode but never for Duration.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.TlvHandling
Namespace Server.DataClasses
''' <summary>
''' Traffic record for one request, sent as container &amp;H10109; tags &amp;H10001 to &amp;H10005
''' carry the five properties required by QuavitoSvrLogBase.
''' </summary>
<QuavitoCodeInfo("Jan Beispiel", "10.03.2010", "0.1.1", LastChangeDesc:="Tags angegleichen.")> _
<System.Serializable()> _
<QuavitoHandleTlv(&H10109, KsTlvBinDataTypes.Container)> _
Public Class QuavitoSvrTraficLog
    Inherits QuavitoSvrLogBase

    ''' <summary>
    ''' Now() runs when the instance is created, so Date defaults to the local creation time until
    ''' it is assigned.
    ''' </summary>
    Private _Date As Date = Now()
    ''' <summary>
    ''' Fields declared with Dim inside a class are Private, the same access as _Date above.
    ''' </summary>
    Dim _SvrIp As String = String.Empty
    Dim _Port As Integer = 0
    Dim _SvrTypeName As String = String.Empty
    Dim _ClntIp As String = String.Empty
    Dim _SessID As String = String.Empty
    Dim _SessIDCnt As Integer = 0
    Dim _RefTo As Integer = 0
    Dim _UserID As String = String.Empty
    Dim _DataB64 As String = String.Empty
    Dim _Function As String = String.Empty
    Dim _URI As String = String.Empty
    Dim _RetCode As Integer = -1
    Dim _RetMsg As String = String.Empty
    Dim _ClientAgent As String = String.Empty
    ''' <summary>
    ''' A -1 here can only come from this initialiser, because the Duration setter raises negatives
    ''' to 0; so -1 means the property was never set, while 0 may be a real zero or a clamped
    ''' negative.
    ''' </summary>
    Dim _Duration As Integer = -1

    <QuavitoHandleTlv(&H10001, KsTlvBinDataTypes.[DateTime])> _
    Public Overrides Property [Date]() As Date
        Get
            Return _Date
        End Get
        Set(ByVal Value As Date)
            _Date = Value
        End Set
    End Property


    ''' <summary>
    ''' ServerIP, ClientIP, DataB64 and URI are tagged LongString, while the other text properties
    ''' use String.
    ''' </summary>
    <QuavitoHandleTlv(&H10002, KsTlvBinDataTypes.LongString)> _
    Public Overrides Property ServerIP() As String
        Get
            Return _SvrIp
        End Get
        Set(ByVal Value As String)
            _SvrIp = ("" & Value).Trim()
        End Set
    End Property

    <QuavitoHandleTlv(&H10003, KsTlvBinDataTypes.Int32)> _
    Public Overrides Property SvrPort() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal Value As Integer)
            _Port = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10004, KsTlvBinDataTypes.String)> _
    Public Overrides Property SvrTypeName() As String
        Get
            Return _SvrTypeName
        End Get
        Set(ByVal Value As String)
            _SvrTypeName = ("" & Value).Trim()
        End Set
    End Property

    <QuavitoHandleTlv(&H10005, KsTlvBinDataTypes.Int32)> _
    Public Overrides Property Duration() As Integer
        Get
            Return _Duration
        End Get
        Set(ByVal Value As Integer)
            ' Example: -5 is stored as 0, while 120 is stored as 120.
            If Value < 0 Then
                Value = 0
            End If

            _Duration = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10006, KsTlvBinDataTypes.String)> _
    Public Property [Function]() As String
        Get
            Return _Function
        End Get
        Set(ByVal Value As String)
            ' As in every String setter here, Nothing is stored as an empty string and surrounding
            ' whitespace is removed.
            _Function = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10007, KsTlvBinDataTypes.LongString)> _
    Public Property ClientIP() As String
        Get
            Return _ClntIp
        End Get
        Set(ByVal Value As String)
            _ClntIp = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10008, KsTlvBinDataTypes.String)> _
    Public Property SessionID() As String
        Get
            Return _SessID
        End Get
        Set(ByVal Value As String)
            _SessID = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10009, KsTlvBinDataTypes.Int32)> _
    Public Property SessIDCnt() As Integer
        Get
            Return _SessIDCnt
        End Get
        Set(ByVal Value As Integer)
            ' A negative count becomes 0, the same floor that Duration uses.
            If Value < 0 Then
                Value = 0
            End If

            _SessIDCnt = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H1000A, KsTlvBinDataTypes.Int32)> _
    Public Property RefToSessIdCnt() As Integer
        Get
            Return _RefTo
        End Get
        Set(ByVal Value As Integer)
            ' Unlike SessIDCnt, this value has no lower bound, so negatives are stored unchanged.
            _RefTo = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H1000B, KsTlvBinDataTypes.String)> _
    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal Value As String)
            _UserID = ("" & Value).Trim()
        End Set
    End Property


    <QuavitoHandleTlv(&H1000C, KsTlvBinDataTypes.LongString)> _
    Public Property DataB64() As String
        Get
            Return _DataB64
        End Get
        Set(ByVal Value As String)
            ' Kept as trimmed text; the setter neither checks nor decodes the Base64 content.
            _DataB64 = ("" & Value).Trim()
        End Set
    End Property

    <QuavitoHandleTlv(&H1000D, KsTlvBinDataTypes.LongString)> _
    Public Property URI() As String
        Get
            Return _URI
        End Get
        Set(ByVal Value As String)
            _URI = ("" & Value).Trim()
        End Set
    End Property

    <QuavitoHandleTlv(&H1000E, KsTlvBinDataTypes.Int32)> _
    Public Property RetCode() As Integer
        Get
            Return _RetCode
        End Get
        Set(ByVal Value As Integer)
            ' Values below -1 collapse to -1, so -1 is the lowest code stored and matches the
            ' field default; for example -7 becomes -1, while 0 and 200 are kept.
            If Value < -1 Then
                Value = -1
            End If
            _RetCode = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H1000F, KsTlvBinDataTypes.String)> _
    Public Property RetMsg() As String
        Get
            Return _RetMsg
        End Get
        Set(ByVal Value As String)
            _RetMsg = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H10010, KsTlvBinDataTypes.String)> _
    Public Property ClientAgent() As String
        Get
            Return _ClientAgent
        End Get
        Set(ByVal Value As String)
            _ClientAgent = ("" & Value).Trim()
        End Set
    End Property
End Class
End Namespace
