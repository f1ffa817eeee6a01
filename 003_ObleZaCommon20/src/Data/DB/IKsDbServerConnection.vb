' Contract for a managed database server connection: credentials and timeouts, several Connect
' overloads and Disconnect, switching and listing databases, keyed counter callbacks, timing
' figures and disposal state. Callers set server, credentials and timeouts, then call a Connect
' overload. CheckConnection reports liveness through a ByRef argument that is separate from its
' Boolean return value.
Imports System
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports ObleZa.Common20.Globalisation
Imports ObleZa.Common20.Logging.Server
Namespace Data.DB
Public Interface IKsDbServerConnection
    Property LogEngine() As KsSvrLoggerBase
#Region " Connection "
    Property DbServer() As String
    Property DbUserName() As String
    Property DbUserPassword() As String
    ReadOnly Property IntegratedSecurity() As Boolean
    ReadOnly Property ActualDatabase() As String
    ''' <summary>
    ''' Connection Timeout in Sekunden
    ''' </summary>
    Property DbConnectionTimeOut() As Integer 'Connection Timeout in Sekunden
    Property DbCommandTimeOut() As Integer 'Timeout für das Ausführen eines Kommandos
    Property DbConnCheckTimeOut() As Integer 'Timeout für Kontrollkommando COUNTER
    ''' <summary>
    ''' Callers can set this; nothing in this contract ties it to Connect or Disconnect.
    ''' </summary>
    Property IsInUse() As Boolean
    Function Connect() As Boolean
    Function Connect(ByVal Server As String) As Boolean
    Function Connect(ByVal Server As String, ByVal UserName As String, ByVal PassWord As String) As Boolean

    ''' <summary>
    ''' The overloads differ only in how many strings they take, and with two strings the second is
    ''' the database, not a user name. To pass a server plus a user, use the three-string form.
    ''' </summary>
    Function Connect(ByVal Server As String, ByVal Database As String) As Boolean
    Function Connect(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal PassWord As String) As Boolean
    Function Disconnect() As Boolean
    Function ChangeDatabase(ByVal NewDatabase As String) As Boolean
    ''' <summary>
    ''' The Boolean result and the ByRef IsConnected are separate outputs, so a True return does not
    ''' by itself mean the link is up.
    ''' </summary>
    Function CheckConnection(ByRef IsConnected As Boolean) As Boolean
    Function DatabaseExists(ByVal DatabaseName As String, ByVal IgnoreCase As Boolean) As Boolean
    ''' <summary>
    ''' This returns the VB Collection type, so indexing the result starts at 1.
    ''' </summary>
    Function GetDatabaseNames() As Collection
    Function GetDatabaseNames(ByVal MatchPattern As String, ByVal IgnoreCase As Boolean) As Collection
    ''' <summary>
    ''' Callbacks are stored under a string key so that RemoveCounter can find them again; each
    ''' delegate receives an ID and add, remove and connect flags.
    ''' </summary>
    Function AddCounter(ByVal Key As String, ByVal CounterDelegate As KsDbServerCounterDelegate) As Boolean
    Function RemoveCounter(ByVal Key As String) As Boolean
    ReadOnly Property DbConnection() As DbConnection
    ReadOnly Property ConnectionType() As KsDbConnType
    ReadOnly Property InstanceID() As String
    ReadOnly Property IsDisposing() As Boolean
    ReadOnly Property IsDisposed() As Boolean
    ReadOnly Property StartTime() As Date
    ReadOnly Property Duration() As TimeSpan

    ReadOnly Property ConnStart() As Date
    ReadOnly Property ConnDurationActual() As TimeSpan
    ReadOnly Property ConnDurationTotal() As TimeSpan
    ''' <summary>
    ''' Last Access to SQL Server!
    ''' </summary>
    Property LastAccess() As Date
    Property ProgramName() As String
    ReadOnly Property HasProgramName() As Boolean

    Function ConnectionName() As String
    Function GetInfoItem() As KsDbConnInfoItem
    ReadOnly Property HasDbConn() As Boolean
    ''' <summary>
    ''' Callers can check IsDisposing and IsDisposed before touching DbConnection after this is
    ''' called.
    ''' </summary>
    Sub DisposeMe()
#End Region
    ''' <summary>
    ''' This is a plain string, unlike the KsDbContextItem that the factory's CreateNewConnection
    ''' overload accepts.
    ''' </summary>
    Property Context() As String
End Interface
End Namespace
