Option Explicit On
Option Strict On


Imports System.Data.SqlClient
Imports ObleZa.Common20.Data.DB
Imports ObleZa.Common20.Logging.Server


Namespace Data.DB

''' <summary>Represents a Sql Server database connection.</summary>
''' <remarks></remarks>
Partial Public Class KsSqlConn : Implements IKsDbServerConnection, IDisposable

    ''' <summary>Connection type</summary>
    ''' <remarks></remarks>
    Private Const cConnType As KsDbConnType = KsDbConnType.MySql
    ''' <summary>Standard application name</summary>
    ''' <remarks></remarks>
    Private cxPROGRAM As String

    ' --------------------------- general properties ---------------------------
    ''' <summary>Identifier of this connection</summary>
    ''' <remarks></remarks>
    Private _InstanceID As String
    ''' <summary>List of registered connection state change consumers</summary>
    ''' <remarks></remarks>
    Private _CntrColl As Collection

    ' --------------------------- connection relevant properties ---------------------------
    ''' <summary>Current database server</summary>
    ''' <remarks></remarks>
    Private _DbServer As String
    ''' <summary>Current database user</summary>
    ''' <remarks></remarks>
    Private _DbUser As String
    ''' <summary>Current database user's password</summary>
    ''' <remarks></remarks>
    Private _DbUserPwd As String
    ''' <summary>Current connected database</summary>
    ''' <remarks></remarks>
    Private _DbName As String
    ' Current connected database
    Private _InitDb As String
    ' Connection in use
    Private _IsInUse As Boolean
    ' Connection timeout in msec
    Private _ConnTimeout As Integer
    ' Command timeout in msec
    Private _CmdTimeOut As Integer
    ' Connection check timeout in msec
    Private _CnnChkTimeOut As Integer
    ' Database connection object
    Private _DbConn As SqlConnection
    ' User context name
    Private _Context As String
    ' Current program name
    Private _ProgName As String

    ' --------------------------- Connection statistic values ---------------------------
    ' Time when connection object was created 
    Private _StartTime As DateTime
    ' Timestamp of last db connection start
    Private _LastCnnStart As DateTime
    ' Duration of last database connection 
    Private _CnnDurLast As Long
    ' Total connection time in ticks
    Private _CnnDurTotal As Long
    ' Last admin access
    Private _LastAccess As DateTime
    ' Server log wrapper
    Private _Logger As KsSvrLogWrapper

    ''' <summary>Release data objects used for access</summary>
    ''' <param name="Cmd"></param>
    ''' <param name="Reader"></param>
    ''' <param name="Adapt"></param>
    ''' <remarks></remarks>
    Public Sub CloseDataAcc(ByRef Cmd As SqlCommand, ByRef Reader As SqlDataReader, _
                            ByRef Adapt As SqlDataReader)
        ' Each object is released in its own Try so that one failing Close or Dispose does not
        ' stop the others. Readers are closed before the command is disposed. ByRef clears the
        ' caller's variables, but only when the release call succeeded.
        If (Adapt IsNot Nothing) Then
            Try
                Adapt.Close()
                Adapt = Nothing
            Catch ex As Exception
                ' do nothing
            End Try
        End If
        If (Reader IsNot Nothing) Then
            Try
                Reader.Close()
                Reader = Nothing
            Catch ex As Exception
                ' do nothing
            End Try
        End If
        If (Cmd IsNot Nothing) Then
            Try
                Cmd.Dispose()
                Cmd = Nothing
            Catch ex As Exception
                ' do nothing
            End Try
        End If
    End Sub


#Region "IKsDbServerConnection members"

    ''' <summary>Gets the actual database name</summary>
    ''' <returns>Actual database name from connection or String.Empty if connection is not set.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ActualDatabase() As String Implements IKsDbServerConnection.ActualDatabase
        Get
            Try
                If _DbConn Is Nothing Then
                    Return String.Empty
                Else
                    ' Concatenating with String.Empty turns a null Database value into an empty
                    ' string. Any failure while reading the property also yields an empty string.
                    Return String.Empty & _DbConn.Database
                End If
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    ''' <summary>Adds a connection counter</summary>
    ''' <param name="Key">Unique identifier for the counting delegate. Empty values are allowed and will always be added</param>
    ''' <param name="CounterDelegate">Delegate for counter</param>
    ''' <returns>true on success</returns>
    ''' <remarks></remarks>
    Public Function AddCounter(ByVal Key As String, ByVal CounterDelegate As KsDbServerCounterDelegate) _
            As Boolean Implements IKsDbServerConnection.AddCounter
        Try
            AddCounter = True
            ' A null or blank key becomes empty. Empty-key delegates skip the duplicate check and
            ' are stored without a key, so the same delegate can be added several times. They are
            ' not invoked on add, and RemoveCounter cannot reach them.
            Key = (String.Empty & Key).Trim()
            If String.IsNullOrEmpty(Key) Then
                _CntrColl.Add(Item:=CounterDelegate)
                Return AddCounter
            End If
            ' Microsoft.VisualBasic.Collection keys compare case-insensitively, so "Cnt" and "CNT"
            ' are duplicates. A duplicate key is ignored without notice and the call still returns
            ' True.
            If Not _CntrColl.Contains(Key) Then
                _CntrColl.Add(Item:=CounterDelegate, Key:=Key)
                ' The invoke comes after the add. If the delegate throws, it stays registered but
                ' AddCounter returns False. Flag patterns by call site: add (True, False,
                ' connected), disconnect (False, False, False), remove or dispose (False, True,
                ' False).
                CounterDelegate.Invoke(_InstanceID, True, False, Me.HasDbConn)
            End If
        Catch ex As Exception
            AddCounter = False
        End Try
    End Function

    ''' <summary>Changes the database of the existing active database connection</summary>
    ''' <param name="NewDatabase">Name of the new database</param>
    ''' <returns>true on success</returns>
    ''' <remarks></remarks>
    Public Function ChangeDatabase(ByVal NewDatabase As String) As Boolean _
            Implements IKsDbServerConnection.ChangeDatabase
        Dim cxSrcName As String = KsStdHelper.GetSourceName(InstanceID)

        Try
            ChangeDatabase = True
            ' HasDbConn also pushes the current state to the counters through
            ' HandleCounterConnState.
            If Not HasDbConn Then
                ChangeDatabase = False
                Return ChangeDatabase
            End If

            ' A null name becomes empty, which SqlConnection.ChangeDatabase rejects with an
            ' exception; that exception is logged and the result is False. _DbName changes only
            ' after the server has accepted the switch.
            NewDatabase = (String.Empty & NewDatabase).Trim()
            _DbConn.ChangeDatabase(NewDatabase)
            _DbName = NewDatabase
        Catch ex As Exception
            _Logger.AddEntryErr(ex, cxSrcName)
            ChangeDatabase = False
        End Try
    End Function

    ''' <summary>Checks the connections state against the database</summary>
    ''' <param name="IsConnected">Output: Connection state</param>
    ''' <returns>true on success. The value of "IsConnected" is invalid in error situations.</returns>
    ''' <remarks></remarks>
    Public Function CheckConnection(ByRef IsConnected As Boolean) As Boolean _
            Implements IKsDbServerConnection.CheckConnection
        Dim cxSrcName As String = KsStdHelper.GetSourceName(InstanceID)
        Dim cmdDbInfo As SqlCommand = Nothing
        Dim nCnnChkTimeOut As Integer
        Dim rdrDbInfo As System.Data.Common.DbDataReader = Nothing
        Dim ex As Exception

        Try
            CheckConnection = True
            ' The stored value is in ms, but CommandTimeout takes seconds. Integer division
            ' truncates, and anything below one second is raised to 1. For example 2500 gives 2,
            ' 999 gives 1, and -1 or 0 also give 1.
            nCnnChkTimeOut = _CnnChkTimeOut \ 1000
            If nCnnChkTimeOut < 1 Then nCnnChkTimeOut = 1

            ' check current connection state - if not connected return false
            If Not HasDbConn Then
                IsConnected = False
                CheckConnection = False
                Return CheckConnection
            End If

            ' dim the command
            cmdDbInfo = New SqlCommand
            With cmdDbInfo
                .Connection = _DbConn
                ' This succeeds only if the server answers a round trip. A count above zero counts
                ' as a live connection.
                .CommandText = "SELECT COUNT(*) FROM sys.databases"
                .CommandType = CommandType.Text
                .CommandTimeout = nCnnChkTimeOut
                rdrDbInfo = .ExecuteReader()
                If rdrDbInfo.HasRows Then
                    rdrDbInfo.Read()
                    CheckConnection = rdrDbInfo.GetInt32(0) > 0
                Else
                    CheckConnection = False
                End If
                rdrDbInfo.Close()
            End With
            IsConnected = CheckConnection

            ' If an error has occured or no databases were returned, return false
        Catch ex
            _Logger.AddEntryErr(ex, cxSrcName)
            CheckConnection = False
        Finally
            If rdrDbInfo IsNot Nothing Then rdrDbInfo.Close()
            If cmdDbInfo IsNot Nothing Then cmdDbInfo.Dispose()
        End Try
    End Function

    ''' <summary>Counts the connection time since LastConnectionStart if a connection is established</summary>
    ''' <value>Actual connection duration</value>
    ''' <returns>Time span of the current connection</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnDurationActual() As TimeSpan _
            Implements IKsDbServerConnection.ConnDurationActual
        Get
            ' A start time not in the past falls back to the stored last duration, which is kept
            ' in ticks (10,000,000 ticks = 1 s).
            If _LastCnnStart < DateTime.UtcNow Then
                Return DateTime.UtcNow.Subtract(_LastCnnStart)
            Else
                Return New TimeSpan(_CnnDurLast)
            End If
        End Get
    End Property

    ''' <summary>The total time of existing database connection</summary>
    ''' <value>Total connection time of this instance.</value>
    ''' <returns>Time span of the connection</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnDurationTotal() As TimeSpan _
            Implements IKsDbServerConnection.ConnDurationTotal
        Get
            ' Total = stored ticks plus the time elapsed since the last start. For example
            ' 100,000,000 ticks (10 s) stored plus 5 s elapsed gives 15 s. A start time in the
            ' future returns only the stored total.
            If _LastCnnStart > DateTime.UtcNow Then
                Return New TimeSpan(_CnnDurTotal)
            Else
                Dim nSek As Long = _CnnDurTotal
                Dim tsSek As TimeSpan = DateTime.UtcNow.Subtract(_LastCnnStart)
                Return New TimeSpan(nSek + tsSek.Ticks)
            End If
        End Get
    End Property

    ''' <summary>Connects to a SQLServer</summary>
    ''' <returns>true on success</returns>
    ''' <remarks>This function does not connect to a database, it's only used to check and validate the connection and 
    ''' data before. Connection to a database will proceed automatically when needed.</remarks>
    Public Function Connect() As Boolean Implements IKsDbServerConnection.Connect

        ' This overload uses the values already stored through DbServer, DbUserName,
        ' DbUserPassword and the database name.
        Dim cxSrcName As String = KsStdHelper.GetSourceName(InstanceID)

        Try

            Dim sCnnStr As SqlConnectionStringBuilder
            Dim tmmStart As DateTime
            Dim nCnnTimeOut As Integer
            ' The timeout is converted from ms to seconds with no lower clamp here. Values below
            ' 1000 ms, including -1 and 0, leave the builder's default ConnectTimeout of 15 s in
            ' place.
            nCnnTimeOut = _ConnTimeout \ 1000

            Connect = True

            ' Falsche/Keine Parameter: Abbruch
            If String.IsNullOrEmpty(_DbServer) Then
                Throw New ArgumentException("No valid db-server!", "dbServer")
            End If
            ' Leere Werte in User nur bei komplett leerem user zulassen
            If (String.IsNullOrEmpty(_DbUser) And Not String.IsNullOrEmpty(_DbUserPwd)) _
                        Or (Not String.IsNullOrEmpty(_DbUser) And String.IsNullOrEmpty(_DbUserPwd)) Then
                If String.IsNullOrEmpty(_DbUser) Then
                    Throw New ArgumentException("No valid username!", "dbUser")
                ElseIf String.IsNullOrEmpty(_DbUserPwd) Then
                    Throw New ArgumentException("No valid userpassword!", "dbUserPwd")
                End If
            End If

            ' Connection-String aufbauen
            sCnnStr = New SqlConnectionStringBuilder
            With sCnnStr
                ' No in-process context connection and no MARS, so only one open reader per
                ' connection at a time. Readers must be closed before the next command runs. With
                ' PersistSecurityInfo False the password is not returned by ConnectionString once
                ' the connection is open.
                .ContextConnection = False
                .DataSource = _DbServer
                .InitialCatalog = _DbName
                .IntegratedSecurity = String.IsNullOrEmpty(_DbUser) Or String.IsNullOrEmpty(_DbUserPwd)
                .MultipleActiveResultSets = False
                .PersistSecurityInfo = False
                .UserID = _DbUser
                .Password = _DbUserPwd
                If nCnnTimeOut > 0 Then .ConnectTimeout = nCnnTimeOut
            End With

            ' Sicherstellen, daß keine Connection besteht
            If Not Disconnect() Then
                _Logger.AddEntryWarn("Can not close pending connection!", cxSrcName)
                Connect = False
                Return Connect
            End If

            ' Verbindung öffnen
            _DbConn = New SqlConnection(sCnnStr.ConnectionString)
            ' Open blocks until it connects or ConnectTimeout elapses. On failure it throws, which
            ' ends up in the Catch below.
            _DbConn.Open()
            ' warten, bis Timeout abgelaufen
            tmmStart = DateTime.UtcNow()
            Dim tspaDiff As TimeSpan
            Dim tmmNow As DateTime
            Do
                Threading.Thread.Sleep(20)
                tmmNow = DateTime.UtcNow
                tspaDiff = tmmNow.Subtract(tmmStart)
            Loop Until (tspaDiff.TotalMilliseconds > _ConnTimeout)

            ' Fehlermeldung ausgeben, wenn keine Verbindung hergestellt
            If (_DbConn.State And ConnectionState.Open) <> ConnectionState.Open Then
                Connect = False
                _Logger.AddEntryWarn("Could not connect to server """ & _DbServer & """", cxSrcName)
                Disconnect()
                Return False
            End If

            Return True

        Catch exErr As Exception
            _Logger.AddEntryErr(exErr, cxSrcName)
            Return False

        Finally
            ' Finally runs on every exit, including early returns and exceptions, so the counters
            ' always receive the final open or closed state.
            HandleCounterConnState((_DbConn IsNot Nothing) AndAlso _
                                   ((_DbConn.State And ConnectionState.Open) = ConnectionState.Open))
        End Try
    End Function

    ''' <summary>Connects to a SQLServer</summary>
    ''' <param name="Server">Database server name</param>
    ''' <returns>true on success</returns>
    ''' <remarks>This function does not connect to a database, it's only used to check and validate the connection and 
    ''' data before Connection to a database will proceed automatically when needed.</remarks>
    Public Function Connect(ByVal Server As String) As Boolean Implements IKsDbServerConnection.Connect

        ' Empty database, user and password mean the login's default database and Windows
        ' authentication.
        Return Connect(Server, String.Empty, String.Empty, String.Empty)
    End Function

    ''' <summary>Connects to a SQLServer</summary>
    ''' <param name="Server">Database server name</param>
    ''' <param name="Database">Database name</param>
    ''' <returns>true on success</returns>
    ''' <remarks>This function does not connect to a database, it's only used to check and validate the 
    ''' connection and data before. Connection to a database will proceed automatically when needed.</remarks>
    Public Function Connect(ByVal Server As String, _
                            ByVal Database As String) As Boolean Implements IKsDbServerConnection.Connect

        Return Connect(Server, Database, String.Empty, String.Empty)
    End Function

    ''' <summary>Connects to a SQLServer</summary>
    ''' <param name="Server">Database server name</param>
    ''' <param name="UserName">User name for server connect</param>
    ''' <param name="PassWord">Password of user name for server connect</param>
    ''' <returns>true on success</returns>
    ''' <remarks>This function does not connect to a database, it's only used to check and validate the 
    ''' connection and data before. Connection to a database will proceed automatically when needed.</remarks>
    Public Function Connect(ByVal Server As String, _
                            ByVal UserName As String, _
                            ByVal PassWord As String) As Boolean Implements IKsDbServerConnection.Connect

        ' The database is passed as empty, so any previously stored database name is replaced and
        ' the login's default database is used.
        Return Connect(Server, String.Empty, UserName, PassWord)
    End Function

    ''' <summary>Connects to a SQLServer</summary>
    ''' <param name="Server">Database server name</param>
    ''' <param name="Database">Database name</param>
    ''' <param name="UserName">User name for server connect</param>
    ''' <param name="PassWord">Password of user name for server connect</param>
    ''' <returns>true on success</returns>
    ''' <remarks>This function does not connect to a database, it's only used to check and validate the 
    ''' connection and data before. Connection to a database will proceed automatically when needed.</remarks>
    Public Function Connect(ByVal Server As String, _
                            ByVal Database As String, _
                            ByVal UserName As String, _
                            ByVal PassWord As String) As Boolean Implements IKsDbServerConnection.Connect

        Dim cxSrcName As String = KsStdHelper.GetSourceName(InstanceID)

        Try

            Dim sCnnStr As SqlConnectionStringBuilder
            Dim tmmStart As DateTime
            Dim nCnnTimeOut As Integer
            nCnnTimeOut = _ConnTimeout \ 1000
            ' Unlike the parameterless overload, the timeout is clamped to at least 1 second, so
            ' ConnectTimeout is always set below. For example 2500 ms gives 2, 500 ms gives 1.
            If nCnnTimeOut < 1 Then nCnnTimeOut = 1

            Connect = True

            ' Falsche/Keine Parameter: Abbruch
            If String.IsNullOrEmpty((String.Empty & Server).Trim()) Then
                Throw New ArgumentException("No valid db-server!", "Server")
            End If
            ' Server and database are stored before the user check. If that check throws, they are
            ' already overwritten while user and password keep their old values.
            _DbServer = (String.Empty & Server).Trim()
            _DbName = (String.Empty & Database).Trim()
            UserName = (String.Empty & UserName).Trim()
            ' Leading and trailing blanks are removed from the password before it is used or
            ' stored.
            PassWord = (String.Empty & PassWord).Trim()
            ' Leere Werte in User nur bei komplett leerem user zulassen
            If (String.IsNullOrEmpty(UserName) And Not String.IsNullOrEmpty(PassWord)) _
                        Or (Not String.IsNullOrEmpty(UserName) And String.IsNullOrEmpty(PassWord)) Then
                If String.IsNullOrEmpty(UserName) Then
                    Throw New ArgumentException("No valid username!", "UserName")
                ElseIf String.IsNullOrEmpty(PassWord) Then
                    Throw New ArgumentException("No valid Userpassword!", "UserPwd")
                End If
            End If
            ' These must be assigned before the builder is filled, because IntegratedSecurity is
            ' derived from them.
            _DbUser = UserName
            _DbUserPwd = PassWord

            ' Connection-String aufbauen
            sCnnStr = New SqlConnectionStringBuilder()
            With sCnnStr
                .DataSource = _DbServer
                .InitialCatalog = _DbName
                .IntegratedSecurity = IntegratedSecurity
                .MultipleActiveResultSets = False
                .PersistSecurityInfo = False
                ' Credentials go into the connection string only for a SQL login.
                If Not IntegratedSecurity Then
                    .UserID = _DbUser
                    .Password = _DbUserPwd
                End If
                If nCnnTimeOut > 0 Then .ConnectTimeout = nCnnTimeOut
            End With

            ' Sicherstellen, daß keine Connection besteht
            If Not Disconnect() Then
                _Logger.AddEntryWarn("Can not close pending connection!", cxSrcName)
                Connect = False
                Return Connect
            End If

            ' Verbindung öffnen
            _DbConn = New SqlConnection(sCnnStr.ConnectionString)
            _DbConn.Open()
            ' warten, bis Timeout abgelaufen
            tmmStart = DateTime.UtcNow()
            Dim tspaDiff As TimeSpan
            Dim tmmNow As DateTime
            Do
                Threading.Thread.Sleep(20)
                tmmNow = DateTime.UtcNow
                tspaDiff = tmmNow.Subtract(tmmStart)
            Loop Until (tspaDiff.TotalMilliseconds > _ConnTimeout)

            ' Fehlermeldung ausgeben, wenn keine Verbindung hergestellt
            If (_DbConn.State And ConnectionState.Open) <> ConnectionState.Open Then
                Connect = False
                _Logger.AddEntryWarn("Could not connect to server """ & _DbServer & """", cxSrcName)
                Disconnect()
                Return False
            End If

            Return True

        Catch exErr As Exception
            _Logger.AddEntryErr(exErr, cxSrcName)
            Return False

        Finally
            HandleCounterConnState((_DbConn IsNot Nothing) AndAlso _
                                   ((_DbConn.State And ConnectionState.Open) = ConnectionState.Open))
        End Try
    End Function

    ''' <summary>Gets the connection name, i.e. the program name and the context name if set or or the recent program name itself.</summary>
    ''' <returns>The connection name</returns>
    ''' <remarks>Could return an empty string if an error has occured.</remarks>
    Public Function ConnectionName() As String Implements IKsDbServerConnection.ConnectionName
        Dim cxSrcName As String = KsStdHelper.GetSourceName(_InstanceID)

        Try
            ' Example: program "App" with context "Session 12" gives "App, Session 12". Without a
            ' program name, cxPROGRAM is used.
            ConnectionName = ProgramName
            If Not String.IsNullOrEmpty(_Context) Then ConnectionName &= (", " & _Context)

        Catch ex As Exception
            _Logger.AddEntryErr(ex, cxSrcName)
            Return String.Empty
        End Try
    End Function


    ''' <summary>Gets the connection type of this connection</summary>
    ''' <value>Should return a member of the KsConnType enumeration</value>
    ''' <returns>Connection type of this connection</returns>
    ''' <remarks>SQL connections of type MySql</remarks>
    Public ReadOnly Property ConnectionType() As KsDbConnType Implements IKsDbServerConnection.ConnectionType
        Get
            Return KsDbConnType.MySql
        End Get
    End Property

    ''' <summary>Provides the timestamp when the recent database connection has started</summary>
    ''' <value>Timestamp corresponding to the timestamp of the last called Connect</value>
    ''' <returns>Last connection start time</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnStart() As DateTime Implements IKsDbServerConnection.ConnStart
        Get
            Return _LastCnnStart
        End Get
    End Property

    ''' <summary>Gets or sets the context name</summary>
    ''' <value>Convenience value to store connection context like current session or user information</value>
    ''' <returns>Current string value of context information</returns>
    ''' <remarks></remarks>
    Public Property Context() As String Implements IKsDbServerConnection.Context
        Get
            Return _Context
        End Get
        Set(ByVal cnxValue As String)
            ' Null becomes an empty string.
            _Context = (String.Empty & cnxValue).Trim()
        End Set
    End Property

    ''' <summary>Checks if a database with the given name exists</summary>
    ''' <param name="DatabaseName">Name of the database</param>
    ''' <param name="IgnoreCase">true if casing of "DatabaseName" will be ignored ("OakTree" will match "oaktreE").</param>
    ''' <returns>
    ''' true if a database with the given name exists. 
    ''' false if no database with name exists or on errors.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function DatabaseExists(ByVal DatabaseName As String, _
                                   ByVal IgnoreCase As Boolean) As Boolean _
            Implements IKsDbServerConnection.DatabaseExists
        Dim cxSrcName As String = KsStdHelper.GetSourceName(_InstanceID)

        Try
            DatabaseExists = True
            If Not HasDbConn Then
                DatabaseExists = False
                Return DatabaseExists
            End If

            Dim cmdDbInfo As SqlCommand = Nothing
            Dim rdrDbInfo As SqlDataReader = Nothing

            Try
                Dim cxCommand As String

                ' Ges. Datenbanknamen ermitteln
                cmdDbInfo = New SqlCommand
                With cmdDbInfo
                    .Connection = _DbConn
                    cxCommand = "SELECT COUNT(*) FROM sys.databases WHERE "
                    If IgnoreCase Then
                        ' With IgnoreCase both sides are upper-cased. Without it, equality follows
                        ' the server collation, which may itself ignore case. A null DatabaseName
                        ' throws at ToUpper and ends as False.
                        cxCommand &= "UPPER([NAME]) = @DbName"
                        ' The name travels as a parameter and is not concatenated into the SQL
                        ' text.
                        .Parameters.AddWithValue("@DbName", DatabaseName.ToUpper())
                    Else
                        cxCommand &= "[NAME] = @DbName"
                        .Parameters.AddWithValue("@DbName", String.Empty & DatabaseName)
                    End If
                    .CommandText = cxCommand
                    .CommandType = CommandType.Text
                    rdrDbInfo = .ExecuteReader()
                    If rdrDbInfo.HasRows Then
                        rdrDbInfo.Read()
                        DatabaseExists = rdrDbInfo.GetInt32(0) > 0
                    Else
                        DatabaseExists = False
                    End If
                End With

            Catch exErr As Exception
                _Logger.AddEntryErr(exErr, cxSrcName)
                DatabaseExists = False

            Finally
                ' Runs on success and on error alike. The reader is closed before its command is
                ' disposed.
                If rdrDbInfo IsNot Nothing Then
                    rdrDbInfo.Close()
                    rdrDbInfo = Nothing
                End If
                If cmdDbInfo IsNot Nothing Then
                    cmdDbInfo.Dispose()
                    cmdDbInfo = Nothing
                End If
            End Try

        Catch ex As Exception
            _Logger.AddEntryErr(ex, cxSrcName)
            DatabaseExists = False
        End Try
    End Function

    ''' <summary>Gets or sets the database command timeout in ms</summary>
    ''' <value>Command timeout value in ms. If negative there is no timeout, a value of 0 means no change in sql command, the standard timeout value is used by command objects and PCs.</value>
    ''' <returns>Database command timeout in ms</returns>
    ''' <remarks>The minimum timeout value will be 100 ms.</remarks>
    Public Property DbCommandTimeOut() As Integer Implements IKsDbServerConnection.DbCommandTimeOut
        Get
            Return _CmdTimeOut
        End Get
        Set(ByVal value As Integer)
            ' Negative values become -1, 0 stays 0, 1 to 99 become 100, and larger values are
            ' kept. For example 50 gives 100, -5 gives -1, 250 stays 250. The zero branch exists
            ' so that 0 is not raised to 100.
            If value < 0 Then
                value = -1
            ElseIf value = 0 Then
                value = 0
            ElseIf value < 100 Then
                value = 100
            End If
            _CmdTimeOut = value
        End Set
    End Property

    ''' <summary>Gets or sets the database connection check timeout in ms</summary>
    ''' <value>Database connection check timeout in ms. If a negative value is used, -1 is stored. 
    ''' A value lower than 100 ms will be substituted by 100 ms.</value>
    ''' <returns>Database command timeout in ms</returns>
    ''' <remarks></remarks>
    Public Property DbConnCheckTimeOut() As Integer Implements IKsDbServerConnection.DbConnCheckTimeOut
        Get
            Return _CnnChkTimeOut
        End Get
        Set(ByVal value As Integer)
            ' Same clamping as DbCommandTimeOut. CheckConnection later converts this to whole
            ' seconds with a minimum of 1.
            If value < 0 Then
                value = -1
            ElseIf value = 0 Then
                value = 0
            ElseIf value < 100 Then
                value = 100
            End If
            _CnnChkTimeOut = value
        End Set
    End Property

    ''' <summary>Gets the recent database connection object</summary>
    ''' <value>Connection object</value>
    ''' <returns>Connection object</returns>
    ''' <remarks>If no database is currently connected, null / nothing is returned.</remarks>
    Public ReadOnly Property DbConnection() As System.Data.Common.DbConnection Implements IKsDbServerConnection.DbConnection
        Get
            ' This is the live connection object. Disconnect disposes it, so references held by
            ' callers become unusable after Disconnect or Connect.
            Return _DbConn
        End Get
    End Property

    ''' <summary>Gets or sets the database connection time out in ms</summary>
    ''' <value>Database connection timeout in ms. If a negative value is used, -1 is stored. 
    ''' If a value is lower than 2000 ms, 2000 ms is used explicitly.</value>
    ''' <returns>Database command connection timeout in ms</returns>
    ''' <remarks></remarks>
    Public Property DbConnectionTimeOut() As Integer Implements IKsDbServerConnection.DbConnectionTimeOut
        Set(ByVal value As Integer)
            ' 1 to 1999 ms are raised to 2000. For example 500 gives 2000, which Connect turns
            ' into a 2 s ConnectTimeout.
            If value < 0 Then
                value = -1
            ElseIf value = 0 Then
                value = 0
            ElseIf value < 2000 Then
                value = 2000
            End If
            _ConnTimeout = value
        End Set
        Get
            Return _ConnTimeout
        End Get
    End Property

    ''' <summary>Gets or sets the server name without database spcification.</summary>
    ''' <value>Server name</value>
    ''' <returns>Actual uses server name. Can differ from declared server name.</returns>
    ''' <remarks>The connection to the server may change the server name as well, so the server returned 
    ''' by this method can be different to the used server. Also the stored server name can be changed after
    ''' connection; therefore the datbase server name should be the same as used in a successful       
    ''' connection.</remarks>
    Public Property DbServer() As String Implements IKsDbServerConnection.DbServer
        Get
            Return _DbServer
        End Get
        Set(ByVal cnxValue As String)
            ' Null becomes empty.
            _DbServer = (String.Empty & cnxValue).Trim()
        End Set
    End Property

    ''' <summary>Gets or sets the database user name</summary>
    ''' <value>User name. Should be empty or null if windows login is selected.</value>
    ''' <returns>Database user name</returns>
    ''' <remarks></remarks>
    Public Property DbUserName() As String Implements IKsDbServerConnection.DbUserName
        Set(ByVal cnxValue As String)
            ' An empty user name selects Windows authentication.
            _DbUser = (String.Empty & cnxValue).Trim()
        End Set
        Get
            Return _DbUser
        End Get
    End Property

    ''' <summary>Gets or sets the database user's password</summary>
    ''' <value>Password of database user. Will be ignored if a user name is not valid.</value>
    ''' <returns>User's password.</returns>
    ''' <remarks></remarks>
    Public Property DbUserPassword() As String Implements IKsDbServerConnection.DbUserPassword
        Get
            Return _DbUserPwd
        End Get
        Set(ByVal cnxValue As String)
            ' Leading and trailing blanks are removed from the password as well.
            _DbUserPwd = (String.Empty & cnxValue).Trim()
        End Set
    End Property

    ''' <summary>Drops existing db connections and resets the recent database name. Releases all lock search items.
    ''' Closes all established SQL connection.</summary>
    ''' <returns>true on success</returns>
    ''' <remarks></remarks>
    Public Function Disconnect() As Boolean Implements IKsDbServerConnection.Disconnect
        Dim cxSrcName As String = KsStdHelper.GetSourceName(_InstanceID)

        Try

            ' Having no connection counts as success, so Connect can go ahead. The counters are
            ' not notified in this case.
            If _DbConn Is Nothing Then Return True

            ' Beim Server abmelden
            If (_DbConn.State And ConnectionState.Open) = ConnectionState.Open Then _DbConn.Close()

            ' Connection freigeben
            _DbConn.Dispose()
            ' Cleared before the counters are called, so this instance reports no connection
            ' during the callbacks.
            _DbConn = Nothing

            ' Zugriffszähler benachrichtigen (immer, damit sichergestellt ist, daß Verbindung nicht doppelt gezählt wird)
            SyncLock _CntrColl
                Dim evdCntr As KsDbServerCounterDelegate
                Dim itrCntr As IEnumerator = _CntrColl.GetEnumerator()
                ' Every delegate, keyed or not, receives (False, False, False). If one throws, the
                ' rest are skipped and False is returned although the connection is already
                ' disposed, which makes Connect stop.
                Do While itrCntr.MoveNext
                    evdCntr = DirectCast(itrCntr.Current, KsDbServerCounterDelegate)
                    evdCntr.Invoke(_InstanceID, False, False, False)
                Loop
            End SyncLock

            Return True

        Catch exErr As Exception
            _Logger.AddEntryErr(exErr, cxSrcName)
            Return False
        End Try
    End Function

    ''' <summary>Releases used resources for operating the connected database</summary>
    ''' <remarks>This function is identical to Me.Dispose() but provided without parameter. Dispose will call this function in accordance to the generic Dispose-pattern.</remarks>
    Public Sub DisposeMe() Implements IKsDbServerConnection.DisposeMe
        ' Goes through Dispose(), so finalization is suppressed as well.
        Dispose()   ' Disconnect and release resources
    End Sub

    ''' <summary>Gets the instance duration of this connection object</summary>
    ''' <value>Actual span</value>
    ''' <returns>Time span describing instance duration</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Duration() As TimeSpan Implements IKsDbServerConnection.Duration
        Get
            ' Measured from construction, independent of any connect state.
            Return DateTime.UtcNow.Subtract(_StartTime)
        End Get
    End Property

    ''' <summary>Get the names of all checked out databases</summary>
    ''' <returns>List with SQL server database names</returns>
    ''' <remarks>If an error has occured, the returned collection will always be empty</remarks>
    Public Function GetDatabaseNames() As Microsoft.VisualBasic.Collection _
            Implements IKsDbServerConnection.GetDatabaseNames
        Dim cxSrcName As String = KsStdHelper.GetSourceName(_InstanceID)

        Try
            ' An empty pattern returns every name the query below selects.
            Return GetDatabaseNames(String.Empty, False)

        Catch exErr As Exception
            _Logger.AddEntryErr(exErr, cxSrcName)
            Return New Collection
        End Try
    End Function

    ''' <summary>Get the names of checked out databases that match the given pattern</summary>
    ''' <param name="MatchPattern">SQL-SELECT compatible match pattern</param>
    ''' <param name="IgnoreCase">true if case of match should be ignored</param>
    ''' <returns>List with SQL server databases names that match the given pattern</returns>
    ''' <remarks>Returns alle database names if MatchPattern is null or empty.
    ''' If an error has occured, the returned collection will be always empty and all errors will be logged.</remarks>
    Public Function GetDatabaseNames(ByVal MatchPattern As String, _
                                     ByVal IgnoreCase As Boolean) As Microsoft.VisualBasic.Collection _
            Implements IKsDbServerConnection.GetDatabaseNames
        Dim cxSrcName As String = KsStdHelper.GetSourceName(_InstanceID)

        Try
            If Not HasDbConn Then Return New Collection

            ' dim command
            Dim cmdDbInfo As SqlCommand = Nothing
            Dim rdrDbInfo As SqlDataReader = Nothing

            Try
                Dim cxSql As String

                ' Statement aufbauen
                cxSql = "SELECT [NAME] FROM sys.databases WHERE owner_sid<>1 "
                If Not String.IsNullOrEmpty(MatchPattern) Then
                    If IgnoreCase Then
                        ' The pattern is wrapped in % on both sides, so it matches a substring:
                        ' "Test" matches "MyTestDb". Wildcards inside the pattern (%, _, []) still
                        ' act as wildcards.
                        cxSql &= "AND UPPER([NAME]) LIKE '%' + @Pattern + '%' "
                    Else
                        cxSql &= "AND [NAME] LIKE '%' + @Pattern + '%' "
                    End If
                End If
                cxSql &= "ORDER BY [NAME]"

                cmdDbInfo = New SqlCommand
                With cmdDbInfo
                    .Connection = _DbConn
                    .CommandText = cxSql
                    .CommandType = CommandType.Text
                    If Not String.IsNullOrEmpty(MatchPattern) Then
                        If IgnoreCase Then
                            .Parameters.AddWithValue("@Pattern", MatchPattern.ToUpper())
                        Else
                            .Parameters.AddWithValue("@Pattern", MatchPattern)
                        End If
                    End If

                    rdrDbInfo = .ExecuteReader()
                    ' Created only after the reader opened. Items follow the ORDER BY, and the
                    ' collection is 1-based.
                    GetDatabaseNames = New Collection
                    Do While rdrDbInfo.Read()
                        GetDatabaseNames.Add(rdrDbInfo.GetString(0))
                    Loop
                End With

            Catch exErr As Exception
                _Logger.AddEntryErr(exErr, cxSrcName)
                Return New Collection

            Finally
                If rdrDbInfo IsNot Nothing Then
                    rdrDbInfo.Close()
                    rdrDbInfo = Nothing
                End If
                If cmdDbInfo IsNot Nothing Then
                    cmdDbInfo.Dispose()
                    cmdDbInfo = Nothing
                End If
            End Try

        Catch ex As Exception
            _Logger.AddEntryErr(ex, cxSrcName)
            Return New Collection
        End Try
    End Function

    ''' <summary>Gets connection datasets for information purposes</summary>
    ''' <returns>Info item, empty on error</returns>
    ''' <remarks>Connection object can be already disposed.</remarks>
    Public Function GetInfoItem() As KsDbConnInfoItem Implements IKsDbServerConnection.GetInfoItem
        Dim cxSrcName As String = KsStdHelper.GetSourceName(_InstanceID)

        Try
            GetInfoItem = New KsDbConnInfoItem
            With GetInfoItem
                .ConnectionName = ConnectionName()
                .ConnDurationActual = ConnDurationActual
                .ConnDurationTotal = ConnDurationTotal
                .ConnStart = _LastCnnStart
                .Context = Context
                .Duration = Duration
                .InstanceID = _InstanceID
                .InUse = _IsInUse
                ' Reading HasDbConn here also sends the current state to the counters.
                .IsConnected = HasDbConn
                .IsDispose = IsDisposing Or IsDisposed
                .LastAccess = LastAccess
                .ProgramName = ProgramName
                .StartTime = StartTime
            End With

        Catch ex As Exception
            _Logger.AddEntryErr(ex, cxSrcName)
            Return New KsDbConnInfoItem
        End Try
    End Function

    ''' <summary>Gets the recent database connection state</summary>
    ''' <value>Read-only value</value>
    ''' <returns>true if a database connection handle exists, otherwise false.</returns>
    ''' <remarks>Use CheckConnection for valid state information</remarks>
    Public ReadOnly Property HasDbConn() As Boolean Implements IKsDbServerConnection.HasDbConn
        Get
            ' Every read has a side effect: it reports the current state through
            ' HandleCounterConnState. Connected means the state is neither Closed nor carries the
            ' Broken bit, so Connecting, Executing and Fetching count as connected.
            Try
                If _DbConn Is Nothing Then
                    HandleCounterConnState(False)
                    Return False
                Else
                    HandleCounterConnState(_DbConn.State <> ConnectionState.Closed And _
                                           ((_DbConn.State And ConnectionState.Broken) <> ConnectionState.Broken))
                    Return (_DbConn.State <> ConnectionState.Closed And _
                            ((_DbConn.State And ConnectionState.Broken) <> ConnectionState.Broken))
                End If
            Catch ex As Exception
                ' On an exception the result is False, with no logging and no counter update.
                Return False
            End Try
        End Get
    End Property

    ''' <summary>Gets if a program name should be a part of an active connection</summary>
    ''' <value>Read-Only value</value>
    ''' <returns>true if a program name should be a part of user connected to a database</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasProgramName() As Boolean Implements IKsDbServerConnection.HasProgramName
        Get
            Return Not (String.IsNullOrEmpty(_ProgName))
        End Get
    End Property

    ''' <summary>Gets the id of this instance</summary>
    ''' <value>read-only</value>
    ''' <returns>Instance identifier</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property InstanceID() As String Implements IKsDbServerConnection.InstanceID
        Get
            Return _InstanceID
        End Get
    End Property

    ''' <summary>Gets if integrated security should be enabled for Sql Server database connection</summary>
    ''' <value>Readonly</value>
    ''' <returns>true if windows' account should be used for databaseconnection</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IntegratedSecurity() As Boolean Implements IKsDbServerConnection.IntegratedSecurity
        Get
            ' True as soon as either value is empty. The user and password pairing is checked only
            ' in Connect.
            Return String.IsNullOrEmpty(_DbUser) Or String.IsNullOrEmpty(_DbUserPwd)
        End Get
    End Property

    ''' <summary>Gets the connection dispose state</summary>
    ''' <value>Read-only information</value>
    ''' <returns>true if connection is disposed</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsDisposed() As Boolean Implements IKsDbServerConnection.IsDisposed
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>Gets the connection dispose-in-progress state</summary>
    ''' <value>Read-only information</value>
    ''' <returns>true connection object is still demanding disposal</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsDisposing() As Boolean Implements IKsDbServerConnection.IsDisposing
        Get
            Return _IsDisposing
        End Get
    End Property

    ''' <summary>Checks or sets that the Connection is occupied by a client</summary>
    ''' <value>true if connection is used by a client</value>
    ''' <returns>Recent in-use state</returns>
    ''' <remarks>There is no guarantee for the returned value as the access for usage handling is not synchronized!</remarks>
    Public Property IsInUse() As Boolean Implements IKsDbServerConnection.IsInUse
        Get
            ' Once disposal has started this reports False, even if the flag was never reset.
            Return _IsInUse And Not (_IsDisposing Or _disposedValue)
        End Get
        Set(ByVal cxValue As Boolean)
            _IsInUse = cxValue
        End Set
    End Property

    ''' <summary>Gets the last request date</summary>
    ''' <value>Replacement value</value>
    ''' <returns>Last request's time stamp</returns>
    ''' <remarks>Non-UTC values are converted to UTC.</remarks>
    Public Property LastAccess() As DateTime Implements IKsDbServerConnection.LastAccess
        Get
            Return _LastAccess
        End Get
        Set(ByVal value As DateTime)
            ' ToUniversalTime treats Unspecified values as local time.
            If value.Kind = DateTimeKind.Utc Then
                _LastAccess = value
            Else
                _LastAccess = value.ToUniversalTime()
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the logging engine</summary>
    ''' <value>Replacement value</value>
    ''' <returns>Active logging engine</returns>
    ''' <remarks></remarks>
    Public Property LogEngine() As KsSvrLoggerBase Implements IKsDbServerConnection.LogEngine
        Get
            Return _Logger.Logger
        End Get
        Set(ByVal oValue As KsSvrLoggerBase)
            _Logger.Logger = oValue
        End Set
    End Property

    ''' <summary>Gets or sets the program name</summary>
    ''' <value>Program name</value>
    ''' <returns>Program name existing or cxPROGRAM</returns>
    ''' <remarks>If a program name is set to this attribute it should be part of the connection determination.</remarks>
    Public Property ProgramName() As String Implements IKsDbServerConnection.ProgramName
        Get
            ' The setter trims, so a whitespace-only name also falls back to cxPROGRAM.
            If HasProgramName Then
                Return _ProgName
            Else
                Return cxPROGRAM
            End If
        End Get
        Set(ByVal oValue As String)
            _ProgName = (String.Empty & oValue).Trim()
        End Set
    End Property

    ''' <summary>Removes a connection counter</summary>
    ''' <param name="Key">Unique identifier for the counting delegate</param>
    ''' <returns>true on success</returns>
    ''' <remarks></remarks>
    Public Function RemoveCounter(ByVal Key As String) As Boolean Implements IKsDbServerConnection.RemoveCounter
        RemoveCounter = True
        Try
            ' The key is not trimmed here, unlike in AddCounter, so " A " has to be removed as
            ' "A". Unkeyed delegates cannot be removed.
            If _CntrColl.Contains(Key) Then
                ' The delegate is notified before removal. If it throws, it stays registered and
                ' the result is False.
                DirectCast(_CntrColl.Item(Key), KsDbServerCounterDelegate).Invoke(_InstanceID, False, True, False)
                _CntrColl.Remove(Key)
            Else
                RemoveCounter = False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Gets the instance start date</summary>
    ''' <value>Replacement value</value>
    ''' <returns>Timestamp when this instance was constructed</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StartTime() As DateTime Implements IKsDbServerConnection.StartTime
        Get
            Return _StartTime
        End Get
    End Property

#End Region

#Region "IDisposable Support"
    ' weitere Redundanzen erkennen

    Private _disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe
    Private _IsDisposing As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Repeated Dispose calls do nothing after the first one has completed.
        If Not Me._disposedValue Then

            ' Dispose wird aufgerufen
            _IsDisposing = True

            ' The connection is released only on the explicit Dispose path.
            If disposing Then
                ' Verwalteten Status freigeben (verwaltete Objekte).
                Disconnect()
            End If

            ' Zugriffszähler benachrichtigen und Verbindung aus Liste entfernen
            Dim evdCntr As KsDbServerCounterDelegate
            ' With an open connection each delegate is called twice: first (False, False, False)
            ' from Disconnect, then (False, True, False) here. If a delegate throws, the exception
            ' leaves Dispose with _IsDisposing True and _disposedValue still False.
            For Each evdCntr In _CntrColl
                evdCntr.Invoke(_InstanceID, False, True, False)
            Next
            ' After clearing, no delegate is notified again by this instance.
            _CntrColl.Clear()

        End If
        Me._disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class


End Namespace
