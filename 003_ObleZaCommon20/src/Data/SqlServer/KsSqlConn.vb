' Manages one SQL Server connection built from stored server, database, credential and timeout
' settings, and runs catalog queries against sys.databases on it. Counter delegates kept in
' _CntrColl are invoked with this instance's _InternID when a counter is added or removed, when
' the connection is dropped and during disposal, so an external tally can follow the connection;
' Connect and IsConnected also hand their computed state to HandleCounterConnState. The
' parameterless Connect needs the settings assigned first, and the overloads set them and then
' call it. Connect refuses while a connection object exists, so Disconnect, or Reconnect which
' does both, must come before a new Connect. Query helpers return False or an empty Collection
' instead of throwing.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient

Imports ObleZa.Common20.Data

Namespace Data.SqlServer
Partial Public Class KsSqlConn
    Implements IKsSqlServerConnection
    Implements IDisposable

#Region "Declarations"

    ''' <summary>
    ''' Fixed type reported by ConnectionType; this class builds only SqlConnection objects, which
    ''' is why OdbcConn and OleDbConn return Nothing.
    ''' </summary>
    Private Const cConnType As KsSqlConnType = KsSqlConnType.SqlServer

    ''' <summary>
    ''' Fallback returned by ProgramName when no program name has been assigned.
    ''' </summary>
    Private cxPROGRAM As String

    Private _InternID As String
    ''' <summary>
    ''' Counter delegates, keyed by the counter's ID when one is given; each call passes _InternID
    ''' followed by add, remove and connected flags.
    ''' </summary>
    Private _CntrColl As Collection

    Private _Server As String
    Private _User As String
    Private _Pwd As String
    Private _IntSec As Boolean
    Private _InitDb As String
    Private _IsInUse As Boolean

    Private _ConnTimeout As Integer

    ''' <summary>
    ''' Nothing while no connection object exists; Connect requires it to be Nothing and Disconnect
    ''' resets it.
    ''' </summary>
    Private _MyConn As SqlConnection
    Private _Context As String
    Private _ProgName As String

    ''' <summary>
    ''' Timing values read by Duration, ConnDurationActual and ConnDurationTotal; the two Long
    ''' fields hold TimeSpan tick counts.
    ''' </summary>
    Private _StartTime As DateTime
    Private _LastCnnStart As DateTime
    Private _CnnDurLast As Long
    Private _CnnDurTotal As Long

    ''' <summary>
    ''' UTC time of the last read of the SqlConnection property or the last assignment to
    ''' LastAccess.
    ''' </summary>
    Private _LastAccess As DateTime

#End Region ' "Declarations"


    '''<summary>
    ''' closes a data reader and the command it is attached to
    '''</summary>
    '''<param name="Cmd">command to close</param>
    '''<param name="Reader">reader tp close</param>
    '''<param name="Adapt">adapter to close</param>
    '''<remarks>
    ''' when a data reader is initialized with CommandBehavior.CloseConnection 
    ''' and Reader is closed, then the command is closed too, including the
    ''' underlying connection
    ''' </remarks>
    Public Sub CloseDataAcc(ByRef Cmd As System.Data.SqlClient.SqlCommand, _
        ByRef Reader As SqlDataReader, ByRef Adapt As SqlDataReader)

        ' Each object is closed inside its own Try so one failure does not stop the rest; because
        ' the parameters are ByRef, the caller's variables become Nothing after a successful
        ' close.
        If (Not Adapt Is Nothing) Then
            Try
                Adapt.Close()
                Adapt = Nothing
            Catch ex As Exception
            End Try
        End If

        If (Not Reader Is Nothing) Then
            Try
                Reader.Close()
                Reader = Nothing
            Catch ex As Exception
            End Try
        End If

        ' Disposing the command does not close _MyConn; only a reader opened with CloseConnection
        ' would do that.
        If (Not Cmd Is Nothing) Then
            Try
                Cmd.Dispose()
                Cmd = Nothing
            Catch ex As Exception
            End Try
        End If

    End Sub

#Region "Properties"

    Public Function AddCounter(ByVal Key As String, _
        ByVal CounterDelegate As KsSqlServerCounterDelegate) As Boolean _
        Implements IKsSqlServerConnection.AddCounter
        Try
            AddCounter = True

            ' Nothing becomes empty and whitespace-only keys count as empty. A keyless delegate is
            ' stored without a key, so RemoveCounter can never find it, and it gets no initial
            ' notification.
            Key = (String.Empty & Key).Trim
            If String.IsNullOrEmpty(Key) Then
                _CntrColl.Add(CounterDelegate)
                Exit Try
            End If

            ' A key already present keeps its old delegate and the call still returns True. A new
            ' one is told at once that it was added and whether the connection is up, e.g.
            ' (InstanceID, True, False, True) while connected.
            If Not _CntrColl.Contains(Key) Then
                _CntrColl.Add(CounterDelegate, Key)
                CounterDelegate.Invoke(_InternID, True, False, IsConnected)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Connect() As Boolean _
        Implements IKsSqlServerConnection.Connect
        Try

            ' Any existing connection object, even a closed or broken one, blocks a new Connect
            ' until Disconnect clears it.
            If (Not (_MyConn Is Nothing)) Then Return False

            Connect = True

            Dim MyCnnStrBldr As New SqlConnectionStringBuilder

            ' With integrated security the stored user and password are left out of the connection
            ' string entirely.
            With MyCnnStrBldr
                .DataSource = Server()
                If Not String.IsNullOrEmpty(InitialDatabase) Then .InitialCatalog = InitialDatabase
                .IntegratedSecurity = IntegratedSecurity()
                If Not .IntegratedSecurity Then
                    .UserID = UserName()
                    .Password = UserPassword()
                End If
                .ConnectTimeout = ConnectionTimeOut
                .ApplicationName = ProgramName                'Connection Name shown in Activity Monitor
                ' Context is appended to the application name, e.g. ProgramName "Loader" and
                ' Context "Nightly" give "Loader, Nightly"; ConnectionName builds the same text.
                If (Not String.IsNullOrEmpty(_Context)) Then
                    .ApplicationName &= ", " & _Context
                End If
            End With

            _MyConn = New SqlConnection(MyCnnStrBldr.ConnectionString)
            ' If Open throws (unreachable server, bad login), the Catch returns False while the
            ' unopened SqlConnection stays in _MyConn, so later Connect calls return False until
            ' Disconnect runs.
            _MyConn.Open()

            ' State is a flag set, so Broken is tested with a bitwise And; the connection counts
            ' as up only when it is neither Closed nor Broken, and that flag is passed to
            ' HandleCounterConnState before the same value is returned.
            HandleCounterConnState(Not (_MyConn.State = ConnectionState.Closed) _
                And Not ((_MyConn.State And ConnectionState.Broken) = ConnectionState.Broken))

            Return Not (_MyConn.State = ConnectionState.Closed) _
                And Not ((_MyConn.State And ConnectionState.Broken) = ConnectionState.Broken)

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Connect(ByVal Server As String) As Boolean _
        Implements IKsSqlServerConnection.Connect
        Try

            ' Switches the stored settings to integrated security and blanks the credentials; they
            ' stay that way, so a later Reconnect reuses them.
            Me.Server = Server
            Me.UserName = String.Empty
            Me.UserPassword = String.Empty
            Me.IntegratedSecurity = True
            Return Connect()

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Connect(ByVal Server As String, _
        ByVal UserName As String, ByVal PassWord As String) As Boolean _
        Implements IKsSqlServerConnection.Connect

        Try

            ' Stores SQL login credentials and turns integrated security off before connecting;
            ' the values remain set for later Connect and Reconnect calls.
            Me.Server = Server
            Me.UserName = UserName
            Me.UserPassword = PassWord
            Me.IntegratedSecurity = False
            Return Connect()

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property ConnectionTimeOut() As Integer _
        Implements IKsSqlServerConnection.ConnectionTimeOut
        Get
            Return _ConnTimeout
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative values become 15, e.g. assigning 0 or -3 stores 15; Connect hands
            ' the value to the builder's ConnectTimeout, which counts seconds.
            If (Value < 1) Then Value = 15
            _ConnTimeout = Value
        End Set
    End Property

    Public ReadOnly Property ConnectionType() As KsSqlConnType _
        Implements IKsSqlServerConnection.ConnectionType
        Get
            Return cConnType
        End Get
    End Property

    Public Property Context() As String _
        Implements IKsSqlServerConnection.Context
        Get
            Return _Context
        End Get
        Set(ByVal Value As String)
            _Context = (String.Empty & Value).Trim ' Ensure empty string 
            ' when assigned Nothing
        End Set
    End Property

    '''<summary>Check if the named database exists</summary>
    '''<param name="DatabaseName">database name to check</param>
    '''<param name="IgnoreCase">true if database name match should be
    '''case-INsensitive</param>
    '''<remarks>
    ''' See:
    ''' REFERENCE - sys.databases (Transact-SQL)
    ''' http://msdn.microsoft.com/en-us/library/ms178534.aspx
    ''' </remarks>
    Public Function DatabaseExists(ByVal DatabaseName As String, _
        ByVal IgnoreCase As Boolean) As Boolean _
        Implements IKsSqlServerConnection.DatabaseExists
        Try
            'QUOTE: See also: REFERENCE - sys.databases (Transact-SQL)
            'QUOTE: http://msdn.microsoft.com/en-us/library/ms178534(v=SQL.105).aspx	

            Dim Cmd As SqlCommand = Nothing
            Dim Reader As SqlDataReader = Nothing

            DatabaseExists = True
            ' No query runs without a live connection; IsConnected also passes the current state
            ' to HandleCounterConnState.
            If Not IsConnected() Then Return False

            Try
                Cmd = New SqlCommand()
                With Cmd
                    .Connection = _MyConn
                    Dim SqlCmdText As String = "SELECT COUNT(*) FROM sys.databases WHERE "
                    ' With IgnoreCase both sides are upper-cased, so "Sales" matches a database
                    ' named SALES or sales; a Nothing name fails on ToUpper and the Catch returns
                    ' False. The name always travels as a parameter, never inside the SQL text.
                    If IgnoreCase Then
                        SqlCmdText &= "UPPER([NAME]) = @DbName"
                        .Parameters.AddWithValue("@DbName", DatabaseName.ToUpper)
                    Else
                        SqlCmdText &= "[NAME] = @DbName"
                        .Parameters.AddWithValue("@DbName", DatabaseName)
                    End If
                    .CommandText = SqlCmdText
                    .CommandType = CommandType.Text
                    Reader = .ExecuteReader
                    ' COUNT(*) yields one row, so the answer is that count compared with zero.
                    If Not Reader.HasRows Then Return False
                    Reader.Read()
                    Return (Reader.GetInt32(0) > 0)
                End With
            Catch ex As Exception
                Return False
            Finally
                ' Closing the reader matters because _MyConn is shared: without Multiple Active
                ' Result Sets, an open reader makes the next command on that connection fail. The
                ' reader was not opened with CloseConnection, so the connection stays open.
                If (Not Reader Is Nothing) Then
                    Reader.Close()
                    Reader = Nothing
                End If
                If (Not Cmd Is Nothing) Then
                    Cmd.Dispose()
                    Cmd = Nothing
                End If
            End Try
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public ReadOnly Property DbConnection() As System.Data.Common.DbConnection _
        Implements IKsSqlServerConnection.DbConnection
        Get
            Return _MyConn
        End Get
    End Property

    Public Sub DisposeMe() Implements IKsSqlServerConnection.DisposeMe
        Dispose()
    End Sub

    Public Function Disconnect() As Boolean _
        Implements IKsSqlServerConnection.Disconnect
        Try

            ' Disconnecting twice is harmless, because a missing connection object counts as
            ' success.
            If _MyConn Is Nothing Then Return True

            ' Only an open connection is closed; a closed or broken one is just disposed.
            If (_MyConn.State And ConnectionState.Open) = _
                ConnectionState.Open Then

                _MyConn.Close()
            End If
            _MyConn.Dispose()
            _MyConn = Nothing

            ' Each counter then receives (InstanceID, False, False, False): neither add nor
            ' remove, which KsSqlConnectionCounter treats as a status change to disconnected.
            SyncLock _CntrColl
                Dim o As Object
                For Each o In _CntrColl
                    CType(o, KsSqlServerCounterDelegate).Invoke(_InternID, _
                        False, False, False)
                Next o
            End SyncLock

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetDatabaseNames() As Collection _
        Implements IKsSqlServerConnection.GetDatabaseNames
        Try
            ' An empty pattern means no name filter, so every listed database is returned.
            Return GetDatabaseNames("", False)
        Catch ex As Exception
            Return New Collection
        End Try
    End Function

    Public Function GetDatabaseNames(ByVal MatchPattern As String, _
        ByVal IgnoreCase As Boolean) As Collection _
        Implements IKsSqlServerConnection.GetDatabaseNames
        Try

            If Not IsConnected() Then Return New Collection

            Dim Cmd As SqlCommand = Nothing
            Dim Reader As SqlDataReader = Nothing

            Try

                ' Only rows whose owner_sid differs from 1 are listed, and names come back sorted.
                Dim SqlCmdText As String = "SELECT [NAME] FROM sys.databases WHERE owner_sid<>1 "
                Dim PatternValue As String = Nothing
                ' The pattern is wrapped in % on both sides, so "sale" matches MySales and
                ' Sale2020; _ or % inside MatchPattern keep their LIKE meaning because they are
                ' not escaped.
                If Not String.IsNullOrEmpty(MatchPattern) Then
                    If IgnoreCase Then
                        SqlCmdText &= "AND UPPER([NAME]) LIKE @Pattern "
                        PatternValue = "%" & MatchPattern.ToUpper() & "%"
                    Else
                        SqlCmdText &= "AND [NAME] LIKE @Pattern "
                        PatternValue = "%" & MatchPattern & "%"
                    End If
                End If
                SqlCmdText &= "ORDER BY [NAME]"
                Cmd = New SqlCommand()
                With Cmd
                    .Connection = _MyConn
                    .CommandText = SqlCmdText
                    .CommandType = CommandType.Text
                    ' The parameter is added only when the WHERE text refers to it.
                    If PatternValue IsNot Nothing Then
                        .Parameters.AddWithValue("@Pattern", PatternValue)
                    End If
                    Reader = .ExecuteReader()
                    Dim Names As New Collection
                    While Reader.Read()
                        Names.Add(Reader.GetString(0))
                    End While
                    Return Names
                End With
            Catch ex As Exception
                ' An error and an empty result both yield an empty Collection, so callers cannot
                ' tell them apart.
                Return New Collection
            Finally
                If (Not Reader Is Nothing) Then
                    Reader.Close()
                    Reader = Nothing
                End If
                If (Not Cmd Is Nothing) Then
                    Cmd.Dispose()
                    Cmd = Nothing
                End If
            End Try
        Catch ex As Exception
            Return New Collection
        End Try
    End Function

    Public Property InitialDatabase() As String _
        Implements IKsSqlServerConnection.InitialDatabase
        Get
            Return _InitDb
        End Get
        Set(ByVal Value As String)
            ' Trimmed; an empty value leaves InitialCatalog unset in Connect, so the server uses
            ' the login's default database.
            _InitDb = (String.Empty & Value).Trim
        End Set
    End Property

    Public ReadOnly Property InstanceID() As String _
        Implements IKsSqlServerConnection.InstanceID
        Get
            Return _InternID
        End Get
    End Property

    Public Property IntegratedSecurity() As Boolean _
        Implements IKsSqlServerConnection.IntegratedSecurity
        Get
            Return _IntSec
        End Get
        Set(ByVal Value As Boolean)
            _IntSec = Value
        End Set
    End Property

    Public Function IsConnected() As Boolean _
        Implements IKsSqlServerConnection.IsConnected
        Try

            ' A missing connection object is reported as down to HandleCounterConnState as well as
            ' returning False.
            If _MyConn Is Nothing Then
                HandleCounterConnState(False)
                Return False
            End If

            ' Same rule as Connect: any state that is not Closed and lacks the Broken bit counts
            ' as connected, so Connecting counts too.
            HandleCounterConnState(Not (_MyConn.State = ConnectionState.Closed _
                Or (_MyConn.State And ConnectionState.Broken) = ConnectionState.Broken))

            IsConnected = Not (_MyConn.State = ConnectionState.Closed _
                Or (_MyConn.State And ConnectionState.Broken) = ConnectionState.Broken)

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property IsInUse() As Boolean _
        Implements IKsSqlServerConnection.IsInUse
        Get
            ' Plain flag, reported as InUse by GetInfoItem.
            Return _IsInUse
        End Get
        Set(ByVal Value As Boolean)
            _IsInUse = Value
        End Set
    End Property

    Public ReadOnly Property OdbcConn() As System.Data.Odbc.OdbcConnection _
        Implements IKsSqlServerConnection.OdbcConn
        Get
            ' Always Nothing, since this class wraps only a SqlConnection.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property OleDbConn() As System.Data.OleDb.OleDbConnection _
        Implements IKsSqlServerConnection.OleDbConn
        Get
            Return Nothing
        End Get
    End Property

    Public Function Reconnect() As Boolean _
       Implements IKsSqlServerConnection.Reconnect
        Try

            ' Order matters: Connect refuses while _MyConn is set, so Disconnect must clear it
            ' first, and if Disconnect fails nothing is reopened. An exception leaves the
            ' function's default return value, False.
            If (Not Disconnect()) Then Return False
            Return Connect()

        Catch ex As Exception
        End Try
    End Function

    Public Function RemoveCounter(ByVal Key As String) As Boolean _
        Implements IKsSqlServerConnection.RemoveCounter
        RemoveCounter = True
        Try

            ' The counter is told (InstanceID, False, True, False) before removal so it can drop
            ' this connection from its tally; unknown keys return False and notify nobody.
            If _CntrColl.Contains(Key) Then
                CType(_CntrColl.Item(Key), KsSqlServerCounterDelegate).Invoke _
                    (_InternID, False, True, False)
                _CntrColl.Remove(Key)
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property Server() As String _
        Implements IKsSqlServerConnection.Server
        Get
            Return _Server
        End Get
        Set(ByVal Value As String)
            _Server = (String.Empty & Value).Trim ' Ensure empty string 
            ' when assigned Nothing
        End Set
    End Property

    Public ReadOnly Property SqlConnection() As System.Data.SqlClient.SqlConnection _
        Implements IKsSqlServerConnection.SqlConnection
        Get
            ' Reading this property counts as an access and stamps LastAccess in UTC; DbConnection
            ' returns the same object without stamping.
            _LastAccess = DateTime.UtcNow
            Return _MyConn
        End Get
    End Property

    Public Property UserName() As String _
        Implements IKsSqlServerConnection.UserName
        Get
            Return _User
        End Get
        Set(ByVal Value As String)
            _User = (String.Empty & Value).Trim ' Ensure empty string 
            ' when assigned Nothing
        End Set
    End Property

    Public Property UserPassword() As String _
        Implements IKsSqlServerConnection.UserPassword
        Get
            Return _Pwd
        End Get
        Set(ByVal Value As String)
            ' Unlike UserName, the password is not trimmed, so leading and trailing spaces are
            ' kept.
            _Pwd = (String.Empty & Value) ' Ensure empty string 
            ' when assigned Nothing
        End Set
    End Property

    Public ReadOnly Property StartTime() As DateTime _
       Implements IKsSqlServerConnection.StartTime
        Get
            Return _StartTime
        End Get
    End Property

    Public ReadOnly Property Duration() As TimeSpan _
       Implements IKsSqlServerConnection.Duration
        Get
            ' Compared with UtcNow; DateTime.Subtract ignores Kind, so the result is only
            ' meaningful for a UTC _StartTime.
            Return _
                DateTime.UtcNow.Subtract(_StartTime)
        End Get
    End Property

    Public ReadOnly Property ConnStart() As DateTime _
        Implements IKsSqlServerConnection.ConnStart
        Get
            Return _LastCnnStart
        End Get
    End Property

    Public ReadOnly Property ConnDurationActual() As TimeSpan _
        Implements IKsSqlServerConnection.ConnDurationActual
        Get
            ' When _LastCnnStart lies in the past, the live elapsed time is returned, e.g. start
            ' 10:00 and now 10:05 give five minutes; otherwise the stored tick count _CnnDurLast
            ' is returned.
            If _LastCnnStart < DateTime.UtcNow Then
                Return DateTime.UtcNow.Subtract(_LastCnnStart)
            Else
                Return New TimeSpan(_CnnDurLast)
            End If
        End Get
    End Property

    Public ReadOnly Property ConnDurationTotal() As TimeSpan _
        Implements IKsSqlServerConnection.ConnDurationTotal
        Get
            ' The total is the stored tick count plus the live span since _LastCnnStart, e.g. 20
            ' stored minutes plus 5 elapsed give 25 minutes; a start time in the future adds
            ' nothing.
            If _LastCnnStart > DateTime.UtcNow Then Return New TimeSpan(_CnnDurTotal)
            Return New TimeSpan(_CnnDurTotal _
                + DateTime.UtcNow.Subtract(_LastCnnStart).Ticks)
        End Get
    End Property

    Public Property LastAccess() As DateTime _
        Implements IKsSqlServerConnection.LastAccess
        Get
            Return _LastAccess
        End Get
        Set(ByVal Value As DateTime)
            ' Values are kept in UTC; Local and Unspecified times go through ToUniversalTime,
            ' which treats Unspecified as local time.
            If Value.Kind = DateTimeKind.Utc Then
                _LastAccess = Value
            Else
                _LastAccess = Value.ToUniversalTime
            End If
        End Set
    End Property

    Public Property ProgramName() As String _
        Implements IKsSqlServerConnection.ProgramName
        Get
            ' A trimmed, non-empty _ProgName wins; otherwise cxPROGRAM is returned, so assigning a
            ' whitespace-only name brings the fallback back.
            If HasProgramName Then Return _ProgName Else Return cxPROGRAM
        End Get
        Set(ByVal Value As String)
            _ProgName = (String.Empty & Value).Trim
        End Set
    End Property

    Public ReadOnly Property HasProgramName() As Boolean _
        Implements IKsSqlServerConnection.HasProgramName
        Get
            Return Not String.IsNullOrEmpty(_ProgName)
        End Get
    End Property

#End Region ' "Properties"

#Region "Methods"

    Public Function ConnectionName() As String _
        Implements IKsSqlServerConnection.ConnectionName
        Try
            ' Builds the same text Connect put into ApplicationName, as long as ProgramName and
            ' Context have not changed since then.
            ConnectionName = ProgramName()
            If Not String.IsNullOrEmpty(_Context) Then ConnectionName &= ", " & _Context
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function GetInfoItem() As KsSqlConnInfoItem _
        Implements IKsSqlServerConnection.GetInfoItem
        Try
            ' Takes a snapshot of the current values; the IsConnected call also passes the state
            ' to HandleCounterConnState. Any failure returns an empty item rather than a partly
            ' filled one.
            Dim it As New KsSqlConnInfoItem
            With it
                .ConnectionName = ConnectionName()
                .ConnDurationActual = ConnDurationActual()
                .ConnDurationTotal = ConnDurationTotal()
                .ConnStart = _LastCnnStart
                .Context = Context()
                .Duration = Duration()
                .InstanceID = _InternID
                .InUse = _IsInUse
                .IsConnected = IsConnected()
                ' True both while disposal is running and after it has finished.
                .IsDispose = (IsDisposing() Or IsDisposed())
                .LastAccess = LastAccess()
                .ProgramName = ProgramName()
                .StartTime = StartTime()
            End With
            Return it
        Catch ex As Exception
            Return New KsSqlConnInfoItem
        End Try
    End Function

#End Region ' "Methods"

#Region "Dispose"

    Private _disposedValue As Boolean
    Private _IsDisposing As Boolean

    Public ReadOnly Property IsDisposed() As Boolean _
        Implements IKsSqlServerConnection.IsDisposed
        Get
            Return _disposedValue
        End Get
    End Property

    Public ReadOnly Property IsDisposing() As Boolean _
        Implements IKsSqlServerConnection.IsDisposing
        Get
            Return _IsDisposing
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The body runs only on the first call, and _IsDisposing stays True afterwards.
        If Not _disposedValue Then

            _IsDisposing = True

            ' Only an explicit Dispose disconnects, which closes the connection and sends the down
            ' status to every counter.
            If disposing Then

                ' safe close 
                Disconnect()

            End If

            ' to gracefully dispose, first change connected state
            Dim o As Object
            ' Every counter then gets a remove notification (InstanceID, False, True, False) and
            ' the collection is emptied, so later Disconnect calls notify nobody.
            For Each o In _CntrColl
                CType(o, KsSqlServerCounterDelegate).Invoke(_InternID, False, True, False)
            Next o
            _CntrColl.Clear()
        End If
        _disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region '"Dispose"

End Class
End Namespace
