' Holds one logged traffic entry: a timestamp, server address, port and type name, client address,
' the traffic text, and two flags for direction and base64 encoding. The constructors fill
' different subsets of these through the property setters, so constructor arguments get the same
' trimming as later assignments. Attributes on the class and on each stored property give a TLV
' tag and binary type, while Duration has no attribute and keeps nothing. GetClearData reads the
' fields directly and turns their current values into one framed plain-text block.
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.TlvHandling
Namespace Server.DataClasses
''' <summary>
''' One logged piece of connection traffic. Each stored property carries its own TLV tag, numbered
''' 0x10001 to 0x10008 here.
''' </summary>
<TmxCodeInfoAttribute("John Doe", "22.04.2010", "0.1.0", LastChangeDesc:="")> _
<TmxHandleTlvAttribute(&H1010D, KsTlvBinDataTypes.TmxDataClass)> _
<Serializable()> _
Public Class TmxSvrTraficRecord
    Inherits TmxSvrLogBase
    '
    Private _Date As Date = Now
    ''' <summary>
    ''' String fields start empty rather than Nothing, so GetClearData concatenation yields empty
    ''' segments for values never set.
    ''' </summary>
    Private _SvrIp As String = String.Empty
    Private _Port As Integer = 0
    Private _SvrTypeName As String = String.Empty
    Private _ClntIp As String = String.Empty
    Private _Data As String = String.Empty
    ''' <summary>
    ''' Defaults to True, so a record built without a direction counts as input.
    ''' </summary>
    Private _InpData As Boolean = True
    Private _IsB64 As Boolean = False

    Public Sub New()
    End Sub

    ''' <summary>
    ''' _Date keeps its initializer value, the creation time. Direction stays input, and the data is
    ''' flagged as not base64.
    ''' </summary>
    Public Sub New(ByVal xData As String)
        Me.Data = xData
    End Sub

    ''' <summary>
    ''' Date is set to Now again here, and server address, port and type name stay at their empty or
    ''' zero defaults.
    ''' </summary>
    Public Sub New(ByVal xData As String, ByVal xInpData As Boolean, ByVal xIsB64 As Boolean)
        Me.Date = Now
        Me.Data = xData
        Me.InpData = xInpData
        Me.IsB64 = xIsB64
    End Sub

    Public Sub New(ByVal xDate As Date, ByVal xData As String, ByVal xInpData As Boolean, ByVal xIsB64 As Boolean)
        Me.Date = xDate
        Me.Data = xData
        Me.InpData = xInpData
        Me.IsB64 = xIsB64
    End Sub

    ''' <summary>
    ''' This overload differs from the one taking a Date only in the type of its first parameter, so
    ''' a String first argument selects this one and fills ClientIP.
    ''' </summary>
    Public Sub New(ByVal xClntIP As String, ByVal xData As String, ByVal xInpData As Boolean, ByVal xIsB64 As Boolean)
        Me.Date = Now
        Me.ClientIP = xClntIP
        Me.Data = xData
        Me.InpData = xInpData
        Me.IsB64 = xIsB64
    End Sub

    Public Sub New(ByVal xDate As Date, ByVal xClntIP As String, ByVal xData As String, ByVal xInpData As Boolean, ByVal xIsB64 As Boolean)
        Me.Date = xDate
        Me.ClientIP = xClntIP
        Me.Data = xData
        Me.InpData = xInpData
        Me.IsB64 = xIsB64
    End Sub

    ''' <summary>
    ''' This is the only constructor that sets the server address, port and type name; every other
    ''' overload leaves them empty or zero.
    ''' </summary>
    Public Sub New(ByVal xDate As Date, ByVal xSvrIp As String, ByVal xSvrPort As Integer, ByVal xSvrTypeName As String, ByVal xClntIP As String, ByVal xData As String, ByVal xInpData As Boolean, ByVal xIsB64 As Boolean)
        Me.Date = xDate
        Me.ServerIP = xSvrIp
        Me.SvrPort = xSvrPort
        Me.SvrTypeName = xSvrTypeName
        Me.ClientIP = xClntIP
        Me.Data = xData
        Me.InpData = xInpData
        Me.IsB64 = xIsB64
    End Sub

    <TmxHandleTlvAttribute(&H10001, KsTlvBinDataTypes.DateTimeMs)> _
    Public Overrides Property [Date]() As Date
        Get
            Return _Date
        End Get
        Set(ByVal value As Date)
            _Date = value
        End Set
    End Property

    <TmxHandleTlvAttribute(&H10002, KsTlvBinDataTypes.StringUnitycode)> _
    Public Overrides Property ServerIP() As String
        Get
            Return _SvrIp
        End Get
        Set(ByVal value As String)
            _SvrIp = ("" & value).Trim()
        End Set
    End Property

    <TmxHandleTlvAttribute(&H10003, KsTlvBinDataTypes.Integer)> _
    Public Overrides Property SvrPort() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal value As Integer)
            _Port = value
        End Set
    End Property

    <TmxHandleTlvAttribute(&H10004, KsTlvBinDataTypes.String)> _
    Public Overrides Property SvrTypeName() As String
        Get
            Return _SvrTypeName
        End Get
        Set(ByVal value As String)
            ' Same Nothing-to-empty and trim handling as ServerIP.
            _SvrTypeName = ("" & value).Trim()
        End Set
    End Property

    ''' <summary>
    ''' Duration is not kept: the getter always returns 0 and the setter discards the value.
    ''' </summary>
    Public Overrides Property Duration() As Integer
        Get
            Return Nothing
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    <TmxHandleTlvAttribute(&H10005, KsTlvBinDataTypes.StringUnitycode)> _
    Public Property ClientIP() As String
        Get
            Return _ClntIp
        End Get
        Set(ByVal value As String)
            ' Same Nothing-to-empty and trim handling as ServerIP.
            _ClntIp = ("" & value).Trim()
        End Set
    End Property
    <TmxHandleTlvAttribute(&H10006, KsTlvBinDataTypes.StringUnitycode)> _
    Public Property Data() As String
        Get
            Return _Data
        End Get
        Set(ByVal value As String)
            ' Trim also drops leading and trailing whitespace and line breaks of the logged
            ' traffic.
            _Data = ("" & value).Trim()
        End Set
    End Property

    <TmxHandleTlvAttribute(&H10007, KsTlvBinDataTypes.Bool)> _
    Public Property InpData() As Boolean
        Get
            Return Me._InpData
        End Get
        Set(ByVal value As Boolean)
            ' Only records the direction; nothing else in the class branches on it except the 1 or
            ' 0 written by GetClearData.
            Me._InpData = value
        End Set
    End Property
    <TmxHandleTlvAttribute(&H10008, KsTlvBinDataTypes.Bool)> _
    Public Property IsB64() As Boolean
        Get
            Return Me._IsB64
        End Get
        Set(ByVal value As Boolean)
            ' Only marks the stored text as base64; the setter does not check or convert Data.
            Me._IsB64 = value
        End Set
    End Property
    '
    Public Function GetClearData() As String
        Try
            ' The block is built in a fixed order: the frame start, the header lines, a blank
            ' line, the data and the frame end.
            Dim Eintrag As String = vbCrLf & "[DataBegin]" & vbCrLf
            ' "/" in the format becomes the current culture's date separator, e.g. "22.04.2010"
            ' under de-DE.
            Eintrag = Eintrag & "Date: " & _Date.ToString("dd/MM/yyyy HH:mm:ss.fff") & vbCrLf
            Eintrag = Eintrag & "Client: " & _ClntIp & vbCrLf
            ' Records built without server details give "Server: :0", because the address is empty
            ' and the port is 0.
            Eintrag = Eintrag & "Server: " & _SvrIp & ":" & _Port.ToString() & vbCrLf
            ' The port is appended here as well, so type "HTTP" on port 80 gives "ServerType:
            ' HTTP:80".
            Eintrag = Eintrag & "ServerType: " & _SvrTypeName & ":" & _Port.ToString() & vbCrLf
            Eintrag = Eintrag & "InpData: "
            ' Booleans are written as 1 or 0, not True or False.
            If _InpData Then
                Eintrag = Eintrag & "1" & vbCrLf
            Else
                Eintrag = Eintrag & "0" & vbCrLf
            End If
            Eintrag = Eintrag & "IsB64: "
            If _IsB64 Then
                Eintrag = Eintrag & "1" & vbCrLf
            Else
                Eintrag = Eintrag & "0" & vbCrLf
            End If
            ' An empty line separates the header fields from the data.
            Eintrag = Eintrag & vbCrLf
            ' Data is written exactly as stored, so text flagged IsB64 stays encoded in the
            ' output.
            Eintrag = Eintrag & _Data
            Eintrag = Eintrag & vbCrLf & "[DataEnd]" & vbCrLf
            Return Eintrag
        Catch ex As Exception
            ' On failure the entry is still framed by [DataBegin] and [DataEnd], so readers of the
            ' log can find its bounds.
            Return vbCrLf & "[DataBegin]" & vbCrLf & "$$$ERROR: " & ex.Message & vbCrLf & "[DataEnd]" & vbCrLf
        End Try
    End Function
End Class
End Namespace
