' Holds the status of one sub-server as a flat, serializable record: its type, port, current
' session and connection counts, send and receive rates, protocol flags and a few descriptive
' strings. The class and each property carry a QuavitoHandleTlv attribute pairing them with a tag
' and a TLV data type, so the class maps to container &H10108 and its properties to tags &H10001
' through &H1000E. Integer and Boolean setters store values unchanged. Every String setter turns
' Nothing into an empty string and trims whitespace, so no string getter ever returns Nothing.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.TlvHandling
Namespace Server.DataClasses
<QuavitoCodeInfo("Jan Beispiel", "10.03.2010", "0.1.0", LastChangeDesc:="")> _
<System.Serializable()> _
<QuavitoHandleTlv(&H10108, KsTlvBinDataTypes.Container)> _
Public Class QuavitoSvrSubSvrInfo

    ''' <summary>
    ''' Backing fields start at zero, False or an empty string, which is what each property returns
    ''' until it is set.
    ''' </summary>
    Private _ServerTypeID As Integer = 0
    Private _ServerType As String = String.Empty
    Private _Port As Integer = 0
    Private _CurrentSessions As Integer = 0
    Private _CurrentConnections As Integer = 0
    Private _kBPerSecSent As Integer = 0
    Private _kbPerSecRec As Integer = 0
    Private _IsRestSvr As Boolean = False
    Private _IsHttpSvr As Boolean = False
    Private _IsSSL As Boolean = False
    Private _SpecialProtocol As String = String.Empty
    Private _AdditionalData As String = String.Empty
    Private _SvrActivity As Integer = 0
    Private _TnsEntry As String = String.Empty
    Private _URIstring As String = String.Empty

    <QuavitoHandleTlv(&H10001, KsTlvBinDataTypes.Int32)> _
    Public Property ServerTypeID() As Integer
        Get
            Return _ServerTypeID
        End Get
        Set(ByVal Value As Integer)
            _ServerTypeID = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10002, KsTlvBinDataTypes.String)> _
    Public Property ServerType() As String
        Get
            Return _ServerType
        End Get
        Set(ByVal Value As String)
            ' Concatenating with "" turns a Nothing argument into an empty string before Trim, so
            ' Trim is never called on Nothing; for example " Web " is stored as "Web".
            _ServerType = ("" & Value).Trim()
        End Set
    End Property

    <QuavitoHandleTlv(&H10003, KsTlvBinDataTypes.Int32)> _
    Public Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal Value As Integer)
            ' Stored as given with no range check, so zero or negative port numbers pass through
            ' unchanged.
            _Port = Value
        End Set
    End Property


    <QuavitoHandleTlv(&H10004, KsTlvBinDataTypes.Int32)> _
    Public Property CurrentSessions() As Integer
        Get
            Return _CurrentSessions
        End Get
        Set(ByVal Value As Integer)
            ' Session and connection counts are stored as given; nothing here keeps them
            ' non-negative or relates one to the other.
            _CurrentSessions = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10005, KsTlvBinDataTypes.Int32)> _
    Public Property CurrentConnections() As Integer
        Get
            Return _CurrentConnections
        End Get
        Set(ByVal Value As Integer)
            _CurrentConnections = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10006, KsTlvBinDataTypes.Int32)> _
    Public Property kBPerSecSent() As Integer
        Get
            Return _kBPerSecSent
        End Get
        Set(ByVal Value As Integer)
            ' The send and receive rates are independent integers stored without validation.
            _kBPerSecSent = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H10007, KsTlvBinDataTypes.Int32)> _
    Public Property kBPerSecRec() As Integer
        Get
            Return _kbPerSecRec
        End Get
        Set(ByVal Value As Integer)
            _kbPerSecRec = Value
        End Set
    End Property

    ''' <summary>
    ''' The three Boolean flags are set independently; nothing here prevents, for example,
    ''' IsRestServer and IsHttpServer both being True.
    ''' </summary>
    <QuavitoHandleTlv(&H10008, KsTlvBinDataTypes.Bool)> _
    Public Property IsRestServer() As Boolean
        Get
            Return _IsRestSvr
        End Get
        Set(ByVal Value As Boolean)
            _IsRestSvr = Value
        End Set
    End Property


    <QuavitoHandleTlv(&H10009, KsTlvBinDataTypes.Bool)> _
    Public Property IsHttpServer() As Boolean
        Get
            Return _IsHttpSvr
        End Get
        Set(ByVal Value As Boolean)
            _IsHttpSvr = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H1000A, KsTlvBinDataTypes.Bool)> _
    Public Property IsSSL() As Boolean
        Get
            Return _IsSSL
        End Get
        Set(ByVal Value As Boolean)
            _IsSSL = Value
        End Set
    End Property

    <QuavitoHandleTlv(&H1000B, KsTlvBinDataTypes.String)> _
    Public Property SpecialProtocoll() As String
        Get
            Return _SpecialProtocol
        End Get
        Set(ByVal Value As String)
            _SpecialProtocol = ("" & Value).Trim
        End Set
    End Property

    <QuavitoHandleTlv(&H1000C, KsTlvBinDataTypes.String)> _
    Public Property AdditionalData() As String
        Get
            Return _AdditionalData
        End Get
        Set(ByVal Value As String)
            _AdditionalData = ("" & Value).Trim()
        End Set
    End Property

    <QuavitoHandleTlv(&H1000D, KsTlvBinDataTypes.String)> _
    Public Property TnsEntry() As String
        Get
            Return _TnsEntry
        End Get
        Set(ByVal Value As String)
            _TnsEntry = ("" & Value).Trim()
        End Set
    End Property

    ''' <summary>
    ''' BaseURI is backed by _URIstring; the value is kept as trimmed text and is not parsed or
    ''' checked as a URI.
    ''' </summary>
    <QuavitoHandleTlv(&H1000E, KsTlvBinDataTypes.String)> _
    Public Property BaseURI() As String
        Get
            Return _URIstring
        End Get
        Set(ByVal Value As String)
            _URIstring = ("" & Value).Trim()
        End Set
    End Property
End Class
End Namespace
