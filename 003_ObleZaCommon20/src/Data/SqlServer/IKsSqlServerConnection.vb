' Declares a counter callback delegate and an interface for a server connection object: its
' server, login and database settings, connect, reconnect and disconnect calls, database lookup,
' keyed counter callbacks, timing values and disposal state. It holds no state or logic itself, so
' how the settings feed the Connect overloads and when counters fire are left to each
' implementation.
Imports System
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace Data.SqlServer
''' <summary>
''' Same signature as KsDbServerCounterDelegate.
''' </summary>
Public Delegate Sub KsSqlServerCounterDelegate(ByVal ID As String, ByVal Add As Boolean, ByVal Remove As Boolean, ByVal IsConnect As Boolean)

''' <summary>
''' Besides DbConnection it exposes typed SqlConnection, OleDbConnection and OdbcConnection
''' properties; ConnectionType uses KsSqlConnType.
''' </summary>
Public Interface IKsSqlServerConnection
    Property Server() As String
    Property UserName() As String
    Property UserPassword() As String
    ''' <summary>
    ''' IntegratedSecurity is settable here, while IKsDbServerConnection only reads it.
    ''' </summary>
    Property IntegratedSecurity() As Boolean
    Property InitialDatabase() As String
    Property ConnectionTimeOut() As Integer
    ''' <summary>
    ''' IsInUse is writable, so callers, and not only the implementation, can mark the connection as
    ''' taken or free.
    ''' </summary>
    Property IsInUse() As Boolean
    Function Connect() As Boolean
    Function Connect(ByVal Server As String) As Boolean
    Function Connect(ByVal Server As String, ByVal UserName As String, ByVal PassWord As String) As Boolean
    Function Disconnect() As Boolean
    ''' <summary>
    ''' IsConnected returns the state directly, unlike CheckConnection of IKsDbServerConnection.
    ''' </summary>
    Function IsConnected() As Boolean
    Function DatabaseExists(ByVal DatabaseName As String, ByVal IgnoreCase As Boolean) As Boolean
    Function GetDatabaseNames() As Collection
    ''' <summary>
    ''' The result is a VB Collection, whose items are typed Object, so callers must cast each
    ''' database name they read.
    ''' </summary>
    Function GetDatabaseNames(ByVal MatchPattern As String, ByVal IgnoreCase As Boolean) As Collection
    Function Reconnect() As Boolean
    ''' <summary>
    ''' Counters are registered under a string Key, and RemoveCounter takes that same Key to drop
    ''' one.
    ''' </summary>
    Function AddCounter(ByVal Key As String, ByVal CounterDelegate As KsSqlServerCounterDelegate) As Boolean
    Function RemoveCounter(ByVal Key As String) As Boolean
    ReadOnly Property DbConnection() As DbConnection
    ReadOnly Property SqlConnection() As SqlConnection
    ReadOnly Property OleDbConn() As OleDbConnection
    ReadOnly Property OdbcConn() As OdbcConnection
    ReadOnly Property ConnectionType() As KsSqlConnType
    ReadOnly Property InstanceID() As String
    ReadOnly Property IsDisposing() As Boolean
    ReadOnly Property IsDisposed() As Boolean
    ReadOnly Property StartTime() As Date
    ReadOnly Property Duration() As TimeSpan
    ReadOnly Property ConnStart() As Date
    ReadOnly Property ConnDurationActual() As TimeSpan
    ReadOnly Property ConnDurationTotal() As TimeSpan
    Property LastAccess() As Date
    Property ProgramName() As String
    ReadOnly Property HasProgramName() As Boolean
    Function ConnectionName() As String
    Function GetInfoItem() As KsSqlConnInfoItem
    ''' <summary>
    ''' DisposeMe is an ordinary method rather than IDisposable.Dispose, and IsDisposing and
    ''' IsDisposed let callers observe its progress.
    ''' </summary>
    Sub DisposeMe()
    Property Context() As String
End Interface
End Namespace
