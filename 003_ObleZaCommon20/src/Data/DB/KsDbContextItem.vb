' Holds the settings for one database connection (server, credentials, database, timeouts, server
' type, context, program name) and turns them into an opened connection through a pluggable
' IKsDbConnFactory. NewConnection first asks the factory to build from this item; when that fails
' or yields Nothing it asks for a bare connection and copies the settings onto it. It then checks
' the connection, connects when needed, re-checks, and returns it only when it reports connected,
' disposing it when connecting or checking fails. The logger set here is passed to the factory and
' to the connection when either has none.
Imports System
Imports ObleZa.Common20.Logging.Server

Namespace Data.DB
Public Class KsDbContextItem
    ''' <summary>
    ''' Fallback ProgramName built from the application's four-part version, used while no name is
    ''' set.
    ''' </summary>
    Private cxPROGRAM As String = "OBLEZA Common Help " & My.Application.Info.Version.ToString(4)
    Private _ServerName As String = String.Empty
    Private _UserName As String = String.Empty
    Private _PassWord As String = String.Empty
    Private _DataBase As String = String.Empty
    ''' <summary>
    ''' -1 is both the default and the lowest value the setters accept for the three timeouts.
    ''' </summary>
    Private _CmdTimeOut As Integer = -1
    Private _CnnTimeOut As Integer = -1
    Private _CnnCheckTO As Integer = -1
    Private _ServerType As KsDbConnType = KsDbConnType.Unknown
    Private _ProgramName As String = String.Empty
    Private _Context As String = String.Empty
    ''' <summary>
    ''' Clamped to 0 or more by its setter; NewConnection does not read it.
    ''' </summary>
    Private _MaxConns As Integer = 0
    Private _ConnFactory As IKsDbConnFactory = Nothing
    ''' <summary>
    ''' Wrapper whose Logger is handed to the factory and new connections in NewConnection.
    ''' </summary>
    Private _Logger As New KsSvrLogWrapper
    Public Sub New()
    End Sub
    Public Sub New(ByVal LogEng As KsSvrLoggerBase)
        _Logger.Logger = LogEng
    End Sub
    Public Property LogEngine() As KsSvrLoggerBase
        Get
            Return _Logger.Logger
        End Get
        Set(ByVal value As KsSvrLoggerBase)
            _Logger.Logger = value
        End Set
    End Property
    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            ' Text settings are trimmed and Nothing becomes an empty string, so assigning Nothing
            ' or blanks clears the value.
            _ServerName = (String.Empty & value).Trim
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = (String.Empty & value).Trim
        End Set
    End Property
    Public Property PassWord() As String
        Get
            Return _PassWord
        End Get
        Set(ByVal value As String)
            _PassWord = (String.Empty & value).Trim
        End Set
    End Property
    Public Property DataBase() As String
        Get
            Return _DataBase
        End Get
        Set(ByVal value As String)
            _DataBase = (String.Empty & value).Trim
        End Set
    End Property
    Public Property CommandTimeOut() As Integer
        Get
            Return _CmdTimeOut
        End Get
        Set(ByVal Value As Integer)
            ' Values below -1 become -1, so -5 is stored as -1 while 0 and positive numbers are
            ' kept.
            If (Value < -1) Then Value = -1
            _CmdTimeOut = Value
        End Set
    End Property
    Public Property ConnectTimeOut() As Integer
        Get
            Return _CnnTimeOut
        End Get
        Set(ByVal Value As Integer)
            If (Value < -1) Then Value = -1
            _CnnTimeOut = Value
        End Set
    End Property
    Public Property ConnectCheckTimeOut() As Integer
        Get
            Return _CnnCheckTO
        End Get
        Set(ByVal Value As Integer)
            If (Value < -1) Then Value = -1
            _CnnCheckTO = Value
        End Set
    End Property
    Public Property ServerType() As KsDbConnType
        Get
            Return _ServerType
        End Get
        Set(ByVal Value As KsDbConnType)
            _ServerType = Value
        End Set
    End Property
    Public Property Context() As String
        Get
            Return _Context
        End Get
        Set(ByVal Value As String)
            _Context = (String.Empty & Value).Trim
        End Set
    End Property
    Public Property ConnectionFactory() As IKsDbConnFactory
        Get
            Return _ConnFactory
        End Get
        Set(ByVal Value As IKsDbConnFactory)
            _ConnFactory = Value
        End Set
    End Property
    ''' <summary>
    ''' True only for a non-empty stored name; because the setter trims, a name of only spaces
    ''' counts as none.
    ''' </summary>
    Public ReadOnly Property HasProgramName() As Boolean
        Get
            Return Not String.IsNullOrEmpty(_ProgramName)
        End Get
    End Property
    Public Property ProgramName() As String
        Get
            ' Never empty, since it falls back to cxPROGRAM.
            If Me.HasProgramName Then
                Return _ProgramName
            End If
            Return cxPROGRAM
        End Get
        Set(ByVal value As String)
            _ProgramName = (String.Empty & value).Trim
        End Set
    End Property
    Public Property MaxConnections() As Integer
        Get
            Return _MaxConns
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then value = 0
            _MaxConns = value
        End Set
    End Property
    Public Function NewConnection() As IKsDbServerConnection
        Dim ConnRslt As IKsDbServerConnection = Nothing
        Try
            If (_ConnFactory Is Nothing) Then Return Nothing
            ' Gives the factory this item's logger only if it has none, so a logger already set on
            ' the factory is kept.
            If ((_ConnFactory.LogEngine Is Nothing) And (Not _Logger.Logger Is Nothing)) Then
                _ConnFactory.LogEngine = _Logger.Logger
            End If
            ' First tries the overload that receives this item, letting the factory configure the
            ' connection itself; settings are not copied afterwards on this path.
            If (_ConnFactory.CreateNewConnection(Me, ConnRslt)) Then
                'PASS
                If (ConnRslt Is Nothing) Then
                    ' The factory succeeded but built nothing, so a bare connection is requested
                    ' and every setting copied onto it; DataBase is not copied and reaches the
                    ' connection only through Connect below.
                    If (_ConnFactory.CreateNewConnection(ConnRslt)) Then
                        If (ConnRslt Is Nothing) Then Return Nothing
                        With (ConnRslt)
                            .Context = Me.Context
                            .DbCommandTimeOut = CommandTimeOut
                            .DbConnCheckTimeOut = ConnectCheckTimeOut
                            .DbConnectionTimeOut = ConnectTimeOut
                            .DbServer = Me.ServerName
                            .DbUserName = Me.UserName
                            .DbUserPassword = Me.PassWord
                            If ((.LogEngine Is Nothing) And (Not _Logger.Logger Is Nothing)) Then
                                .LogEngine = _Logger.Logger
                            End If
                            .ProgramName = Me.ProgramName
                        End With
                    Else
                        Return Nothing
                    End If
                End If 'NothingCheck
            ElseIf (_ConnFactory.CreateNewConnection(ConnRslt)) Then
                ' Same fallback when the item-aware call returns False: a bare connection receives
                ' the settings.
                If (ConnRslt Is Nothing) Then Return Nothing
                With (ConnRslt)
                    .Context = Me.Context
                    .DbCommandTimeOut = CommandTimeOut
                    .DbConnCheckTimeOut = ConnectCheckTimeOut
                    .DbConnectionTimeOut = ConnectTimeOut
                    .DbServer = Me.ServerName
                    .DbUserName = Me.UserName
                    .DbUserPassword = Me.PassWord
                    If ((.LogEngine Is Nothing) And (Not _Logger.Logger Is Nothing)) Then
                        .LogEngine = _Logger.Logger
                    End If
                    .ProgramName = Me.ProgramName
                End With
            Else
                Return Nothing
            End If
            'OPEN THE CONNECTION
            If (ConnRslt.LogEngine Is Nothing) And (Not _Logger.Logger Is Nothing) Then
                ConnRslt.LogEngine = _Logger.Logger
            End If
            ' If the check call works and reports not connected, connect and re-check; if the
            ' check call itself fails, connect and require a successful re-check. For example,
            ' check True with Connected False, Connect True, then re-check reporting False
            ' disposes the connection and returns Nothing.
            Dim Connected As Boolean = False
            If (ConnRslt.CheckConnection(Connected)) Then
                If (Not Connected) Then
                    If (Not ConnRslt.Connect(Me.ServerName, Me.DataBase, Me.UserName, Me.PassWord)) Then
                        ConnRslt.DisposeMe()
                        Return Nothing
                    End If
                    'RE-CHECK
                    Connected = False
                    ' The return value of this second check is ignored; only the Connected flag
                    ' decides.
                    ConnRslt.CheckConnection(Connected)
                    If Not Connected Then
                        ConnRslt.DisposeMe()
                        ' Setting Nothing makes the final Return hand back Nothing after disposal.
                        ConnRslt = Nothing
                    End If
                End If
            ElseIf (ConnRslt.Connect(Me.ServerName, Me.DataBase, Me.UserName, Me.PassWord)) Then
                'RE-CHECK
                Connected = False
                If (ConnRslt.CheckConnection(Connected)) Then
                    If (Not Connected) Then
                        ConnRslt.DisposeMe()
                        Return Nothing
                    End If
                Else
                    ConnRslt.DisposeMe()
                    Return Nothing
                End If
            Else
                ConnRslt.DisposeMe()
                Return Nothing
            End If
            Return ConnRslt
        Catch ex As Exception
            ' Any exception disposes a partly built connection, swallowing errors from DisposeMe
            ' itself, and returns Nothing; a caller that does get a connection owns it.
            If (Not ConnRslt Is Nothing) Then
                Try
                    ConnRslt.DisposeMe()
                Catch
                End Try
            End If
            Return Nothing
        End Try
    End Function
End Class
End Namespace
